Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>A browser on the running web program (./web.sh, port WEB_PORT, default 8080): signs in,
''' opens a report screen by its menu link, posts the screen's form as its script does, and opens
''' the window the answer opens.</summary>
Friend Class WebScreen
    ReadOnly objClient As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Dim StrUrl As String
    Public StrHtml As String

    Public Sub New(Optional ByVal StrUsrId As String = Nothing)
        objClient.BaseAddress = New Uri("http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080"))
        If Not StrUsrId Is Nothing Then
            objClient.PostAsync("/UI_login.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UsrId", StrUsrId}, {"Pwd", "welnono"}})).Result.EnsureSuccessStatusCode()
        End If
    End Sub

    ''' <summary>The link of the page in the signed-in user's menu.</summary>
    Public Function FnMenuLink(ByVal StrPage As String) As String
        Dim StrMenu As String = objClient.GetStringAsync("/UI_login.aspx").Result
        Return WebUtility.HtmlDecode(Regex.Match(StrMenu, "href=""(/WELNONO/" & StrPage & "\.aspx\?[^""]+)""").Groups(1).Value)
    End Function

    Public Function FnGet(ByVal StrPageUrl As String) As String
        StrUrl = StrPageUrl
        StrHtml = objClient.GetStringAsync(StrUrl).Result
        Return StrHtml
    End Function

    ''' <summary>Posts the form back through the control StrTarget with the page's fields, changed by
    ''' the "name=value" pairs given.</summary>
    Public Function FnPost(ByVal StrTarget As String, ByVal ParamArray StrFields() As String) As String
        Dim dicForm As New Dictionary(Of String, String)
        For Each objInput As Match In Regex.Matches(StrHtml, "<input (""[^""]*""|[^>""])*>")
            Dim StrType As String = FnAttr(objInput.Value, "type")
            If StrType = "button" Or (StrType = "checkbox" And Not objInput.Value.Contains("checked")) Then Continue For
            dicForm(FnAttr(objInput.Value, "name")) = FnAttr(objInput.Value, "value")
        Next
        For Each objArea As Match In Regex.Matches(StrHtml, "<textarea [^>]*name=""(\w+)""[^>]*>([^<]*)</textarea>")
            dicForm(objArea.Groups(1).Value) = WebUtility.HtmlDecode(objArea.Groups(2).Value).TrimStart(vbCr, vbLf)
        Next
        For Each StrField As String In StrFields
            dicForm(Split(StrField, "=", 2)(0)) = Split(StrField, "=", 2)(1)
        Next
        dicForm("__EVENTTARGET") = StrTarget
        StrHtml = objClient.PostAsync(StrUrl, New FormUrlEncodedContent(dicForm)).Result.Content.ReadAsStringAsync().Result
        Return StrHtml
    End Function

    ''' <summary>The value of the page's input StrName ("" when it has none).</summary>
    Public Function FnValue(ByVal StrName As String) As String
        Dim objInput As Match = Regex.Match(StrHtml, "<input (""[^""]*""|[^>""])*name=""" & StrName & """(""[^""]*""|[^>""])*>")
        Return FnAttr(objInput.Value, "value")
    End Function

    ''' <summary>The window the page's script opens (the letter view); Nothing when it opens none.</summary>
    Public Function FnOpenedWindow() As String
        Dim objOpen As Match = Regex.Match(StrHtml, "window\.open\('([^']+)'")
        If Not objOpen.Success Then Return Nothing
        Return objClient.GetStringAsync(objOpen.Groups(1).Value).Result
    End Function

    Private Function FnAttr(ByVal StrTag As String, ByVal StrName As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(StrTag, "(?<![\w-])" & StrName & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
