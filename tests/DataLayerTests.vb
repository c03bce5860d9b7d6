''' <summary>The rules of the data layer that the page's Save rests on.</summary>
Public Class DataLayerTests
    Inherits DatabaseTest

    <Fact>
    Public Sub EncryptingThenDecryptingAFieldGivesBackItsValues()
        Dim list = NewList(NewTag(), "\")
        ' The third row's NULL shows that empty values are skipped: FieldValues reads it as ""
        ' both before and after the two passes.
        Query("INSERT INTO Passwords (PasswordListID, Title, GenericField3) VALUES (@p0, 'a', 'first'), (@p0, 'b', 'second'), (@p0, 'c', NULL)", CInt(list))

        PasswordList.EncryptGenericFieldValues(list, "GenericField3")
        Dim encrypted = FieldValues(list, "GenericField3")
        ' This only checks that the stored values changed and stayed distinct. The round trip
        ' below proves they decrypt to the originals.
        Assert.True(encrypted(0) <> "first" And encrypted(1) <> "second" And encrypted(0) <> encrypted(1))

        PasswordList.DecryptGenericFieldValues(list, "GenericField3")
        Assert.Equal({"first", "second", ""}, FieldValues(list, "GenericField3"))
    End Sub

    <Fact>
    Public Sub LinkingClearsAFieldOfAnotherTypeAndKeepsOneOfTheSameType()
        ' The template's field 1 gets the type URL (part 1 of its settings), which the assertions
        ' expect to differ from the new list's field 1 type. Field 2 is left at both tables'
        ' defaults, whose types are expected to match.
        Dim tag = NewTag(), template = NewTemplate(tag, "Address;URL;True;False;;;100;False"), list = NewList(tag, "\")
        Query("INSERT INTO Passwords (PasswordListID, Title, GenericField1, GenericField2) VALUES (@p0, 'a', 'x', 'y')", CInt(list))

        PasswordList.LinkPasswordListToTemplate(template, list, tag, True, "False")

        Assert.Equal({""}, FieldValues(list, "GenericField1"))
        Assert.Equal({"y"}, FieldValues(list, "GenericField2"))
        Assert.Equal(template, TemplateOf(list))
    End Sub

    <Fact>
    Public Sub TheQueryWithATemplateReturnsOnlyThatTemplatesLists()
        Dim tag = NewTag(), template = NewTemplate(tag), other = NewTemplate("Other " & tag)
        Dim mine = NewList("Mine", "\", template)
        NewList("Other", "\", other)
        ' Of the three lists, one is on this template, one is on another template and one is
        ' unlinked. Together they show that a non-empty ID filters the result instead of returning
        ' every list.
        NewList("Unlinked", "\")

        Dim rows = PasswordListTemplate.QueryLinkedTemplateToPasswordLists(template).Rows.Cast(Of DataRow)()
        Assert.Equal({mine}, rows.Select(Function(row) row("PasswordListID").ToString()))
    End Sub

End Class
