Imports System.Xml
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace WELNONO.OM_Correspondence
    ''' <summary>Business layer of the correspondence report screens. Each call takes the screen's
    ''' XML message (entity variables, DETAIL dataset, ERRMSG) and returns {status, message}:
    ''' status "-1" when it went through, else "0" with the messages in ERRMSG.</summary>
    Public Class CorresMain
        Dim StrXmlCaption As String
        Dim StrXmlSchema As String
        Dim objXmlMsg As New clsXMLMessage
        Dim ObjWELNONO As New clsWELNONO
        Dim objGen As New clsWELNONOGEN
        Dim objEncoder As New Encoder
        ' The fields the screens encode (their multi-line boxes); the others reach the letter as typed.
        Dim StrEncodedCols() As String = {"Document", "Recommdtn", "StatClim"}
        Dim ColnEntVar() As Collection
        Dim dsFlds As DataSet
        Dim StrErrMsg As String

        ''' <summary>The screen's captions (DETAIL/Table with PageCtlName, PageCtlCaption); messages name fields by them.</summary>
        Public WriteOnly Property ScrXmlCaption() As String
            Set(ByVal Value As String)
                StrXmlCaption = Value
            End Set
        End Property

        ''' <summary>The schema of the screen's DETAIL dataset.</summary>
        Public WriteOnly Property ScrXmlSchema() As String
            Set(ByVal Value As String)
                StrXmlSchema = Value
            End Set
        End Property

        ''' <summary>First load: the operating branch is the user's branch.</summary>
        Public Function FnInitPage(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            Try
                ProcReadMessage(StrXml)
                If FnCtlValue("OprBrID") = "" Then ProcSetCtlValue("OprBrID", objGen.FnRtnEntColValue(ColnEntVar, "evBrId"))
                Return FnReply("-1", "<ERRMSG></ERRMSG>")
            Catch
                Throw
            End Try
        End Function

        ''' <summary>A field changed on the screen: fills the descriptions of the branch, product,
        ''' account and advocate ids. The screen takes evOMSplValue as script and evOMSessionValue as
        ''' session values after this call, so both come back empty.</summary>
        Public Function FnCallFrmUIEvent(ByVal StrXml As String, ByVal StrCtlName As String, ByVal StrEventName As String, ByVal blnAllowOverride As Boolean) As String()
            Try
                ProcReadMessage(StrXml)
                ProcSetEntValue("evOMSplValue", "")
                ProcSetEntValue("evOMSessionValue", "")
                ProcFillDescriptions()
                Return FnReply("-1", "<ERRMSG></ERRMSG>")
            Catch
                Throw
            End Try
        End Function

        ''' <summary>Print and Execute: checks branch, product, account (and advocate) against the
        ''' bank's data, then returns the letter of the report evRptCode: its data
        ''' (&lt;NewDataSet&gt;&lt;Table&gt;...) in evOMSplValue and its XSL sheet in evOMSessionValue
        ''' and TBLCONTROLDEF.URL.</summary>
        Public Function FnSetToDB(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            Try
                ProcReadMessage(StrXml)
                ProcFillDescriptions()

                Dim StrLang As String = objGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                If StrLang = "" Then StrLang = objGen.FnRtnEntColValue(ColnEntVar, "evBrDefLangId")
                Dim StrBrID As String = FnCtlValue("BrID")
                Dim StrPrdID As String = FnCtlValue("PrdID")
                Dim StrAcctID As String = FnCtlValue("AcctID")
                Dim StrMsgs As String = FnCheckId("BrID", StrLang) & FnCheckId("PrdID", StrLang)
                Dim dsLetter As DataSet = Nothing
                If StrMsgs = "" Then
                    dsLetter = ObjWELNONO.FnGetLetterData(StrBrID, StrPrdID, StrAcctID)
                    If StrAcctID = "" Then
                        StrMsgs = ObjWELNONO.FnGetMsg("V100", StrLang, FnCaption("AcctID"))
                    ElseIf dsLetter.Tables(0).Rows.Count = 0 Then
                        StrMsgs = ObjWELNONO.FnGetMsg("V102", StrLang, FnCaption("AcctID"), StrAcctID, StrBrID, StrPrdID)
                    End If
                End If
                StrMsgs &= FnCheckId("AdvID", StrLang)
                If Not StrMsgs = "" Then Return FnReply("0", "<ERRMSG>" & StrMsgs & "</ERRMSG>")

                Dim StrReportId As String = objGen.FnRtnEntColValue(ColnEntVar, "evRptCode")
                Dim dtReport As DataTable = ObjWELNONO.FnGetReport(StrReportId).Tables(0)
                If dtReport.Rows.Count = 0 Then Return FnReply("0", "<ERRMSG>" & ObjWELNONO.FnGetMsg("P101", StrLang, StrReportId) & "</ERRMSG>")

                Dim dtLetter As DataTable = dsLetter.Tables(0)
                ProcAddLetterValue(dtLetter, "RptCode", StrReportId)
                ProcAddLetterValue(dtLetter, "RptTitle", dtReport.Rows(0)("ReportTitle"))
                ProcAddLetterValue(dtLetter, "LetterDate", objGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt"))
                If Not FnCtlValue("AdvID") = "" Then
                    Dim drAdvocate As DataRow = ObjWELNONO.FnGetAdvocate(FnCtlValue("AdvID")).Tables(0).Rows(0)
                    For Each dcAdvocate As DataColumn In drAdvocate.Table.Columns
                        ProcAddLetterValue(dtLetter, dcAdvocate.ColumnName, drAdvocate(dcAdvocate))
                    Next
                End If
                For Each dcCtl As DataColumn In dsFlds.Tables("TBLCONTROL").Columns
                    Dim StrValue As String = FnCtlValue(dcCtl.ColumnName)
                    If Array.IndexOf(StrEncodedCols, dcCtl.ColumnName) >= 0 Then StrValue = objEncoder.Decode(StrValue)
                    ProcAddLetterValue(dtLetter, dcCtl.ColumnName, StrValue)
                Next

                Dim StrXslPath As String = dtReport.Rows(0)("XslPath")
                ProcSetEntValue("evOMSplValue", dsLetter.GetXml())
                ProcSetEntValue("evOMSessionValue", StrXslPath)
                If dsFlds.Tables("TBLCONTROLDEF").Rows.Count = 0 Then dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dsFlds.Tables("TBLCONTROLDEF").NewRow())
                dsFlds.Tables("TBLCONTROLDEF").Rows(0)("URL") = StrXslPath
                Return FnReply("-1", "<ERRMSG></ERRMSG>")
            Catch
                Throw
            End Try
        End Function

        Private Sub ProcReadMessage(ByVal StrXml As String)
            objXmlMsg.FuncGetXMLString(StrXml, ColnEntVar, dsFlds, StrErrMsg, StrXmlSchema)
            If dsFlds.Tables("TBLCONTROL").Rows.Count = 0 Then dsFlds.Tables("TBLCONTROL").Rows.Add(dsFlds.Tables("TBLCONTROL").NewRow())
        End Sub

        Private Function FnReply(ByVal StrStatus As String, ByVal StrRtnErrMsg As String) As String()
            Return New String() {StrStatus, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrRtnErrMsg)}
        End Function

        Private Sub ProcSetEntValue(ByVal StrName As String, ByVal StrValue As String)
            For Each colEnt As Collection In ColnEntVar
                If colEnt.Item("NAME") = StrName Then
                    colEnt.Remove("INNERTEXT")
                    colEnt.Add(StrValue, "INNERTEXT")
                End If
            Next
        End Sub

        ''' <summary>A TBLCONTROL value; "" for a column the screen does not have or an empty one.</summary>
        Private Function FnCtlValue(ByVal StrColumn As String) As String
            Dim dtCtl As DataTable = dsFlds.Tables("TBLCONTROL")
            If Not dtCtl.Columns.Contains(StrColumn) Then Return ""
            If IsDBNull(dtCtl.Rows(0)(StrColumn)) Then Return ""
            Return Trim(dtCtl.Rows(0)(StrColumn))
        End Function

        Private Sub ProcSetCtlValue(ByVal StrColumn As String, ByVal StrValue As String)
            If dsFlds.Tables("TBLCONTROL").Columns.Contains(StrColumn) Then dsFlds.Tables("TBLCONTROL").Rows(0)(StrColumn) = StrValue
        End Sub

        Private Function FnDescription(ByVal StrColumn As String) As String
            If StrColumn = "AcctID" Then Return ObjWELNONO.FnGetDescription(StrColumn, FnCtlValue("BrID"), FnCtlValue("PrdID"), FnCtlValue("AcctID"))
            Return ObjWELNONO.FnGetDescription(StrColumn, FnCtlValue(StrColumn))
        End Function

        ''' <summary>The description columns D&lt;id&gt; the screen has.</summary>
        Private Sub ProcFillDescriptions()
            For Each StrColumn As String In New String() {"BrID", "PrdID", "AcctID", "AdvID"}
                If dsFlds.Tables("TBLCONTROL").Columns.Contains("D" & StrColumn) Then ProcSetCtlValue("D" & StrColumn, FnDescription(StrColumn))
            Next
        End Sub

        ''' <summary>The message for an id that is empty (V100) or unknown (V101); "" when it is known.
        ''' An empty advocate id, or none on the screen, is no fault.</summary>
        Private Function FnCheckId(ByVal StrColumn As String, ByVal StrLang As String) As String
            Dim StrValue As String = FnCtlValue(StrColumn)
            If StrValue = "" Then
                If StrColumn = "AdvID" Then Return ""
                Return ObjWELNONO.FnGetMsg("V100", StrLang, FnCaption(StrColumn))
            End If
            If FnDescription(StrColumn) Is Nothing Then Return ObjWELNONO.FnGetMsg("V101", StrLang, FnCaption(StrColumn), StrValue)
            Return ""
        End Function

        ''' <summary>The field's caption on the screen, or its name.</summary>
        Private Function FnCaption(ByVal StrName As String) As String
            If Not StrXmlCaption = "" Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(StrXmlCaption)
                Dim objNode As XmlNode = xmlDoc.SelectSingleNode("DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlCaption")
                If Not objNode Is Nothing Then Return Trim(objNode.InnerText)
            End If
            Return StrName
        End Function

        Private Sub ProcAddLetterValue(ByVal dtLetter As DataTable, ByVal StrColumn As String, ByVal ObjValue As Object)
            If dtLetter.Columns.Contains(StrColumn) Then Exit Sub
            dtLetter.Columns.Add(StrColumn, GetType(String))
            dtLetter.Rows(0)(StrColumn) = ObjValue
        End Sub
    End Class
End Namespace
