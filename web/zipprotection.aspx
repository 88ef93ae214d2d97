<%@ Page Inherits="zipprotection" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <title>Zip File Protection</title>
    <link rel="stylesheet" type="text/css" href="/App_Themes/stylesheet-8000.css" />
</head>
<body>
    <form id="form1" runat="server">
        <div class="content">
            <p class="pageHeading">Zip File Protection</p>
            <p class="pageText">Type the password the exported zip file is to be protected with.</p>
            <p class="pageText">
                <asp:TextBox ID="ZipPassword" runat="server" TextMode="Password" />
                <asp:Button ID="OKButton" runat="server" Text="OK" />
            </p>
            <p class="pageText"><asp:Label ID="Message" runat="server" CssClass="errorText" /></p>
        </div>
    </form>
</body>
</html>
