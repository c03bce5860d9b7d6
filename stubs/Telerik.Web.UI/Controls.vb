' Stand-ins for Telerik's other controls that the page uses, written for this project as plain Web
' Forms controls. Full postbacks stand in for Telerik's partial (AJAX) updates.
Namespace Telerik.Web.UI

    Public Class RadTextBox
        Inherits TextBox

        Public Property EmptyMessage As String

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            If EmptyMessage <> "" Then writer.AddAttribute("placeholder", EmptyMessage)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Public Class ButtonIcon
        Public Property PrimaryIconCssClass As String
    End Class

    Public Class RadButton
        Inherits Button

        Public Property Skin As String
        Public Property AutoPostBack As Boolean = True

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Icon As New ButtonIcon

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            If Icon.PrimaryIconCssClass <> "" Then CssClass = Trim(CssClass & " " & Icon.PrimaryIconCssClass)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class RadPageView
        Inherits Panel
    End Class

    Public Class RadCodeBlock
        Inherits PlaceHolder
    End Class

    ''' <summary>
    ''' Renders nothing and registers no scripts in this stub, unlike Telerik's RadScriptManager,
    ''' which builds on ASP.NET's ScriptManager.
    ''' </summary>
    Public Class RadScriptManager
        Inherits Control

        Public Property AsyncPostBackTimeout As Integer
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property UpdatePanelRenderMode As String
    End Class

    <ParseChildren(True)>
    Public Class AjaxSetting
        Public Property AjaxControlID As String

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    <ParseChildren(True)>
    Public Class RadAjaxManager
        Inherits Control

        Public Property AsyncPostBackTimeout As Integer

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)
    End Class

    Public Class RadTab
        Public Property Text As String
    End Class

    Public Class RadTabStrip
        Inherits WebControl

        Public Property Orientation As String
        Public Property MultiPageID As String
        Public Property SelectedIndex As Integer
        Public Property Skin As String
        Public Property CausesValidation As Boolean

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As New List(Of RadTab)

        ''' <summary>
        ''' Tabs render as plain text spans, and MultiPageID, SelectedIndex and Orientation are
        ''' ignored, so clicking a tab does nothing in this stub. Telerik's RadTabStrip selects the
        ''' tab and switches the view of the linked RadMultiPage.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each radTab In Tabs
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                writer.WriteEncodedText(radTab.Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class

    ''' <summary>Renders only its selected RadPageView.</summary>
    <ParseChildren(False), PersistChildren(True)>
    Public Class RadMultiPage
        Inherits WebControl

        Public Property SelectedIndex As Integer

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim views = Controls.OfType(Of RadPageView)().ToList()
            For Each child As Control In Controls
                If Not TypeOf child Is RadPageView OrElse views.IndexOf(child) = SelectedIndex Then child.RenderControl(writer)
            Next
        End Sub
    End Class

End Namespace
