' Talks to the started site as a browser would: keeps cookies, does not follow redirects, and posts
' a page's form back with its hidden fields.
Public Class Browser
    ''' <summary>
    ''' One cookie jar serves every request of an instance, so the login cookie set by LogIn goes
    ''' with later Open calls.
    ''' </summary>
    Private ReadOnly _cookies As New CookieContainer
    Public Property Status As Integer
    Public Property Location As String
    Public Property Body As String

    ''' <summary>
    ''' With fields the request is a POST, and fields must already be URL-encoded; without fields it
    ''' is a GET.
    ''' </summary>
    Public Function Open(ByVal path As String, Optional ByVal fields As String = Nothing) As String
        Dim request As HttpWebRequest = WebRequest.Create("http://127.0.0.1:8080" & path)
        request.CookieContainer = _cookies
        request.AllowAutoRedirect = False
        If fields IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(fields)
            End Using
        End If
        Dim response As HttpWebResponse
        ' Error statuses such as 500 raise a WebException. Taking its response lets tests read
        ' Status and Body instead of failing.
        Try
            response = request.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            response = ex.Response
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            Status = response.StatusCode
            ' Because redirects are not followed, Location holds the redirect target and is
            ' Nothing on ordinary pages.
            Location = response.Headers("Location")
            Body = reader.ReadToEnd()
        End Using
        Return Body
    End Function

    Public Function PostBack(ByVal path As String, ByVal fields As String) As String
        ' Every hidden input in the last Body is appended, but only when its attributes come in
        ' the order type, name, id, value. Each value is HTML-decoded and then percent-encoded.
        For Each field As Match In Regex.Matches(Body, "type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            fields &= "&" & field.Groups(1).Value & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(field.Groups(2).Value))
        Next
        Return Open(path, fields)
    End Function

    ''' <summary>
    ''' Opening the page first puts its hidden fields in Body for PostBack. Each password is the
    ''' user name plus "-pass".
    ''' </summary>
    Public Sub LogIn(ByVal user As String)
        Open("/CydeTec/Login.aspx")
        PostBack("/CydeTec/Login.aspx", "Login1$UserName=" & user & "&Login1$Password=" & user & "-pass&Login1$LoginButton=Log+In")
    End Sub
End Class
