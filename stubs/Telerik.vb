' Stand-in for Telerik.Web.UI (a commercial control suite on no registry): only the members the
' page builds. The managers render as plain ASP.NET controls; no AJAX of their own.
Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class

    Public Class RadAjaxControl
        Inherits WebControl

        Public ReadOnly Property ClientEvents As New AjaxClientEvents()
    End Class

    Public Class RadAjaxManager
        Inherits RadAjaxControl

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection()
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection()
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class AjaxSettingsCollection
        Inherits Collection(Of AjaxSetting)
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits Collection(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxClientEvents
    End Class

End Namespace
