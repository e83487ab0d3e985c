' Stand-in for the suite's sign-in (not rebuilt): checks a user id and password against the users
' table, sets the session values the screens read, and shows the user's menu of report screens.
Imports System.Web.UI.HtmlControls
Imports WELNONO.DAL_WELNONO

Public Class UI_login
    Inherits System.Web.UI.Page

    Protected divMenu As HtmlGenericControl
    Protected pMsg As HtmlGenericControl
    Protected pUsr As HtmlGenericControl
    Protected ulMenu As HtmlGenericControl
    Dim ObjWELNONO As New clsWELNONO
    Dim objUIFunctions As New WELNONO.clsUIFunctions

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Request.HttpMethod = "POST" Then ProcSignIn(Request.Form("UsrId"), Request.Form("Pwd"))
            divMenu.Visible = Not Session("evUsrId") = ""
            If divMenu.Visible Then ProcShowMenu()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, Session("evBrDefLangId"), ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>A new sign-in ends the session; the session values are set only for a known
    ''' user id and password.</summary>
    Private Sub ProcSignIn(ByVal StrUsrId As String, ByVal StrPwd As String)
        Session.Clear()
        Dim dtSignOn As DataTable = ObjWELNONO.FnGetSignOnDetl(StrUsrId, StrPwd).Tables(0)
        If dtSignOn.Rows.Count = 0 Then
            pMsg.InnerText = "The user id or password is not correct."
            Exit Sub
        End If
        For Each dcSignOn As DataColumn In dtSignOn.Columns
            If dcSignOn.ColumnName.StartsWith("ev") Then Session(dcSignOn.ColumnName) = dtSignOn.Rows(0)(dcSignOn)
        Next
        Session("UsrName") = dtSignOn.Rows(0)("UsrName")
        If Not Request.UserLanguages Is Nothing Then Session("evUsrBrwLang") = Left(LCase(Request.UserLanguages(0)), 2)
        Session("evLogDt") = Format(Now.Date, Global_asax.DateFormat)
        Session("evLogTime") = Now.ToString("HH:mm:ss")
        Session("evDateTime") = Session("evLogDt") & "  " & Now.TimeOfDay.ToString
    End Sub

    ''' <summary>The report screens of the user's job role, each a link with its menu query string.</summary>
    Private Sub ProcShowMenu()
        pUsr.InnerText = Session("UsrName") & " (" & Session("evUsrId") & ", " & Session("evJobRole") & "), " & Session("evBrName") & ", business date " & Session("evBusnsDt")
        For Each drScreen As DataRow In ObjWELNONO.FnGetScreens(Session("evJobRole")).Tables(0).Rows
            Dim aScreen As New HtmlAnchor
            aScreen.HRef = objUIFunctions.FnScreenUrl(drScreen)
            aScreen.InnerText = drScreen("MnuName")
            Dim liScreen As New HtmlGenericControl("li")
            liScreen.Controls.Add(aScreen)
            ulMenu.Controls.Add(liScreen)
        Next
        If ulMenu.Controls.Count = 0 Then ulMenu.InnerText = "No screen is open to your job role."
    End Sub
End Class
