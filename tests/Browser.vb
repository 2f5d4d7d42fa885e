''' <summary>
''' One browser's session with the site at SITE_URL: it signs in through the stand-in, then posts
''' the page back as its form does, with every input's value and the control that raised the event.
''' </summary>
Public Class Browser
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {
        .BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080"))}
    Public Url As Uri
    Public Html As String

    ''' <summary>Signs in as userCode at hospital H1 unless userCode is Nothing.</summary>
    Public Sub New(Optional ByVal userCode As String = "U1", Optional ByVal ptype As String = Nothing)
        If userCode IsNot Nothing Then
            Open("/stubs/Login.aspx?UserCode=" & userCode & "&HoCode=H1" & If(ptype Is Nothing, "", "&ptype=" & ptype))
        End If
    End Sub

    Public Function Open(ByVal url As String) As String
        Return Read(_client.GetAsync(url).Result)
    End Function

    ''' <summary>Posts the form with __EVENTTARGET set to target and the given name, value pairs.</summary>
    Public Function PostBack(ByVal target As String, ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            form(Regex.Match(input.Value, "name=""([^""]*)""").Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(input.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        form("__EVENTTARGET") = target
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Read(_client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>Searches by patient number and clicks the select link of the row found.</summary>
    Public Function Pick(ByVal patientNo As String) As String
        PostBack("btnSearch", "txtSearchPatientID", patientNo)
        Return PostBack(Regex.Match(Html, "grdPatients\$ctl\d+\$lnkSelect").Value)
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class
