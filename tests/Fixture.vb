<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each test makes its own templates and lists in the site's database, named with a tag of its own.</summary>
Module Fixture

    ''' <summary>
    ''' These hold the IDs of every template and list made through NewTemplate and NewList, so that
    ''' RemoveCreated can delete them. The lists are shared by all tests, and the assembly attribute
    ''' above keeps tests from running in parallel.
    ''' </summary>
    Private ReadOnly CreatedTemplates As New List(Of Integer), CreatedLists As New List(Of Integer)

    Function NewTag() As String
        ' Eight characters of a new GUID give each test names that its own overview lookups and
        ' filters can match.
        Return "Tag" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Part 1 of the default settings, "Free Text", is the type that LinkPasswordListToTemplate
    ''' compares.
    ''' </summary>
    Function NewTemplate(name As String, Optional field1Settings As String = "Name;Free Text;True;False;;;100;False") As String
        Return Created(CreatedTemplates, Query("INSERT INTO PasswordListTemplates (PasswordListTemplateName, GenericField1_Settings) VALUES (@p0, @p1) RETURNING PasswordListTemplateID", name, field1Settings))
    End Function

    Function NewList(name As String, treePath As String, Optional templateID As String = Nothing) As String
        ' A missing templateID is stored as NULL, which leaves the list unlinked. Otherwise the ID
        ' is passed as an integer to match the column.
        Return Created(CreatedLists, Query("INSERT INTO PasswordLists (PasswordList, TreePath, PasswordListTemplateID) VALUES (@p0, @p1, @p2) RETURNING PasswordListID", name, treePath, If(templateID Is Nothing, DBNull.Value, CObj(CInt(templateID)))))
    End Function

    Private Function Created(ids As List(Of Integer), dt As DataTable) As String
        ' RETURNING puts the new ID in the first cell. It is kept as an Integer for the ANY(@p0)
        ' array in RemoveCreated and returned as text, because the data layer takes IDs as
        ' strings.
        ids.Add(dt.Rows(0)(0))
        Return dt.Rows(0)(0).ToString()
    End Function

    ''' <summary>Removes the test's lists, with their passwords, and its templates.</summary>
    Sub RemoveCreated()
        ' Lists are deleted first, since a list may still point at one of these templates through
        ' PasswordListTemplateID.
        Query("DELETE FROM PasswordLists WHERE PasswordListID = ANY(@p0)", CreatedLists.ToArray())
        Query("DELETE FROM PasswordListTemplates WHERE PasswordListTemplateID = ANY(@p0)", CreatedTemplates.ToArray())
        CreatedLists.Clear()
        CreatedTemplates.Clear()
    End Sub

    Function TemplateOf(listID As String) As String
        ' An unlinked list's NULL comes back as "", which the tests compare against.
        Return Query("SELECT PasswordListTemplateID FROM PasswordLists WHERE PasswordListID = @p0", CInt(listID)).Rows(0)(0).ToString()
    End Function

    Function FieldValues(listID As String, field As String) As String()
        Return Query("SELECT " & field & " FROM Passwords WHERE PasswordListID = @p0 ORDER BY PasswordID", CInt(listID)).Rows.Cast(Of DataRow)().Select(Function(row) row(0).ToString()).ToArray()
    End Function

    ''' <summary>Opens the overview, then the page for the template chosen there.</summary>
    Function OpenPage(templateName As String, Optional overview As String = "/passwords/templates/default.aspx") As Browser
        Dim browser As New Browser
        browser.Open(overview)
        ' The overview's link href is "?PasswordListTemplateID=n". Appending it requests the
        ' overview again with that choice, which stores the template in the session and redirects.
        browser.Open(overview & Regex.Match(browser.Html, "<a href=""([^""]+)"">" & templateName & "</a>").Groups(1).Value)
        ' Browser does not follow redirects, so the redirect target is opened by hand with the
        ' session cookie that the overview set.
        browser.Open(browser.Location)
        Return browser
    End Function

End Module

Public MustInherit Class DatabaseTest
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes each test's class instance after the test runs, so its rows are removed
        ' even when an assertion fails.
        RemoveCreated()
    End Sub
End Class
