' Stand-in for Telerik's RadSearchBox: a domain chooser (the search context) beside the text box.
' The context items and the selection are kept in view state; the typed text and the chosen item
' are read back from the post.
Imports System.Collections.Specialized
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class SearchContextItem
        Public Property Text As String
        Public Property Key As String

        Public Sub New(ByVal text As String, ByVal key As String)
            Me.Text = text
            Me.Key = key
        End Sub
    End Class

    Public Class SearchContext
        Public ReadOnly Property Items As New List(Of SearchContextItem)
        Public Property SelectedIndex As Integer
        ''' <summary>
        ''' ShowDefaultItem is only stored; Render never adds a default item, unlike Telerik's
        ''' search context, which shows an extra default item when it is set.
        ''' </summary>
        Public Property ShowDefaultItem As Boolean

        Public ReadOnly Property SelectedItem As SearchContextItem
            Get
                Return Items(SelectedIndex)
            End Get
        End Property
    End Class

    Public Class SearchBoxDropDownSettings
        Public Property Height As Unit
    End Class

    Public Class RadSearchBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property Text As String = ""
        ''' <summary>
        ''' Skin, ShowSearchButton, ShowLoadingIcon, EnableAutoComplete and DropDownSettings are
        ''' only stored and Render ignores them, so no search button, loading icon or autocomplete
        ''' list appears, unlike the Telerik control.
        ''' </summary>
        Public Property Skin As String
        Public Property ShowSearchButton As Boolean
        Public Property ShowLoadingIcon As Boolean
        Public Property EnableAutoComplete As Boolean
        Public ReadOnly Property DropDownSettings As New SearchBoxDropDownSettings
        Public ReadOnly Property SearchContext As New SearchContext

        Private ReadOnly Property ContextName As String
            Get
                Return UniqueID & "$Context"
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(),
                SearchContext.Items.ConvertAll(Function(item) item.Text).ToArray(),
                SearchContext.Items.ConvertAll(Function(item) item.Key).ToArray(),
                SearchContext.SelectedIndex}
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim state As Object() = savedState
            MyBase.LoadViewState(state(0))
            Dim texts As String() = state(1)
            Dim keys As String() = state(2)
            SearchContext.Items.Clear()
            For i As Integer = 0 To texts.Length - 1
                SearchContext.Items.Add(New SearchContextItem(texts(i), keys(i)))
            Next
            SearchContext.SelectedIndex = state(3)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Text = postCollection(postDataKey)
            If postCollection(ContextName) IsNot Nothing Then
                SearchContext.SelectedIndex = Integer.Parse(postCollection(ContextName))
            End If
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, ContextName)
            writer.RenderBeginTag(HtmlTextWriterTag.Select)
            For i As Integer = 0 To SearchContext.Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString())
                If i = SearchContext.SelectedIndex Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(SearchContext.Items(i).Text)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()

            ' The control's id, width and attributes (the designer's onkeydown) go on the text box.
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
            AddAttributesToRender(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub
    End Class

End Namespace
