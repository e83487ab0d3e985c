' Holds the screen's side of a business call: the entity variables, the DETAIL dataset, the
' returned error XML and the dataset's schema. The constructor fills these for one account. FnXml
' turns them into the request through clsXMLMessage, and FnTake reads a reply's XML (element 1)
' back into the same fields and returns its status (element 0). FnValue then reads an entity value
' by name.
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>The screen's side of a business call, built as the report screens build it
''' (procInitEntVar, FnInitDataset and FnAssignToDataset of Loan Reminder Notice 1).</summary>
Friend Class ScreenMessage
    Public ColnEntVar() As Collection
    Public dsFlds As DataSet
    Public StrRtnErrMsg As String
    Public ReadOnly StrSchema As String
    Dim objXmlMsg As New clsXMLMessage

    Public Sub New(ByVal StrBrID As String, ByVal StrPrdID As String, ByVal StrAcctID As String, ByVal StrRefNo As String)
        Dim StrNames() As String = {"evUsrId", "evJobRole", "evMnuId", "evScrId", "evOprtnTag", "evTaskName", "evBrId", "evBusnsDt", "evBrDefLangId", "evUsrBrwLang", "evRptCode", "evOMSplValue", "evOMSessionValue"}
        ' evUsrBrwLang (index 9) is Nothing, so it travels with TYPE "Nothing" and must come back
        ' as Nothing.
        Dim StrValues() As String = {"manager", "BM", "M1012", "S1012", "P", "", "101", "31/03/2025", "en", Nothing, "LonRemndrNotice1", "", ""}
        ReDim ColnEntVar(StrNames.Length - 1)
        For intCtr As Integer = 0 To StrNames.Length - 1
            ColnEntVar(intCtr) = New Collection
            ' INNERTEXT is added before NAME here, so the value is Item(1); after a round trip it
            ' moves to Item(3).
            ColnEntVar(intCtr).Add(StrValues(intCtr), "INNERTEXT")
            ColnEntVar(intCtr).Add(StrNames(intCtr), "NAME")
        Next

        dsFlds = New DataSet("DETAIL")
        For Each StrTable As String() In New String()() {
                New String() {"TBLCONTROL", "DBrID", "BrID", "DPrdID", "PrdID", "DAcctID", "AcctID", "RefNo", "LonExprDate", "OprBrID"},
                New String() {"TBLCONTROLDEF", "HDU_PK_ID", "URL", "DynTlBrChange", "DisableAll"},
                New String() {"TBLOMTASK", "CTLID", "ENABLE", "VISIBLE", "READONLY", "ROWHIDE", "CLEARCTL", "FOCUSTOCTRL"}}
            Dim dtTable As DataTable = dsFlds.Tables.Add(StrTable(0))
            ' The row is added before any column, so every column starts out DBNull in that row
            ' until it is set.
            dtTable.Rows.Add(dtTable.NewRow())
            For intCtr As Integer = 1 To StrTable.Length - 1
                dtTable.Columns.Add(StrTable(intCtr), GetType(String))
            Next
        Next
        ' The schema is taken before any value is set; it records the tables and string columns
        ' that the reader needs to rebuild DBNull fields.
        StrSchema = dsFlds.GetXmlSchema()
        Dim drCtl As DataRow = dsFlds.Tables("TBLCONTROL").Rows(0)
        drCtl("BrID") = StrBrID : drCtl("PrdID") = StrPrdID : drCtl("AcctID") = StrAcctID : drCtl("RefNo") = StrRefNo
        drCtl("DBrID") = "" : drCtl("DPrdID") = "" : drCtl("DAcctID") = "" : drCtl("LonExprDate") = "31/03/2025" : drCtl("OprBrID") = "101"
        ' URL is set to "" so that the round trip can tell "" apart from the DBNull of HDU_PK_ID.
        dsFlds.Tables("TBLCONTROLDEF").Rows(0)("URL") = ""
    End Sub

    Public Function FnXml() As String
        Return objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, "<ERRMSG></ERRMSG>")
    End Function

    ''' <summary>Takes the reply as the screen does; returns the status.</summary>
    Public Function FnTake(ByVal strReturn() As String) As String
        ' The reply replaces ColnEntVar and dsFlds with newly built objects, and returned errors
        ' land in StrRtnErrMsg.
        objXmlMsg.FuncGetXMLString(strReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrSchema)
        Return strReturn(0)
    End Function

    Public Function FnValue(ByVal StrName As String) As Object
        For Each colEnt As Collection In ColnEntVar
            If colEnt.Item("NAME") = StrName Then Return colEnt.Item("INNERTEXT")
        Next
        ' An unknown name throws instead of returning "", so a misspelled name makes the test
        ' fail.
        Throw New ArgumentException(StrName)
    End Function
End Class
