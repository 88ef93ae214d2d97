' Builds the page's control tree by hand for an admin screen that lets a user pick one of two CSV
' export formats and an audit checkbox, then start an export through an Ajax-managed link.
' FrameworkInitialize drives everything: it points the page at a shared string resource, then
' __BuildControlTree assembles html, head and form in document order. Each builder appends a child
' through IParserAccessor between literal chunks of markup. Those chunks are either inline strings
' or consecutive slices of the string resource. Shared fields hold the resource and file
' dependencies, loaded once and reused by every later instance.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Telerik.Web.UI

Namespace ASP
Partial Public Class admin_exportpasswords_default_aspx
    Inherits Global.admin_exportpasswords_default
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared across all instances; once True, constructors skip reloading the string resource and
    ''' dependency list.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the page's markup text; CreateResourceBasedLiteralControl reads slices of it by offset
    ''' and length after FrameworkInitialize registers it.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped list of the .aspx and its code file, registered on every request in
    ''' FrameworkInitialize.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        ' Set on every instance, before the one-time block, so each page knows its own virtual
        ' path.
        Me.AppRelativeVirtualPath = "~/admin/exportpasswords/default.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/admin/exportpasswords/default.aspx"
            dependencies(1) = "~/admin/exportpasswords/default.aspx.vb"
            ' The two paths are wrapped once here and stored in the shared field instead of being
            ' rebuilt per request.
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Returning False means handlers such as Page_Load are not bound by name, so page events must
    ''' be wired explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function BuildStylesheetLink() As System.Web.UI.HtmlControls.HtmlLink
        Dim link As New System.Web.UI.HtmlControls.HtmlLink()
        ' The "~" prefix is resolved against the application root when the link renders.
        link.Href = "~/App_Themes/stylesheet-8000.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function BuildTitle() As System.Web.UI.HtmlControls.HtmlTitle
        Return New System.Web.UI.HtmlControls.HtmlTitle()
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllitHead() As System.Web.UI.WebControls.Literal
        Dim literal As New System.Web.UI.WebControls.Literal()
        ' Stores the control in the inherited field so page code can set its text at run time.
        litHead = literal
        literal.ID = "litHead"
        Return literal
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlHead1() As System.Web.UI.HtmlControls.HtmlHead
        Dim head As New System.Web.UI.HtmlControls.HtmlHead("head")
        ' Assigning the inherited field before filling the head lets page code reach it, for
        ' example to change the title.
        Head1 = head
        head.ID = "Head1"
        Dim link As System.Web.UI.HtmlControls.HtmlLink = BuildStylesheetLink()
        Dim title As System.Web.UI.HtmlControls.HtmlTitle
        Dim headLiteral As System.Web.UI.WebControls.Literal
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(link)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8136.min.js""></script>" & vbCrLf & "    "))
        title = BuildTitle()
        parser.AddParsedSubObject(title)
        headLiteral = __BuildControllitHead()
        parser.AddParsedSubObject(headLiteral)
        ' First resource slice, offset 0 and length 2543, ends the head markup; the form's slices
        ' resume at offset 2543.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 2543, True))
        Return head
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
        Dim manager As New Telerik.Web.UI.RadScriptManager()
        RadScriptManager1 = manager
        manager.ID = "RadScriptManager1"
        ' The value is in seconds, so partial postbacks may run for up to one hour before the
        ' client gives up.
        manager.AsyncPostBackTimeout = 3600
        Return manager
    End Function

    <DebuggerNonUserCode()>
    Private Function BuildExportButtonUpdatedControl() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "ExportButton"
        Return updated
    End Function

    <DebuggerNonUserCode()>
    Private Sub BuildExportButtonUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        controls.Add(BuildExportButtonUpdatedControl())
    End Sub

    ''' <summary>
    ''' Registers ExportButton as both trigger and updated control, so clicking it refreshes only
    ''' that link through an Ajax request.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function BuildExportButtonAjaxSetting() As Telerik.Web.UI.AjaxSetting
        Dim setting As New Telerik.Web.UI.AjaxSetting()
        setting.AjaxControlID = "ExportButton"
        BuildExportButtonUpdatedControls(setting.UpdatedControls)
        Return setting
    End Function

    <DebuggerNonUserCode()>
    Private Sub BuildAjaxSettings(ByVal settings As Telerik.Web.UI.AjaxSettingsCollection)
        settings.Add(BuildExportButtonAjaxSetting())
    End Sub

    ''' <summary>
    ''' Left empty, so the Ajax manager keeps its default client events.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub BuildAjaxClientEvents(ByVal clientEvents As Telerik.Web.UI.AjaxClientEvents)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
        Dim manager As New Telerik.Web.UI.RadAjaxManager()
        RadAjaxManager1 = manager
        manager.ApplyStyleSheetSkin(Me)
        manager.ID = "RadAjaxManager1"
        ' Goes through IAttributeAccessor as a raw attribute rather than a typed property,
        ' matching the 3600 used on the script manager.
        CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        BuildAjaxSettings(manager.AjaxSettings)
        BuildAjaxClientEvents(manager.ClientEvents)
        Return manager
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlImage2() As System.Web.UI.WebControls.Image
        Dim image As New System.Web.UI.WebControls.Image()
        Image2 = image
        image.ApplyStyleSheetSkin(Me)
        image.ID = "Image2"
        image.ImageUrl = "~/images/black-export-16.png"
        image.ImageAlign = System.Web.UI.WebControls.ImageAlign.Baseline
        Return image
    End Function

    <DebuggerNonUserCode()>
    Private Function BuildFormattedCsvItem() As System.Web.UI.WebControls.ListItem
        Dim item As New System.Web.UI.WebControls.ListItem()
        item.Text = "Fomatted CSV file with Unique Headings"
        item.Value = "FormattedCSV"
        ' Each option carries the same client onclick, so choosing either format runs the script
        ' function on the browser side.
        CType(item, IAttributeAccessor).SetAttribute("onclick", "showHideReportDescription();")
        Return item
    End Function

    <DebuggerNonUserCode()>
    Private Function BuildKeePassCsvItem() As System.Web.UI.WebControls.ListItem
        Dim item As New System.Web.UI.WebControls.ListItem()
        item.Text = "KeePass Compatible CSV file"
        item.Value = "KeePassCSV"
        CType(item, IAttributeAccessor).SetAttribute("onclick", "showHideReportDescription();")
        Return item
    End Function

    <DebuggerNonUserCode()>
    Private Sub BuildExportOptionItems(ByVal items As System.Web.UI.WebControls.ListItemCollection)
        items.Add(BuildFormattedCsvItem())
        items.Add(BuildKeePassCsvItem())
    End Sub

    ''' <summary>
    ''' The list starts with no selection; page code must handle a postback where neither format is
    ''' chosen.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlExportOptions() As System.Web.UI.WebControls.RadioButtonList
        Dim options As New System.Web.UI.WebControls.RadioButtonList()
        ExportOptions = options
        options.ApplyStyleSheetSkin(Me)
        options.ID = "ExportOptions"
        BuildExportOptionItems(options.Items)
        Return options
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlAddAuditRecords() As System.Web.UI.WebControls.CheckBox
        Dim check As New System.Web.UI.WebControls.CheckBox()
        AddAuditRecords = check
        check.ApplyStyleSheetSkin(Me)
        check.ID = "AddAuditRecords"
        ' Audit records are requested by default; the user must untick the box to skip them.
        check.Checked = True
        Return check
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlExportButton() As System.Web.UI.WebControls.LinkButton
        Dim button As New System.Web.UI.WebControls.LinkButton()
        ExportButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "ExportButton"
        button.CssClass = "stLink2"
        button.CausesValidation = False
        ' The click posts back only when the script function does not return false; a false return
        ' stops the postback on the client.
        button.OnClientClick = "return OpenZipWindow();"
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Export"))
        Return button
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlFormattedCSVButton() As System.Web.UI.WebControls.LinkButton
        Dim button As New System.Web.UI.WebControls.LinkButton()
        FormattedCSVButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "FormattedCSVButton"
        button.CausesValidation = False
        ' Rendered but hidden with inline style, so the link is not visible to click and can only
        ' be reached from script or code.
        CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Export"))
        Return button
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlKeePassCSVButton() As System.Web.UI.WebControls.LinkButton
        Dim button As New System.Web.UI.WebControls.LinkButton()
        KeePassCSVButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "KeePassCSVButton"
        button.CausesValidation = False
        ' Same hidden setup as the previous link; the two differ only in ID and field.
        CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Export"))
        Return button
    End Function

    ''' <summary>
    ''' Children are appended strictly in markup order, alternating controls with literal text, so
    ''' reordering calls would reorder the rendered HTML.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlform1() As System.Web.UI.HtmlControls.HtmlForm
        Dim form As New System.Web.UI.HtmlControls.HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim scriptManager As Telerik.Web.UI.RadScriptManager
        Dim ajaxManager As Telerik.Web.UI.RadAjaxManager
        Dim exportImage As System.Web.UI.WebControls.Image
        Dim options As System.Web.UI.WebControls.RadioButtonList
        Dim auditCheck As System.Web.UI.WebControls.CheckBox
        Dim exportLink, formattedLink, keePassLink As System.Web.UI.WebControls.LinkButton
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        scriptManager = __BuildControlRadScriptManager1()
        parser.AddParsedSubObject(scriptManager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        ajaxManager = __BuildControlRadAjaxManager1()
        parser.AddParsedSubObject(ajaxManager)
        ' Resource slices follow each other with no gaps: 2543+297 gives 2840, 2840+1099 gives
        ' 3939, and the last ends at 3939+1705, which is 5644.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2543, 297, True))
        exportImage = __BuildControlImage2()
        parser.AddParsedSubObject(exportImage)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2840, 1099, True))
        options = __BuildControlExportOptions()
        parser.AddParsedSubObject(options)
        ' Inline markup opens a padded div just before the audit checkbox.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                    <div style=""padding: 5px;"">" & vbCrLf & "                                                    " & vbCrLf & "                                                    <br />" & vbCrLf & "                                                    "))
        auditCheck = __BuildControlAddAuditRecords()
        parser.AddParsedSubObject(auditCheck)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3939, 1705, True))
        exportLink = __BuildControlExportButton()
        parser.AddParsedSubObject(exportLink)
        ' Closes the cell, row, table and div nesting opened in the resource markup, so both
        ' hidden links render outside that layout.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf & "                        </tr>" & vbCrLf & "                    </table>" & vbCrLf & "                </div>" & vbCrLf & "            </div>" & vbCrLf & "        </div>" & vbCrLf & "        "))
        formattedLink = __BuildControlFormattedCSVButton()
        parser.AddParsedSubObject(formattedLink)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        keePassLink = __BuildControlKeePassCSVButton()
        parser.AddParsedSubObject(keePassLink)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    "))
        Return form
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal page As admin_exportpasswords_default_aspx)
        ' View state is always encrypted, whether or not any control asks for it.
        page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        ' Runs before any control is created so culture settings apply while the tree is being
        ' built.
        InitializeCulture()
        Dim head As System.Web.UI.HtmlControls.HtmlHead
        Dim form As System.Web.UI.HtmlControls.HtmlForm
        Dim parser As IParserAccessor = page
        ' The doctype and opening html tag are plain literals, because only the head and form need
        ' server controls.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        head = __BuildControlHead1()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = __BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf & vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' Order matters here: the resource pointer must be set before the tree is built, because the
    ''' builders read markup slices from it.
    ''' </summary>
    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        ' Registers the shared dependency list with this instance so changes to either file can be
        ' detected.
        AddWrappedFileDependencies(__fileDependencies)
        ' Turns on request validation, so form, query and cookie values are checked when the page
        ' code first reads them.
        Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' Fixed value the framework uses to identify this page type, for example when matching
        ' view state back to it.
        Return 70462891
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Only forwards to the base class, which runs the normal page lifecycle for the request.
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
