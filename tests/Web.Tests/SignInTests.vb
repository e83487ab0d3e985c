Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>The sign-in through the running web program (./web.sh, port WEB_PORT, default 8080).</summary>
Public Class SignInTests

    Private Function FnPost(ByVal objClient As HttpClient, ByVal StrUsrId As String, ByVal StrPwd As String) As String
        Dim objForm As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UsrId", StrUsrId}, {"Pwd", StrPwd}})
        Return objClient.PostAsync("/UI_login.aspx", objForm).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub SignInShowsTheMenuOfTheJobRoleAndWrongCredentialsGetNoSession()
        Dim objClient As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
        objClient.BaseAddress = New Uri("http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080"))

        Dim StrMenu As String = FnPost(objClient, "clerk", "welnono")
        Dim objLinks As MatchCollection = Regex.Matches(StrMenu, "<a href=""/WELNONO/UL_\w+\.aspx\?ACR=LP&amp;MID=M10\d\d&amp;SCR=S10\d\d&amp;MPT=[^&]+&amp;ReportId=\w+"">")
        Assert.Equal(7, objLinks.Count)
        Assert.Contains("UL_LonRemndrNotice2.aspx?ACR=LP&amp;MID=M1013&amp;SCR=S1013", StrMenu)

        Dim StrRefused As String = FnPost(objClient, "clerk", "wrong")
        Assert.Contains("The user id or password is not correct.", StrRefused)
        Assert.DoesNotContain("ulMenu", StrRefused)
        Assert.DoesNotContain("ulMenu", objClient.GetStringAsync("/UI_login.aspx").Result)
    End Sub
End Class
