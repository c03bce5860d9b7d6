Imports System.Security.Cryptography

Namespace Passwordstate

    Public Class PasswordList

        ''' <summary>The list's row, with its ten GenericFieldN_Settings.</summary>
        Public Shared Function QueryPasswordListColumnSettings(passwordListID As String) As DataTable
            Return Query("SELECT * FROM PasswordLists WHERE PasswordListID = @p0", CInt(passwordListID))
        End Function

        ''' <summary>Encrypts the field's stored values in every password of the list.</summary>
        Public Shared Sub EncryptGenericFieldValues(passwordListID As String, fieldName As String)
            ConvertGenericFieldValues(passwordListID, fieldName, True)
        End Sub

        ''' <summary>Decrypts the field's stored values in every password of the list.</summary>
        Public Shared Sub DecryptGenericFieldValues(passwordListID As String, fieldName As String)
            ConvertGenericFieldValues(passwordListID, fieldName, False)
        End Sub

        ''' <summary>
        ''' Links the list to the template and gives it the template's ten settings. Where a field's
        ''' type (part 1 of its settings) differs between the two, the field's values in the list's
        ''' passwords are cleared.
        ''' </summary>
        Public Shared Sub LinkPasswordListToTemplate(templateID As String, passwordListID As String, passwordListName As String, linked As Boolean, isPrivate As String)
            Dim template As DataRow = PasswordListTemplate.QueryPasswordListTemplateColumnSettings(templateID).Rows(0)
            Dim list As DataRow = QueryPasswordListColumnSettings(passwordListID).Rows(0)
            Dim settings As New List(Of String)
            For n = 1 To 10
                Dim field = "GenericField" & n
                If template(field & "_Settings").Split(";")(1) <> list(field & "_Settings").Split(";")(1) Then
                    Query("UPDATE Passwords SET " & field & " = NULL WHERE PasswordListID = @p0", CInt(passwordListID))
                End If
                settings.Add(field & "_Settings = t." & field & "_Settings")
            Next
            Query("UPDATE PasswordLists SET PasswordListTemplateID = t.PasswordListTemplateID, " & String.Join(", ", settings) &
                  " FROM PasswordListTemplates t WHERE t.PasswordListTemplateID = @p0 AND PasswordListID = @p1", CInt(templateID), CInt(passwordListID))
        End Sub

        ''' <summary>Removes the link; the list keeps its settings and values.</summary>
        Public Shared Sub UnlinkPasswordListFromTemplate(passwordListID As String)
            Query("UPDATE PasswordLists SET PasswordListTemplateID = NULL WHERE PasswordListID = @p0", CInt(passwordListID))
        End Sub

        ''' <summary>
        ''' AES with the key in web.config's setting "EncryptionKey"; a stored value is the Base64 of
        ''' its random IV followed by the cipher text.
        ''' </summary>
        Private Shared Sub ConvertGenericFieldValues(passwordListID As String, fieldName As String, encrypt As Boolean)
            Dim passwords = Query("SELECT PasswordID, " & fieldName & " FROM Passwords WHERE PasswordListID = @p0", CInt(passwordListID))
            Using cipher As Aes = Aes.Create()
                cipher.Key = Convert.FromBase64String(Configuration.ConfigurationManager.AppSettings("EncryptionKey"))
                For Each row As DataRow In passwords.Rows
                    If row(1).ToString() = "" Then Continue For
                    Dim value As String
                    If encrypt Then
                        cipher.GenerateIV()
                        Dim plain = Text.Encoding.UTF8.GetBytes(row(1))
                        value = Convert.ToBase64String(cipher.IV.Concat(cipher.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)).ToArray())
                    Else
                        Dim stored = Convert.FromBase64String(row(1))
                        cipher.IV = stored.Take(16).ToArray()
                        value = Text.Encoding.UTF8.GetString(cipher.CreateDecryptor().TransformFinalBlock(stored, 16, stored.Length - 16))
                    End If
                    Query("UPDATE Passwords SET " & fieldName & " = @p0 WHERE PasswordID = @p1", value, row(0))
                Next
            End Using
        End Sub

    End Class

End Namespace
