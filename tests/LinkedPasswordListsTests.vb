''' <summary>One test for each job of the Linked Password Lists page, through the running site.</summary>
Public Class LinkedPasswordListsTests
    Inherits DatabaseTest

    <Fact>
    Public Sub OpeningShowsTheAvailableAndTheLinkedLists()
        Dim tag = NewTag(), template = NewTemplate(tag), other = NewTemplate("Other " & tag)
        ' The three lists cover the states the page tells apart: unlinked, linked to this template
        ' under a deeper tree path, and linked to another template.
        Dim unlinked = NewList("Unlinked", "\"), linked = NewList("Linked", "\Infra", template), elsewhere = NewList("Elsewhere", "\", other)

        Dim page = OpenPage(tag)

        Dim available = page.Items("AvailablePasswordLists")
        Assert.DoesNotContain("disabled", available(unlinked))
        ' A list linked to another template stays in the Available box but is disabled, with a
        ' tool tip saying why.
        Assert.Contains("title=""Already linked to a different Template"" disabled=""disabled""", available(elsewhere))
        Assert.False(available.ContainsKey(linked))
        Assert.Equal({linked}, page.Items("LinkedPasswordLists").Keys)
        ' Available counts every list not on this template, including other rows in the database,
        ' so the expected number comes from a query. IS DISTINCT FROM also counts unlinked (NULL)
        ' lists, which = would skip.
        Assert.Equal(CInt(Query("SELECT count(*) FROM PasswordLists WHERE PasswordListTemplateID IS DISTINCT FROM @p0", CInt(template)).Rows(0)(0)), page.Count("AvailablePasswordListsCount"))
        Assert.Equal(1, page.Count("LinkedPasswordListCount"))
        Assert.Contains("Link to Template <strong>'" & tag & "'</strong>", page.Html)

        Dim withoutSession As New Browser
        withoutSession.Open("/passwords/templates/linkedpasswordlists.aspx")
        ' A fresh Browser has no session, so the page is expected to send it back to the overview.
        Assert.Equal("/passwords/templates/default.aspx", withoutSession.Location)
    End Sub

    <Fact>
    Public Sub FilteringAvailableByNameOrTreePathAndClearingTheFilter()
        Dim tag = NewTag(), template = NewTemplate(tag)
        Dim byName = NewList("Web " & tag, "\"), byTreePath = NewList("Mail", "\Zone" & tag), neither = NewList("Files", "\")
        Dim page = OpenPage(tag)

        ' Naming the filter box in __EVENTTARGET makes the postback act as the box's own change
        ' event. The lower-case tag checks that matching ignores case.
        page.PostBack("__EVENTTARGET", "tbAvailableFilter", "tbAvailableFilter", tag.ToLower())
        ' One list matches on its name and one on its tree path. "Files" under "\" matches
        ' neither.
        Assert.Equal({byName, byTreePath}, page.Items("AvailablePasswordLists").Keys)
        Assert.Equal(2, page.Count("AvailablePasswordListsCount"))

        ' The filter text is still posted with the Clear button, so the page itself must empty the
        ' filter.
        page.PostBack("tbAvailableFilter", tag.ToLower(), "rbtnClear", "")
        Assert.Contains(neither, page.Items("AvailablePasswordLists").Keys)
        Assert.Equal(page.Items("AvailablePasswordLists").Count, page.Count("AvailablePasswordListsCount"))
    End Sub

    <Fact>
    Public Sub FilteringLinkedAndClearingTheFilter()
        Dim tag = NewTag(), template = NewTemplate(tag)
        Dim gamma = NewList("Gamma", "\", template), delta = NewList("Delta", "\", template)
        Dim page = OpenPage(tag)

        ' "GAM" in capitals still matches "Gamma".
        page.PostBack("__EVENTTARGET", "tbAvailableFilter2", "tbAvailableFilter2", "GAM")
        Assert.Equal({gamma}, page.Items("LinkedPasswordLists").Keys)
        Assert.Equal(1, page.Count("LinkedPasswordListCount"))

        page.PostBack("tbAvailableFilter2", "GAM", "rbtnClear2", "")
        ' Delta comes before Gamma although it was created later, which puts the cleared Linked
        ' box in name order.
        Assert.Equal({delta, gamma}, page.Items("LinkedPasswordLists").Keys)
    End Sub

    <Fact>
    Public Sub LinkingAndUnlinkingMoveTheListsOnThePageOnly()
        Dim tag = NewTag(), template = NewTemplate(tag)
        Dim one = NewList("One " & tag, "\"), two = NewList("Two " & tag, "\"), linked = NewList("Linked", "\", template)
        Dim page = OpenPage(tag)
        Dim availableCount = page.Count("AvailablePasswordListsCount")

        ' Repeating a name posts several values, as a multiple select does. The button's name and
        ' caption mark which submit button was pressed.
        page.PostBack("AvailablePasswordLists", one, "AvailablePasswordLists", two, "LinkButton", ">>")
        page.PostBack("LinkedPasswordLists", linked, "UnlinkButton", "<<")

        Assert.Equal({one, two}, page.Items("LinkedPasswordLists").Keys)
        Dim available = page.Items("AvailablePasswordLists")
        Assert.True(available.ContainsKey(linked) And Not available.ContainsKey(one) And Not available.ContainsKey(two))
        ' One list moved into Available and two moved out, so its count drops by one.
        Assert.Equal(availableCount - 1, page.Count("AvailablePasswordListsCount"))
        Assert.Equal(2, page.Count("LinkedPasswordListCount"))
        ' The database is unchanged: one has no template and linked keeps its template, because
        ' moving lists only changes the page until Save.
        Assert.Equal("", TemplateOf(one))
        Assert.Equal(template, TemplateOf(linked))
    End Sub

    <Fact>
    Public Sub SavingLinksConvertsAndUnlinksThenGoesBackToTheAdminOverview()
        ' The added list's password holds db01 in field 1, so the test can check what Save does to
        ' existing values under this template's settings.
        Dim tag = NewTag(), template = NewTemplate(tag, "Host;Free Text;True;False;;;100;True")
        ' The list named hidden stays linked but is filtered out of view before Save. Save must
        ' not unlink a list just because the Linked box does not show it.
        Dim added = NewList("Added", "\"), removed = NewList("Removed", "\", template), hidden = NewList("Hidden", "\", template)
        Query("INSERT INTO Passwords (PasswordListID, Title, GenericField1) VALUES (@p0, 'Server', 'db01')", CInt(added))
        Dim page = OpenPage(tag, "/admin/templates/default.aspx")

        ' Filtering the Linked box to "Removed" hides hidden while the buttons below run.
        page.PostBack("__EVENTTARGET", "tbAvailableFilter2", "tbAvailableFilter2", "Removed")
        page.PostBack("AvailablePasswordLists", added, "LinkButton", ">>")
        page.PostBack("LinkedPasswordLists", removed, "UnlinkButton", "<<")
        page.PostBack("__EVENTTARGET", "SaveButton")

        ' The page was opened from /admin/, so the session makes Save return there.
        Assert.Equal("/admin/templates/default.aspx", page.Location)
        Assert.Equal(template, TemplateOf(added))
        Assert.Equal("", TemplateOf(removed))
        Assert.Equal(template, TemplateOf(hidden))
        Assert.Equal("Host;Free Text;True;False;;;100;True", Query("SELECT GenericField1_Settings FROM PasswordLists WHERE PasswordListID = @p0", CInt(added)).Rows(0)(0))
        ' The stored value is no longer db01, and the data layer's decryption gives it back. So
        ' Save encrypted it with the same key and format as EncryptGenericFieldValues.
        Assert.NotEqual("db01", FieldValues(added, "GenericField1")(0))
        PasswordList.DecryptGenericFieldValues(added, "GenericField1")
        Assert.Equal({"db01"}, FieldValues(added, "GenericField1"))
    End Sub

    <Fact>
    Public Sub CancellingLeavesTheDatabaseAndGoesBackToTheOverview()
        Dim tag = NewTag(), template = NewTemplate(tag), list = NewList("List", "\")
        Dim page = OpenPage(tag)

        page.PostBack("AvailablePasswordLists", list, "LinkButton", ">>")
        page.PostBack("__EVENTTARGET", "CancelButton")

        ' Opened from the default overview, Cancel returns there, and the list linked on the page
        ' stays unlinked in the database.
        Assert.Equal("/passwords/templates/default.aspx", page.Location)
        Assert.Equal("", TemplateOf(list))
    End Sub

End Class
