' Stand-in for Telerik's RadAjaxManager. It hands on to ASP.NET AJAX: each AjaxControlID is
' registered with the ScriptManager as an async postback control, and each updated control is
' moved into an UpdatePanel, so an async postback re-renders only those controls.
Namespace Telerik.Web.UI

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class RadAjaxManager
        Inherits Control
        Implements IAttributeAccessor

        Private ReadOnly Attributes As New Dictionary(Of String, String)

        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

        Public Function GetAttribute(ByVal key As String) As String Implements IAttributeAccessor.GetAttribute
            Dim value As String = Nothing
            Attributes.TryGetValue(key, value)
            Return value
        End Function

        Public Sub SetAttribute(ByVal key As String, ByVal value As String) Implements IAttributeAccessor.SetAttribute
            Attributes(key) = value
        End Sub

        ' InitComplete comes after every control's Init and before view state is loaded, so the
        ' panels stand in the same place on every request.
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            AddHandler Page.InitComplete, AddressOf WireAjaxSettings
        End Sub

        Private Sub WireAjaxSettings(ByVal sender As Object, ByVal e As EventArgs)
            Dim wrapped As New HashSet(Of String)
            For Each setting As AjaxSetting In AjaxSettings
                ScriptManager.GetCurrent(Page).RegisterAsyncPostBackControl(NamingContainer.FindControl(setting.AjaxControlID))
                For Each updated As AjaxUpdatedControl In setting.UpdatedControls
                    If wrapped.Add(updated.ControlID) Then
                        Dim target As Control = NamingContainer.FindControl(updated.ControlID)
                        Dim panel As New UpdatePanel()
                        panel.ID = updated.ControlID & "Panel"
                        Dim parent As Control = target.Parent
                        parent.Controls.AddAt(parent.Controls.IndexOf(target), panel)
                        parent.Controls.Remove(target)
                        panel.ContentTemplateContainer.Controls.Add(target)
                    End If
                Next
            Next
        End Sub
    End Class

End Namespace
