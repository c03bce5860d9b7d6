' Lets a user choose which password lists are linked to the password list template whose ID is in
' Session("PasswordListTemplateID"), then applies that choice on Save. On the first request one
' query of all lists fills two boxes. Available gets lists not linked to this template, with those
' linked to another template shown disabled. Linked gets this template's lists, and
' Hidden_LinkedPasswordLists gets a copy of what Linked shows. Ten checkboxes are also set from
' the template's generic field settings. Link, Unlink and the two filters only reshape the boxes;
' Save unlinks removed lists, and for each newly linked list it aligns its generic field
' encryption with the checkboxes and then links it. Save and Cancel both redirect to the admin or
' the user templates page, chosen by Session("NavigatedFromAdministration").
Imports Telerik.Web.UI

Public Class passwords_templates_linkedpasswordlists
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock2 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents RadTabStrip1 As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents RadCodeBlock3 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents VertSpacingImage1 As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Filter text for Available; every rebuild keeps only lists whose name or tree path contains
    ''' it, compared in lower case.
    ''' </summary>
    Protected WithEvents tbAvailableFilter As Global.Telerik.Web.UI.RadTextBox
    Protected WithEvents rbtnClear As Global.Telerik.Web.UI.RadButton
    ''' <summary>
    ''' Lists not linked to this template. Each item carries PasswordList, TreePath and IsPrivate
    ''' attributes along with the list ID as its Value.
    ''' </summary>
    Protected WithEvents AvailablePasswordLists As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents AvailablePasswordListsCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadAjaxPanel1 As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents LinkButton As Global.Telerik.Web.UI.RadButton
    Protected WithEvents UnlinkButton As Global.Telerik.Web.UI.RadButton
    Protected WithEvents Image5 As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Filter text for Linked, applied the same way; changing or clearing it rebuilds both boxes
    ''' from the database.
    ''' </summary>
    Protected WithEvents tbAvailableFilter2 As Global.Telerik.Web.UI.RadTextBox
    Protected WithEvents rbtnClear2 As Global.Telerik.Web.UI.RadButton
    ''' <summary>
    ''' Lists that Save will treat as linked; it reads each item's Value as the list ID and its
    ''' PasswordList and IsPrivate attributes when linking.
    ''' </summary>
    Protected WithEvents LinkedPasswordLists As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents LinkedPasswordListCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadAjaxPanel6 As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents AccessPermissionsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents StatusLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents loadingImage1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    ''' <summary>
    ''' A snapshot taken at the last full rebuild, never changed by Link or Unlink, holding the ID
    ''' and name of each linked list that passed the Linked filter then.
    ''' </summary>
    Protected WithEvents Hidden_LinkedPasswordLists As Global.Telerik.Web.UI.RadListBox
    ''' <summary>
    ''' One checkbox per generic field, set from the template on the first request; Save compares
    ''' them with each newly linked list's own settings.
    ''' </summary>
    Protected WithEvents GenericField1Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField2Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField3Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField4Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField5Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField6Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField7Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField8Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField9Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GenericField10Encrypted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' All of this runs on the first request only; postbacks depend on the boxes, filters and
    ''' checkboxes carrying over the state set here and by later handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            Populate_PasswordLists()
            ApplyPasswordListTemplateColumnSettings()

            ' On a passive node Save is disabled three ways: its client click script is removed,
            ' it gets the disabled link style, and the server control is disabled.
            If Session("PassiveNode") = True Then
                SaveButton.OnClientClick = Nothing
                SaveButton.CssClass = "stLink2_Disabled"
                SaveButton.Enabled = False
            End If

        End If


    End Sub


    ''' <summary>
    ''' Reads each GenericFieldN_Settings string, splits it on semicolons and converts its eighth
    ''' part (index 7) with CBool. Each string must therefore have at least eight parts, and that
    ''' part must convert to Boolean, or an exception is thrown. With no rows the checkboxes keep
    ''' their markup state; with several rows the last row wins.
    ''' </summary>
    Sub ApplyPasswordListTemplateColumnSettings()

        Dim dtTemplateColumns As New DataTable
        ' The empty DataTable created just above is replaced at once by the query result.
        dtTemplateColumns = Passwordstate.PasswordListTemplate.QueryPasswordListTemplateColumnSettings(Session("PasswordListTemplateID"))

        If dtTemplateColumns.Rows.Count <> 0 Then

            For Each row As DataRow In dtTemplateColumns.Rows

                ' generic custom fields
                Dim GenericField1_Settings As String() = row("GenericField1_Settings").Split(";")
                Dim GenericField2_Settings As String() = row("GenericField2_Settings").Split(";")
                Dim GenericField3_Settings As String() = row("GenericField3_Settings").Split(";")
                Dim GenericField4_Settings As String() = row("GenericField4_Settings").Split(";")
                Dim GenericField5_Settings As String() = row("GenericField5_Settings").Split(";")
                Dim GenericField6_Settings As String() = row("GenericField6_Settings").Split(";")
                Dim GenericField7_Settings As String() = row("GenericField7_Settings").Split(";")
                Dim GenericField8_Settings As String() = row("GenericField8_Settings").Split(";")
                Dim GenericField9_Settings As String() = row("GenericField9_Settings").Split(";")
                Dim GenericField10_Settings As String() = row("GenericField10_Settings").Split(";")

                ' Only index 7 matters here: a value of "True" there checks the box and "False"
                ' clears it, whatever the other parts hold.
                GenericField1Encrypted.Checked = CBool(GenericField1_Settings(7))
                GenericField2Encrypted.Checked = CBool(GenericField2_Settings(7))
                GenericField3Encrypted.Checked = CBool(GenericField3_Settings(7))
                GenericField4Encrypted.Checked = CBool(GenericField4_Settings(7))
                GenericField5Encrypted.Checked = CBool(GenericField5_Settings(7))
                GenericField6Encrypted.Checked = CBool(GenericField6_Settings(7))
                GenericField7Encrypted.Checked = CBool(GenericField7_Settings(7))
                GenericField8Encrypted.Checked = CBool(GenericField8_Settings(7))
                GenericField9Encrypted.Checked = CBool(GenericField9_Settings(7))
                GenericField10Encrypted.Checked = CBool(GenericField10_Settings(7))

            Next

        End If

        dtTemplateColumns.Dispose()

    End Sub


    ''' <summary>
    ''' Rebuilds Available and Linked from one query, placing each row by comparing its
    ''' PasswordListTemplateID with the session template ID. Hidden_LinkedPasswordLists is inserted
    ''' into but never cleared here. Callers must clear it first, except on the first request, when
    ''' it starts empty.
    ''' </summary>
    Sub Populate_PasswordLists()

        AvailablePasswordLists.Items.Clear()
        LinkedPasswordLists.Items.Clear()

        ' The branches below handle rows with an empty template ID, this template's ID and any
        ' other ID.
        Dim dt As DataTable = Passwordstate.PasswordListTemplate.QueryLinkedTemplateToPasswordLists("")
        ' intCounter1 counts items put into Linked and Hidden together, intCounter2 those put into
        ' Available; inserting at the counter appends in query order, which SortItems reorders at
        ' the end.
        Dim intCounter1 As Integer = 0
        Dim intCounter2 As Integer = 0

        For Each row As DataRow In dt.Rows

            Dim NewListBoxItem As New RadListBoxItem
            Dim HiddenListBoxItem As New RadListBoxItem

            ' Path and name are joined with a backslash unless the path is the root "\" itself.
            ' For example, path "\" and list "Web" give "\Web", while path "\Ops" gives
            ' "\Ops\Web".
            If row("TreePath").ToString() = "\" Then
                NewListBoxItem.Text = row("TreePath").ToString() & row("PasswordList")
            Else
                NewListBoxItem.Text = row("TreePath").ToString() & "\" & row("PasswordList")
            End If

            NewListBoxItem.Value = row("PasswordListID")
            ' vbCr puts the tree path on its own line in the tooltip.
            NewListBoxItem.ToolTip = row("Description") & vbCr & "(Tree Path = " & row("TreePath").ToString() & ")"

            ' These attributes travel with the item into Linked if it is moved; Save passes
            ' PasswordList and IsPrivate on when linking.
            NewListBoxItem.Attributes.Add("PasswordList", row("PasswordList"))
            NewListBoxItem.Attributes.Add("TreePath", row("TreePath").ToString())
            NewListBoxItem.Attributes.Add("IsPrivate", row("PrivatePasswordList").ToString())

            ' An empty ImageFileName, or a DBNull one since its ToString is empty, falls back to
            ' the default key bullet.
            If row("ImageFileName").ToString() = "" Then
                NewListBoxItem.ImageUrl = "~/images/bullet_key.png"
            Else
                NewListBoxItem.ImageUrl = "/images/LookupImages/" & row("ImageFileName").ToString()
            End If


            ' A list linked to another template is listed disabled and greyed with a replacement
            ' tooltip. A list linked to this template matches neither branch and stays out of
            ' Available, so it is shown only in Linked.
            If row("PasswordListTemplateID").ToString() <> "" Then
                If row("PasswordListTemplateID").ToString() <> Session("PasswordListTemplateID") Then
                    NewListBoxItem.Enabled = False
                    NewListBoxItem.BackColor = Drawing.Color.Transparent
                    NewListBoxItem.ForeColor = Drawing.Color.DarkGray
                    NewListBoxItem.ToolTip = "Already linked to a different Template"

                    ' An empty filter keeps every row; otherwise, for example, filter "ops" keeps
                    ' "\Ops\Web" through its tree path even though the name does not match.
                    If tbAvailableFilter.Text = "" Then
                        AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                        intCounter2 += 1
                    ElseIf row("PasswordList").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Or row("TreePath").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Then
                        AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                        intCounter2 += 1
                    End If
                End If
            Else
                If tbAvailableFilter.Text = "" Then
                    AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                    intCounter2 += 1
                ElseIf row("PasswordList").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Or row("TreePath").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Then
                    AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                    intCounter2 += 1
                End If
            End If

            ' Rows linked to this template go to Linked, and a matching item with the same ID goes
            ' to Hidden so Save can later tell which linked lists were on show.
            If row("PasswordListTemplateID").ToString() = Session("PasswordListTemplateID") Then
                Dim NewListBoxItem2 As New RadListBoxItem

                ' This plain name is overwritten by the path form below; only the hidden item
                ' keeps the plain name.
                NewListBoxItem2.Text = row("PasswordList")
                NewListBoxItem2.Value = row("PasswordListID")
                NewListBoxItem2.ToolTip = row("Description") & vbCr & "(Tree Path = " & row("TreePath").ToString() & ")"

                NewListBoxItem2.Attributes.Add("PasswordList", row("PasswordList"))
                NewListBoxItem2.Attributes.Add("TreePath", row("TreePath").ToString())
                NewListBoxItem2.Attributes.Add("IsPrivate", row("PrivatePasswordList").ToString())

                HiddenListBoxItem.Text = row("PasswordList")
                HiddenListBoxItem.Value = row("PasswordListID")

                If row("TreePath").ToString() = "\" Then
                    NewListBoxItem2.Text = row("TreePath").ToString() & row("PasswordList")
                Else
                    NewListBoxItem2.Text = row("TreePath").ToString() & "\" & row("PasswordList")
                End If

                If row("ImageFileName").ToString() = "" Then
                    NewListBoxItem2.ImageUrl = "~/images/bullet_key.png"
                Else
                    NewListBoxItem2.ImageUrl = "/images/LookupImages/" & row("ImageFileName").ToString()
                End If

                ' Linked and Hidden pass the same filter test and share one counter, so Hidden
                ' ends with exactly the linked lists that passed tbAvailableFilter2.
                If tbAvailableFilter2.Text = "" Then
                    LinkedPasswordLists.Items.Insert(intCounter1, NewListBoxItem2)
                    Hidden_LinkedPasswordLists.Items.Insert(intCounter1, HiddenListBoxItem)
                    intCounter1 += 1
                ElseIf row("PasswordList").ToString().ToLower().Contains(tbAvailableFilter2.Text.ToLower()) Or row("TreePath").ToString().ToLower().Contains(tbAvailableFilter2.Text.ToLower()) Then
                    LinkedPasswordLists.Items.Insert(intCounter1, NewListBoxItem2)
                    Hidden_LinkedPasswordLists.Items.Insert(intCounter1, HiddenListBoxItem)
                    intCounter1 += 1
                End If
            End If
        Next

        ' Each box is sorted after all inserts, so the order rows came from the query does not
        ' show.
        AvailablePasswordLists.DataBind()
        AvailablePasswordLists.SortItems()

        LinkedPasswordLists.DataBind()
        LinkedPasswordLists.SortItems()

        Hidden_LinkedPasswordLists.DataBind()
        Hidden_LinkedPasswordLists.SortItems()

        ' Counts reflect only the items that passed the filters.
        AvailablePasswordListsCount.Text = "Count: " & AvailablePasswordLists.Items.Count
        LinkedPasswordListCount.Text = "Count: " & LinkedPasswordLists.Items.Count

        dt.Dispose()

    End Sub


    ''' <summary>
    ''' Rebuilds only Available, with the same placement rules and filter as Populate_PasswordLists,
    ''' and leaves Linked and Hidden untouched so unsaved additions to Linked stay there. Because
    ''' Available comes straight from the database, whether a list appears in it depends only on its
    ''' stored template link.
    ''' </summary>
    Sub Populate_AvailablePasswordLists()

        AvailablePasswordLists.Items.Clear()

        Dim dt As DataTable = Passwordstate.PasswordListTemplate.QueryLinkedTemplateToPasswordLists("")
        Dim intCounter2 As Integer = 0

        For Each row As DataRow In dt.Rows

            Dim NewListBoxItem As New RadListBoxItem

            If row("TreePath").ToString() = "\" Then
                NewListBoxItem.Text = row("TreePath").ToString() & row("PasswordList")
            Else
                NewListBoxItem.Text = row("TreePath").ToString() & "\" & row("PasswordList")
            End If

            NewListBoxItem.Value = row("PasswordListID")
            NewListBoxItem.ToolTip = row("Description") & vbCr & "(Tree Path = " & row("TreePath").ToString() & ")"

            NewListBoxItem.Attributes.Add("PasswordList", row("PasswordList"))
            NewListBoxItem.Attributes.Add("TreePath", row("TreePath").ToString())
            NewListBoxItem.Attributes.Add("IsPrivate", row("PrivatePasswordList").ToString())

            If row("ImageFileName").ToString() = "" Then
                NewListBoxItem.ImageUrl = "~/images/bullet_key.png"
            Else
                NewListBoxItem.ImageUrl = "/images/LookupImages/" & row("ImageFileName").ToString()
            End If

            ' Same placement as the full rebuild: another template gives a disabled item, this
            ' template gives none, and no template gives an enabled one.
            If row("PasswordListTemplateID").ToString() <> "" Then
                If row("PasswordListTemplateID").ToString() <> Session("PasswordListTemplateID") Then
                    NewListBoxItem.Enabled = False
                    NewListBoxItem.BackColor = Drawing.Color.Transparent
                    NewListBoxItem.ForeColor = Drawing.Color.DarkGray
                    NewListBoxItem.ToolTip = "Already linked to a different Template"

                    If tbAvailableFilter.Text = "" Then
                        AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                        intCounter2 += 1
                    ElseIf row("PasswordList").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Or row("TreePath").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Then
                        AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                        intCounter2 += 1
                    End If
                End If
            Else
                If tbAvailableFilter.Text = "" Then
                    AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                    intCounter2 += 1
                ElseIf row("PasswordList").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Or row("TreePath").ToString().ToLower().Contains(tbAvailableFilter.Text.ToLower()) Then
                    AvailablePasswordLists.Items.Insert(intCounter2, NewListBoxItem)
                    intCounter2 += 1
                End If
            End If


        Next

        AvailablePasswordLists.DataBind()
        AvailablePasswordLists.SortItems()

        AvailablePasswordListsCount.Text = "Count: " & AvailablePasswordLists.Items.Count
        ' The Linked count is rewritten too, though its items are unchanged.
        LinkedPasswordListCount.Text = "Count: " & LinkedPasswordLists.Items.Count

        dt.Dispose()

    End Sub


    ''' <summary>
    ''' Leaves without writing anything; the target page depends on the session flag being the
    ''' string "True", and Response.Redirect ends the response.
    ''' </summary>
    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click

        If Session("NavigatedFromAdministration") = "True" Then
            Response.Redirect("/admin/templates/default.aspx")
        Else
            Response.Redirect("/passwords/templates/default.aspx")
        End If

    End Sub


    ''' <summary>
    ''' Changes only the boxes; Hidden_LinkedPasswordLists and the database are untouched until Save
    ''' compares Linked with the stored links.
    ''' </summary>
    Protected Sub LinkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LinkButton.Click

        For intCounter = (AvailablePasswordLists.Items.Count - 1) To 0 Step -1
            If AvailablePasswordLists.Items(intCounter).Selected Then
                ' The lookup by value keeps a list ID from being added to Linked a second time.
                If LinkedPasswordLists.FindItemByValue(AvailablePasswordLists.SelectedValue) Is Nothing Then
                    LinkedPasswordLists.Items.Add(AvailablePasswordLists.SelectedItem)
                End If
            End If
        Next

        ' After the additions Linked is re-sorted and its selection cleared, then both counts are
        ' refreshed.
        LinkedPasswordLists.SortItems()
        LinkedPasswordLists.ClearSelection()

        AvailablePasswordListsCount.Text = "Count: " & AvailablePasswordLists.Items.Count
        LinkedPasswordListCount.Text = "Count: " & LinkedPasswordLists.Items.Count

    End Sub

    ''' <summary>
    ''' Mirrors LinkButton_Click toward Available without a duplicate check. Save unlinks a list
    ''' when it is missing from Linked but still present in Hidden.
    ''' </summary>
    Protected Sub UnlinkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnlinkButton.Click

        For intCounter = (LinkedPasswordLists.Items.Count - 1) To 0 Step -1
            If LinkedPasswordLists.Items(intCounter).Selected Then
                AvailablePasswordLists.Items.Add(LinkedPasswordLists.SelectedItem)
            End If
        Next

        ' Available is re-sorted and its selection cleared before the counts are refreshed.
        AvailablePasswordLists.SortItems()
        AvailablePasswordLists.ClearSelection()

        AvailablePasswordListsCount.Text = "Count: " & AvailablePasswordLists.Items.Count
        LinkedPasswordListCount.Text = "Count: " & LinkedPasswordLists.Items.Count

    End Sub


    ''' <summary>
    ''' Save works in two passes over the rows linked to this template: first it unlinks lists that
    ''' were shown in the Linked box and are no longer there, then it links lists that are new to
    ''' it. Nothing is written to the database before this handler runs, so Link, Unlink and the
    ''' filters only change what the page shows.
    ''' </summary>
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click

        ' first we need to unlinked any PasswordLists that were previously linked
        Dim dt As DataTable = Passwordstate.PasswordListTemplate.QueryLinkedTemplateToPasswordLists(Session("PasswordListTemplateID"))

        ' One table serves both passes, so the second pass sees the links as they stood before any
        ' unlink made in the first pass.
        For Each row As DataRow In dt.Rows

            ' Rows with an empty template ID are skipped entirely.
            If row("PasswordListTemplateID").ToString <> "" Then

                ' A list linked to this template that was shown in the Linked box (it is in
                ' Hidden_LinkedPasswordLists) and is no longer there is unlinked. One hidden from the
                ' box by its filter stays linked.
                If LinkedPasswordLists.FindItemByValue(row("PasswordListID").ToString) Is Nothing And Hidden_LinkedPasswordLists.FindItemByValue(row("PasswordListID").ToString) IsNot Nothing Then
                    Passwordstate.PasswordList.UnlinkPasswordListFromTemplate(row("PasswordListID").ToString)
                End If

            End If

        Next

        ' then we need to link any new PasswordLists
        Dim intCounter As Integer
        ' The session template ID is read once as a string for the lookups below.
        Dim strTemplateID As String = Session("PasswordListTemplateID")

        ' Every item now in Linked is checked, including ones added by Link since the last
        ' rebuild; linked lists hidden by the filter are absent but already linked.
        For intCounter = (LinkedPasswordLists.Items.Count - 1) To 0 Step -1

            ' An item counts as new when no row pairs its ID with this template's ID; already
            ' linked lists are skipped, so a second save with no changes links nothing.
            If Passwordstate.Common.QueryValueExistsInDataTable(dt, "PasswordListID", LinkedPasswordLists.Items(intCounter).Value, "PasswordListTemplateID", strTemplateID) = False Then

                ' Encryption is adjusted before LinkPasswordListToTemplate runs, so the list's own
                ' column settings are read as they were before linking.
                EncryptDecryptGenericFields(LinkedPasswordLists.Items(intCounter).Value)

                Passwordstate.PasswordList.LinkPasswordListToTemplate(Session("PasswordListTemplateID"), LinkedPasswordLists.Items(intCounter).Value, LinkedPasswordLists.Items(intCounter).Attributes("PasswordList"), True, LinkedPasswordLists.Items(intCounter).Attributes("IsPrivate"))
            End If

        Next

        dt.Dispose()

        ' Same redirect choice as Cancel, made only after both passes have finished.
        If Session("NavigatedFromAdministration") = "True" Then
            Response.Redirect("/admin/templates/default.aspx")
        Else
            Response.Redirect("/passwords/templates/default.aspx")
        End If

    End Sub


    ''' <summary>
    ''' Scans every item without stopping early and returns True if any item's Value equals
    ''' strValue; an empty box gives False.
    ''' </summary>
    Protected Function ListBoxContains(ByVal myRadListBox As RadListBox, ByVal strValue As String) As Boolean

        Dim bExistsAlready As Boolean = False

        For i As Integer = 0 To myRadListBox.Items.Count - 1
            If myRadListBox.Items(i).Value = strValue Then
                bExistsAlready = True
            End If
        Next

        Return bExistsAlready

    End Function

    ''' <summary>
    ''' Aligns one list's ten generic fields with the template checkboxes. It reads the list's
    ''' current flag for each field from index 7 of its settings, then for each field whose flag
    ''' differs calls Encrypt when the checkbox is checked and Decrypt when it is clear. Fields that
    ''' already match get no call.
    ''' </summary>
    Sub EncryptDecryptGenericFields(ByVal PasswordListID As String)

        Dim dt As New DataTable
        dt = Passwordstate.PasswordList.QueryPasswordListColumnSettings(PasswordListID)

        ' Flags start False, so if the query returns no rows every checked box leads to encryption
        ' and nothing is decrypted; with several rows the last row's values are used.
        Dim Orig_GenericField1Encrypted As Boolean = False
        Dim Orig_GenericField2Encrypted As Boolean = False
        Dim Orig_GenericField3Encrypted As Boolean = False
        Dim Orig_GenericField4Encrypted As Boolean = False
        Dim Orig_GenericField5Encrypted As Boolean = False
        Dim Orig_GenericField6Encrypted As Boolean = False
        Dim Orig_GenericField7Encrypted As Boolean = False
        Dim Orig_GenericField8Encrypted As Boolean = False
        Dim Orig_GenericField9Encrypted As Boolean = False
        Dim Orig_GenericField10Encrypted As Boolean = False

        For Each row As DataRow In dt.Rows

            Dim GenericField1_Settings As String() = row("GenericField1_Settings").Split(";")
            Dim GenericField2_Settings As String() = row("GenericField2_Settings").Split(";")
            Dim GenericField3_Settings As String() = row("GenericField3_Settings").Split(";")
            Dim GenericField4_Settings As String() = row("GenericField4_Settings").Split(";")
            Dim GenericField5_Settings As String() = row("GenericField5_Settings").Split(";")
            Dim GenericField6_Settings As String() = row("GenericField6_Settings").Split(";")
            Dim GenericField7_Settings As String() = row("GenericField7_Settings").Split(";")
            Dim GenericField8_Settings As String() = row("GenericField8_Settings").Split(";")
            Dim GenericField9_Settings As String() = row("GenericField9_Settings").Split(";")
            Dim GenericField10_Settings As String() = row("GenericField10_Settings").Split(";")

            ' Same index 7 rule as the template settings: a string with fewer than eight parts, or
            ' a part CBool cannot convert, throws before any field is changed.
            Orig_GenericField1Encrypted = CBool(GenericField1_Settings(7))
            Orig_GenericField2Encrypted = CBool(GenericField2_Settings(7))
            Orig_GenericField3Encrypted = CBool(GenericField3_Settings(7))
            Orig_GenericField4Encrypted = CBool(GenericField4_Settings(7))
            Orig_GenericField5Encrypted = CBool(GenericField5_Settings(7))
            Orig_GenericField6Encrypted = CBool(GenericField6_Settings(7))
            Orig_GenericField7Encrypted = CBool(GenericField7_Settings(7))
            Orig_GenericField8Encrypted = CBool(GenericField8_Settings(7))
            Orig_GenericField9Encrypted = CBool(GenericField9_Settings(7))
            Orig_GenericField10Encrypted = CBool(GenericField10_Settings(7))

        Next

        dt.Dispose()

        ' remember this logic when doing rotation - if existing column is true, that is encryption
        If Orig_GenericField1Encrypted <> GenericField1Encrypted.Checked Then
            If GenericField1Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField1")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField1")
            End If
        End If

        ' Each remaining field repeats this test with its own checkbox and column name,
        ' independent of the others.
        If Orig_GenericField2Encrypted <> GenericField2Encrypted.Checked Then
            If GenericField2Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField2")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField2")
            End If
        End If

        If Orig_GenericField3Encrypted <> GenericField3Encrypted.Checked Then
            If GenericField3Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField3")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField3")
            End If
        End If

        If Orig_GenericField4Encrypted <> GenericField4Encrypted.Checked Then
            If GenericField4Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField4")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField4")
            End If
        End If

        If Orig_GenericField5Encrypted <> GenericField5Encrypted.Checked Then
            If GenericField5Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField5")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField5")
            End If
        End If

        If Orig_GenericField6Encrypted <> GenericField6Encrypted.Checked Then
            If GenericField6Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField6")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField6")
            End If
        End If

        If Orig_GenericField7Encrypted <> GenericField7Encrypted.Checked Then
            If GenericField7Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField7")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField7")
            End If
        End If

        If Orig_GenericField8Encrypted <> GenericField8Encrypted.Checked Then
            If GenericField8Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField8")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField8")
            End If
        End If

        If Orig_GenericField9Encrypted <> GenericField9Encrypted.Checked Then
            If GenericField9Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField9")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField9")
            End If
        End If

        If Orig_GenericField10Encrypted <> GenericField10Encrypted.Checked Then
            If GenericField10Encrypted.Checked = True Then
                Passwordstate.PasswordList.EncryptGenericFieldValues(PasswordListID, "GenericField10")
            Else
                Passwordstate.PasswordList.DecryptGenericFieldValues(PasswordListID, "GenericField10")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds only Available, so unsaved changes in Linked survive a change of this filter.
    ''' </summary>
    Protected Sub tbAvailableFilter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbAvailableFilter.TextChanged

        Populate_AvailablePasswordLists()

    End Sub


    Protected Sub rbtnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnClear.Click

        ' The text is cleared before the rebuild because Populate_AvailablePasswordLists reads it.
        tbAvailableFilter.Text = ""
        Populate_AvailablePasswordLists()

    End Sub

    ''' <summary>
    ''' Hidden must be emptied first because Populate_PasswordLists adds to it without clearing.
    ''' Otherwise a list now filtered out of Linked would stay in Hidden, and Save, finding it there
    ''' but not in Linked, would unlink it. Both boxes are reloaded from the database, so unsaved
    ''' moves are lost.
    ''' </summary>
    Protected Sub tbAvailableFilter2_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbAvailableFilter2.TextChanged
        Hidden_LinkedPasswordLists.Items.Clear()
        Populate_PasswordLists()
    End Sub


    ''' <summary>
    ''' Clearing the Linked filter reloads both boxes from the database, dropping unsaved moves.
    ''' The hidden box is cleared first, as when the filter changes.
    ''' </summary>
    Protected Sub rbtnClear2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnClear2.Click
        Hidden_LinkedPasswordLists.Items.Clear()
        ' The text is cleared before the rebuild because Populate_PasswordLists reads it.
        tbAvailableFilter2.Text = ""
        Populate_PasswordLists()
    End Sub

End Class
