''' <summary>
''' Drives the running site (SITE, by default http://127.0.0.1:8080) as a browser does: keeps the
''' session cookie, and posts a page's form back with its hidden fields.
''' </summary>
Public Class Browser
    Private ReadOnly Cookies As New Net.CookieContainer
    Private Path As String
    Public Html As String
    Public Location As String

    Public Sub Open(path As String)
        Send(path, Nothing)
    End Sub

    ''' <summary>Posts the form back with the given names and values, in pairs, and its other hidden fields.</summary>
    Public Sub PostBack(ParamArray namesAndValues() As String)
        Dim fields = Regex.Matches(Html, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""").Cast(Of Match)().
            Where(Function(m) Not namesAndValues.Contains(m.Groups(1).Value)).
            Select(Function(m) m.Groups(1).Value & "=" & Uri.EscapeDataString(m.Groups(2).Value)).ToList()
        For i = 0 To namesAndValues.Length - 1 Step 2
            fields.Add(namesAndValues(i) & "=" & Uri.EscapeDataString(namesAndValues(i + 1)))
        Next
        Send(Path, String.Join("&", fields))
    End Sub

    Private Sub Send(path As String, body As String)
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create(If(Environment.GetEnvironmentVariable("SITE"), "http://127.0.0.1:8080") & path)
        request.CookieContainer = Cookies
        request.AllowAutoRedirect = False
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Using response = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
            Location = response.Headers("Location")
            Html = reader.ReadToEnd()
        End Using
        Me.Path = path
    End Sub

    ''' <summary>The options of a list box: each value with its tag and text.</summary>
    Public Function Items(listBox As String) As Dictionary(Of String, String)
        Dim box = Regex.Match(Html, "<select name=""" & listBox & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(box, "<option value=""(\d+)""(.*?)</option>", RegexOptions.Singleline).Cast(Of Match)().
            ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
    End Function

    Public Function Count(label As String) As Integer
        Return CInt(Regex.Match(Html, "id=""" & label & """>Count: (\d+)").Groups(1).Value)
    End Function
End Class
