<%@ Page Language="C#" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <title>Access Denied</title>
    <link rel="stylesheet" type="text/css" href="/App_Themes/stylesheet-8000.css" />
</head>
<body>
    <div class="content">
        <p class="pageHeading">Access Denied</p>
        <p class="pageText">You are not a security administrator with the role this page needs.</p>
    </div>
</body>
</html>
