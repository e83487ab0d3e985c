' Sends a ScreenMessage's values and dataset through FuncSetXMLString and then FuncGetXMLString.
' Names and values must return unchanged, and each value must sit at Item(3). Every table's
' columns and rows must match, DBNull must stay DBNull while "" stays "", and the ERRMSG XML must
' come back verbatim.
Imports WELNONOFRW.FRW.TTXMLMessage

Public Class XmlMessageTests

    <Fact>
    Public Sub RoundTripKeepsValuesDatasetAndTheValueAtTheThirdPosition()
        ' The reference number mixes CRLF, markup, an ampersand and apostrophes, so it exercises
        ' both escaping and line-break entitizing.
        Dim objScreen As New ScreenMessage("101", "HL", "1001", "Line one" & vbCrLf & "<b>two</b> & 'three'")
        ' A second TBLOMTASK row of strings, including empty ones, checks that row count and order
        ' survive.
        objScreen.dsFlds.Tables("TBLOMTASK").Rows.Add("TXTRefNo", "true", "", "false", "", "", "TXTRefNo")
        Dim StrErrMsg As String = "<ERRMSG><VALIDATIONS><MSGCODE>V101</MSGCODE><MSGVALUE>x</MSGVALUE></VALIDATIONS></ERRMSG>"
        Dim objXmlMsg As New clsXMLMessage
        Dim ColnEntVar() As Collection = Nothing
        Dim dsFlds As DataSet = Nothing
        Dim StrRtnErrMsg As String = Nothing

        objXmlMsg.FuncGetXMLString(objXmlMsg.FuncSetXMLString(objScreen.ColnEntVar, objScreen.dsFlds, StrErrMsg), ColnEntVar, dsFlds, StrRtnErrMsg, objScreen.StrSchema)

        Assert.Equal(objScreen.ColnEntVar.Length, ColnEntVar.Length)
        For intCtr As Integer = 0 To ColnEntVar.Length - 1
            Assert.Equal(objScreen.ColnEntVar(intCtr).Item("NAME"), ColnEntVar(intCtr).Item("NAME"))
            Assert.Equal(objScreen.ColnEntVar(intCtr).Item("INNERTEXT"), ColnEntVar(intCtr).Item("INNERTEXT"))
            Assert.Equal(objScreen.ColnEntVar(intCtr).Item("INNERTEXT"), ColnEntVar(intCtr).Item(3))
        Next
        ' Index 9 is evUsrBrwLang, whose Nothing value must not come back as "".
        Assert.Null(ColnEntVar(9).Item(3))

        Assert.Equal("DETAIL", dsFlds.DataSetName)
        For Each dtOld As DataTable In objScreen.dsFlds.Tables
            Dim dtNew As DataTable = dsFlds.Tables(dtOld.TableName)
            Assert.Equal(dtOld.Columns.Count, dtNew.Columns.Count)
            Assert.Equal(dtOld.Rows.Count, dtNew.Rows.Count)
            For intRow As Integer = 0 To dtOld.Rows.Count - 1
                Assert.Equal(dtOld.Rows(intRow).ItemArray, dtNew.Rows(intRow).ItemArray)
            Next
        Next
        ' HDU_PK_ID was never set, so it is left out of the XML and is restored as DBNull by the
        ' schema.
        Assert.True(IsDBNull(dsFlds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID")))
        Assert.Equal("", dsFlds.Tables("TBLCONTROLDEF").Rows(0)("URL"))
        Assert.Equal(StrErrMsg, StrRtnErrMsg)
    End Sub
End Class
