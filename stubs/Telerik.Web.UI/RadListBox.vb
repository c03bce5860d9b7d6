' Stand-in for Telerik's RadListBox, written for this project: a multiple-selection list whose
' items keep their state across postbacks.
Namespace Telerik.Web.UI

    Public Class RadListBoxItem
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ToolTip As String = ""
        Public Property ImageUrl As String = ""
        Public Property Enabled As Boolean = True
        Public Property Selected As Boolean
        Public Property ForeColor As Drawing.Color
        Public Property BackColor As Drawing.Color
        Public ReadOnly Property Attributes As New AttributeCollection(New StateBag())
        Friend Owner As RadListBoxItemCollection

        Friend Function SaveState() As Object()
            Dim keys As New ArrayList(Attributes.Keys)
            Dim values As New ArrayList
            For Each key As String In keys
                values.Add(Attributes(key))
            Next
            Return New Object() {Text, Value, ToolTip, ImageUrl, Enabled, Selected, ForeColor, BackColor, keys.ToArray(GetType(String)), values.ToArray(GetType(String))}
        End Function

        Friend Shared Function FromState(state As Object()) As RadListBoxItem
            Dim item As New RadListBoxItem With {.Text = state(0), .Value = state(1), .ToolTip = state(2), .ImageUrl = state(3),
                .Enabled = state(4), .Selected = state(5), .ForeColor = state(6), .BackColor = state(7)}
            Dim keys As String() = state(8), values As String() = state(9)
            For i = 0 To keys.Length - 1
                item.Attributes.Add(keys(i), values(i))
            Next
            Return item
        End Function
    End Class

    ''' <summary>Adding or inserting an item that sits in another collection moves it out of that one.</summary>
    Public Class RadListBoxItemCollection
        Inherits Collections.ObjectModel.Collection(Of RadListBoxItem)

        Protected Overrides Sub InsertItem(index As Integer, item As RadListBoxItem)
            If item.Owner IsNot Nothing Then item.Owner.Remove(item)
            MyBase.InsertItem(Math.Min(index, Count), item)
            item.Owner = Me
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each listItem In Items
                listItem.Owner = Nothing
            Next
            MyBase.ClearItems()
        End Sub

        Friend Sub SortByText(descending As Boolean)
            CType(Items, List(Of RadListBoxItem)).Sort(Function(a, b) If(descending, -1, 1) * String.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase))
        End Sub
    End Class

    Public Class RadListBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public ReadOnly Property Items As New RadListBoxItemCollection
        Public Property Skin As String
        Public Property SelectionMode As String
        Public Property Sort As String = "None"
        ''' <summary>
        ''' AutoPostBack is stored but never rendered, so changing the selection posts nothing in
        ''' this stub. Telerik's RadListBox posts back on a selection change when AutoPostBack is
        ''' True.
        ''' </summary>
        Public Property AutoPostBack As Boolean
        Public Property CausesValidation As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public ReadOnly Property SelectedItem As RadListBoxItem
            Get
                Return Items.FirstOrDefault(Function(i) i.Selected)
            End Get
        End Property

        Public ReadOnly Property SelectedValue As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.Value)
            End Get
        End Property

        Public Function FindItemByValue(value As String) As RadListBoxItem
            Return Items.FirstOrDefault(Function(i) i.Value = value)
        End Function

        Public Sub ClearSelection()
            For Each item In Items
                item.Selected = False
            Next
        End Sub

        Public Sub SortItems()
            If Sort <> "None" Then Items.SortByText(Sort = "Descending")
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), Items.Select(Function(i) i.SaveState()).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(state As Object)
            Dim pair As Pair = state
            MyBase.LoadViewState(pair.First)
            For Each itemState As Object() In pair.Second
                Items.Add(RadListBoxItem.FromState(itemState))
            Next
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted = If(postCollection.GetValues(postDataKey), New String() {})
            For Each item In Items
                item.Selected = posted.Contains(item.Value)
            Next
            Return False
        End Function

        ''' <summary>
        ''' This is empty, and LoadPostData always returns False, so this stub never raises a
        ''' selection-changed event. Telerik's RadListBox raises SelectedIndexChanged.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            ' The box always allows multiple selections and SelectionMode is ignored in this stub.
            ' Telerik's RadListBox allows one selected item unless SelectionMode is Multiple.
            writer.AddAttribute("multiple", "multiple")
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each item In Items
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Value)
                writer.AddAttribute(HtmlTextWriterAttribute.Title, item.ToolTip)
                If Not item.Enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                If item.Selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                If Not item.ForeColor.IsEmpty Then writer.AddStyleAttribute(HtmlTextWriterStyle.Color, Drawing.ColorTranslator.ToHtml(item.ForeColor))
                If Not item.BackColor.IsEmpty Then writer.AddStyleAttribute(HtmlTextWriterStyle.BackgroundColor, Drawing.ColorTranslator.ToHtml(item.BackColor))
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class

End Namespace
