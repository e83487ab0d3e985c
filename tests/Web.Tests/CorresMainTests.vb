' Drives the correspondence business object with the XML messages a report screen sends, built
' through ScreenMessage. When a branch or account is refused, the reply must have a status other
' than "-1", a validation code and message, and an empty evOMSplValue. A UI event must fill the
' description columns and return both OM values empty.
Imports System.Xml
Imports WELNONO.OM_Correspondence

Public Class CorresMainTests
    ''' <summary>
    ''' Caption rows keyed by control name; a validation message starts with the caption and the
    ''' value entered, for example "Account ID 1001".
    ''' </summary>
    Const StrCaptions As String = "<DETAIL><Table><PageCtlName>BrID</PageCtlName><PageCtlCaption>Branch ID</PageCtlCaption></Table>" & _
        "<Table><PageCtlName>AcctID</PageCtlName><PageCtlCaption>Account ID</PageCtlCaption></Table></DETAIL>"

    Private Function FnCorresMain(ByVal objScreen As ScreenMessage) As CorresMain
        Dim objOMan As New CorresMain
        objOMan.ScrXmlCaption = StrCaptions
        objOMan.ScrXmlSchema = objScreen.StrSchema
        Return objOMan
    End Function

    <Fact>
    Public Sub FnSetToDBRefusesAnUnknownBranchOrAccount()
        ' Each case is branch, product, account, expected code, message start; branch 101 with
        ' account 1001 under PL gives V102.
        For Each StrCase As String() In New String()() {New String() {"101", "PL", "1001", "V102", "Account ID 1001"}, New String() {"999", "HL", "1001", "V101", "Branch ID 999"}}
            Dim objScreen As New ScreenMessage(StrCase(0), StrCase(1), StrCase(2), "")

            Assert.NotEqual("-1", objScreen.FnTake(FnCorresMain(objScreen).FnSetToDB(objScreen.FnXml(), False)))

            Dim xmlMsg As New XmlDocument
            xmlMsg.LoadXml(objScreen.StrRtnErrMsg)
            Assert.Equal(StrCase(3), xmlMsg.SelectSingleNode("ERRMSG/VALIDATIONS/MSGCODE").InnerText)
            Assert.StartsWith(StrCase(4), xmlMsg.SelectSingleNode("ERRMSG/VALIDATIONS/MSGVALUE").InnerText)
            Assert.Equal("", objScreen.FnValue("evOMSplValue"))
        Next
    End Sub

    <Fact>
    Public Sub UIEventFillsTheDescriptionsAndLeavesNoLetterForTheScreenToRunAsScript()
        Dim objScreen As New ScreenMessage("102", "HL", "1501", "")
        ' The reply is taken into the screen, so the event message that follows is built from the
        ' state that FnSetToDB returned.
        objScreen.FnTake(FnCorresMain(objScreen).FnSetToDB(objScreen.FnXml(), False))

        Assert.Equal("-1", objScreen.FnTake(FnCorresMain(objScreen).FnCallFrmUIEvent(objScreen.FnXml(), "btnHidden", "ServerClick", False)))

        Dim drCtl As DataRow = objScreen.dsFlds.Tables("TBLCONTROL").Rows(0)
        Assert.Equal(New Object() {"Market Yard", "Housing Loan", "Meena Iyer"}, New Object() {drCtl("DBrID"), drCtl("DPrdID"), drCtl("DAcctID")})
        Assert.Equal("", objScreen.FnValue("evOMSplValue"))
        Assert.Equal("", objScreen.FnValue("evOMSessionValue"))
    End Sub
End Class
