Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' Sends the browser to the templates overview where the session is new: it timed out, or
        ''' the page was opened without choosing a template there.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(path As String)
            If HttpContext.Current.Session.IsNewSession Then
                HttpContext.Current.Response.Redirect("/passwords/templates/default.aspx")
            End If
        End Sub

        ''' <summary>The style element for the classes that the pages use.</summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" &
                "body { font-family: Arial, sans-serif; font-size: 13px; } " &
                ".title { font-size: 18px; font-weight: bold; } " &
                ".line { border-bottom: 1px solid #999999; } " &
                ".multiPage { border: 1px solid #cccccc; } " &
                ".stLink2 { padding: 4px 12px; margin-left: 4px; border: 1px solid #2d6ca2; background-color: #337ab7; color: #ffffff; text-decoration: none; } " &
                ".stLink2_Disabled { padding: 4px 12px; margin-left: 4px; border: 1px solid #cccccc; background-color: #eeeeee; color: #999999; text-decoration: none; cursor: default; pointer-events: none; }" &
                "</style>"
        End Function

        ''' <summary>True where a row holds value1 in column1 and value2 in column2, compared as text.</summary>
        Public Shared Function QueryValueExistsInDataTable(dt As DataTable, column1 As String, value1 As String, column2 As String, value2 As String) As Boolean
            For Each row As DataRow In dt.Rows
                If row(column1).ToString() = value1 AndAlso row(column2).ToString() = value2 Then Return True
            Next
            Return False
        End Function

    End Class

End Namespace
