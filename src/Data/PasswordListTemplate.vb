Namespace Passwordstate

    Public Class PasswordListTemplate

        ''' <summary>The template's row, with its ten GenericFieldN_Settings.</summary>
        Public Shared Function QueryPasswordListTemplateColumnSettings(templateID As String) As DataTable
            Return Query("SELECT * FROM PasswordListTemplates WHERE PasswordListTemplateID = @p0", CInt(templateID))
        End Function

        ''' <summary>Every password list where templateID is "", else the lists linked to that template.</summary>
        Public Shared Function QueryLinkedTemplateToPasswordLists(templateID As String) As DataTable
            If templateID = "" Then Return Query("SELECT * FROM PasswordLists")
            Return Query("SELECT * FROM PasswordLists WHERE PasswordListTemplateID = @p0", CInt(templateID))
        End Function

    End Class

End Namespace
