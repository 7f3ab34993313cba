' Stand-in for the Telerik.Web.UI controls that sessionstatus.aspx uses; the real suite is not to be had here.
Namespace Telerik.Web.UI

    ' Renders what it holds.
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ' Makes each AjaxControlID an asynchronous postback control of the page's ScriptManager.
    <ParseChildren(True)>
    Public Class RadAjaxManager
        Inherits Control

        Public Property AsyncPostBackTimeout As Integer

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            For Each setting As AjaxSetting In AjaxSettings
                ScriptManager.GetCurrent(Page).RegisterAsyncPostBackControl(NamingContainer.FindControl(setting.AjaxControlID))
            Next
        End Sub

    End Class

    <ParseChildren(True)>
    Public Class AjaxSetting
        Public Property AjaxControlID As String

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

End Namespace
