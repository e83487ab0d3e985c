Imports System.Linq
Imports System.Web
Imports WELNONO.DAL_WELNONO

Namespace WELNONO
    ''' <summary>The screens' "Get It" box: a screen acronym, optionally followed by key field
    ''' values, each after the Get-It delimiter (e.g. RN1^101^HL^1001).</summary>
    Public Class clsUIFunctions

        Public Function FnGetDelimiter(ByVal StrPurpose As String) As String
            If StrPurpose = "GetIt" Then Return "^"
            Return "|"
        End Function

        ''' <summary>What opens the screen with the acronym: Nothing when the job role has no such
        ''' screen. PageType is the screen's URL, or, with key fields for a screen of type EV or N,
        ''' the script that opens it in a new window; Mode is "E" (execute) with key fields, else "L".</summary>
        Public Function FnGetItCommon(ByVal StrGetItText As String, ByVal StrScreenId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As Collection
            Try
                Dim StrDelimiter As String = FnGetDelimiter("GetIt")
                Dim StrParts() As String = Split(Trim(StrGetItText), StrDelimiter)
                Dim dsScreen As DataSet = New clsWELNONO().FnGetScreens(StrJobRole, StrParts(0))
                If dsScreen.Tables(0).Rows.Count = 0 Then Return Nothing

                Dim drScreen As DataRow = dsScreen.Tables(0).Rows(0)
                Dim StrUrl As String = FnScreenUrl(drScreen)
                Dim colGetIt As New Collection
                colGetIt.Add(-1, "HasValues")
                colGetIt.Add(drScreen("MId"), "MnuId")
                colGetIt.Add(drScreen("ScrId"), "ScreenId")
                colGetIt.Add(drScreen("MenuPath"), "MenuPath")
                colGetIt.Add(drScreen("AccessRights"), "AccessRights")
                colGetIt.Add(drScreen("ScrAcronym"), "ScrAcronym")
                colGetIt.Add(drScreen("ScrType"), "ScrType")
                colGetIt.Add(If(StrParts.Length > 1, "E", "L"), "Mode")
                colGetIt.Add(Join(StrParts.Skip(1).ToArray(), StrDelimiter), "KeyFields")
                colGetIt.Add(StrParts.Length, "SplitLength")
                If StrParts.Length > 1 And (UCase(drScreen("ScrType")) = "EV" Or UCase(drScreen("ScrType")) = "N") Then
                    colGetIt.Add("<script language='javascript'>window.open('" & StrUrl & "')</script>", "PageType")
                Else
                    colGetIt.Add(StrUrl, "PageType")
                End If
                Return colGetIt
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The link that opens a screen row of clsWELNONO.FnGetScreens, with the menu's query string.</summary>
        Public Function FnScreenUrl(ByVal drScreen As DataRow) As String
            Return drScreen("link") & "?ACR=" & HttpUtility.UrlEncode(drScreen("AccessRights")) & "&MID=" & HttpUtility.UrlEncode(drScreen("MId")) & _
                "&SCR=" & HttpUtility.UrlEncode(drScreen("ScrId")) & "&MPT=" & HttpUtility.UrlEncode(drScreen("MenuPath")) & "&ReportId=" & HttpUtility.UrlEncode(drScreen("ReportId"))
        End Function
    End Class
End Namespace
