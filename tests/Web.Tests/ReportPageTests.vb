''' <summary>The report screens and the letter view through the running web program.</summary>
Public Class ReportPageTests

    ''' <summary>Print on each screen: the letter shows the account holder and what was entered.
    ''' Fields and expected texts are ";"-separated.</summary>
    <Theory>
    <InlineData("UL_IndBndIss_Rpt", "TXTBrID=101;TXTPrdID=SB;TXTAcctID=4001", "Ravi Kumar;Indemnity Bond Issue;4001")>
    <InlineData("UL_JLNotice1_Rpt", "TXTBrID=101;TXTPrdID=JL;TXTAcctID=2001;TTDAsOnDate=15/03/2025", "Arjun Nair;15/03/2025")>
    <InlineData("UL_JLNotice2_Rpt", "TXTBrID=101;TXTPrdID=JL;TXTAcctID=2001;TTDAsOnDate=20/03/2025", "Arjun Nair;20/03/2025;auction")>
    <InlineData("UL_LON_ExpInt_Rpt", "TXTBrID=101;TXTPrdID=PL;TXTAcctID=1002;TTDAsOnDate=28/02/2025", "Meena Iyer;28/02/2025;10/01/2025")>
    <InlineData("UL_LckCorrLckrRentRmndr_Rpt", "TXTBrID=101;TXTPrdID=LK;TXTAcctID=3001", "Fatima Sheikh;L-17;3500.00")>
    <InlineData("UL_LglOpn_Rpt", "TXTBrID=102;TXTPrdID=HL;TXTAcctID=1501;TXTAdvID=A02;TXTMortgagerName=Suresh Iyer;MULDocument=Sale deed of 2019" & vbLf & "Encumbrance certificate",
        "Meena Iyer;Leela Menon;Suresh Iyer;Sale deed of 2019" & vbLf & "Encumbrance certificate")>
    <InlineData("UL_LoanClaimPetn_Rpt", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TTDAsOnDate=25/03/2025", "Ravi Kumar;25/03/2025")>
    <InlineData("UL_LonArcFilPerm_Rpt", "TXTBrID=101;TXTPrdID=PL;TXTAcctID=1002;TTDAsOnDate=31/03/2025;TTDFirstNotcDate=10/12/2024;TTDForeClDt=15/03/2025;TXTReasonDef1=Loss of job;TXTRecovSteps1=Visited twice;TXTAppName=R. Shah;MULRecommdtn=File the ARC",
        "Meena Iyer;10/12/2024;15/03/2025;Loss of job;Visited twice;R. Shah;File the ARC")>
    <InlineData("UL_LonCorrArbFiling_Rpt", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TTDAsOnDate=31/03/2025;TTDNotice1Dt=05/01/2025;TTDNotice2Dt=05/02/2025", "Ravi Kumar;05/01/2025;05/02/2025")>
    <InlineData("UL_LonCorrEP_Rpt", "TXTBrID=101;TXTPrdID=PL;TXTAcctID=1002;TTDAsOnDate=27/03/2025", "Meena Iyer;27/03/2025")>
    <InlineData("UL_LonForeclosePerm_Rpt", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TTDAsOnDate=31/03/2025;TTDThirdNotcDate=01/03/2025;TXTReasonDef2=Business loss;TXTRecovSteps3=Legal notice;MULRecommdtn=Foreclose",
        "Ravi Kumar;01/03/2025;Business loss;Legal notice;Foreclose")>
    <InlineData("UL_LonRemndrNotice1_Rpt", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TXTRefNo=RN1/17;TTDLonExprDate=30/03/2025", "Ravi Kumar;RN1/17;30/03/2025")>
    <InlineData("UL_LonRemndrNotice2", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TTDLonExprDate=30/03/2025;TXTRefNo=RN2/4;TXTEvenNo=RN1/17", "Ravi Kumar;30/03/2025;RN2/4;RN1/17")>
    <InlineData("UL_LonRemndrNotice3_Rpt", "TXTBrID=101;TXTPrdID=PL;TXTAcctID=1002;TXTRefNo=RN3/9;TTNforeClsrROI=14.50;TTDAsOnDate=31/03/2025;TTDNotice1Dt=01/01/2025;TTDNotice2Dt=01/02/2025;TTDNotice3Dt=01/03/2025",
        "Meena Iyer;RN3/9;14.50;01/01/2025;01/02/2025;01/03/2025")>
    <InlineData("UL_LonSecurtReq_Rpt", "TXTBrID=101;TXTPrdID=HL;TXTAcctID=1001;TTDBusnsDate=29/03/2025", "Ravi Kumar;29/03/2025")>
    <InlineData("UL_OTSProposal_Rpt", "TXTBrID=101;TXTPrdID=PL;TXTAcctID=1002;TXTRefNo=OTS/2;TTDBusnsDate=31/03/2025;TTDDPNDate=10/01/2022;CHKArbClim=on;TTDFDefDate=10/11/2024;MULStatClim=Claim pending",
        "Meena Iyer;OTS/2;10/01/2022;<td>Yes</td>;10/11/2024;Claim pending")>
    <InlineData("UL_RemitConfirm_Rpt", "TXTBrID=102;TXTPrdID=HL;TXTAcctID=1501", "Meena Iyer;2210000.00")>
    Public Sub PrintShowsTheLetterOfTheAccountWithTheFieldsEntered(ByVal StrPage As String, ByVal StrFields As String, ByVal StrExpected As String)
        ' Signs in as "manager"; the client's cookies keep that session for every later request.
        Dim objScreen As New WebScreen("manager")
        objScreen.FnGet(objScreen.FnMenuLink(StrPage))
        ' ToolTxt=P selects the print tool. The case's fields are split on ";", so an InlineData
        ' value must not contain ";"; it may contain "=", because FnPost splits each pair at the
        ' first "=" only.
        objScreen.FnPost("btnToolHidden", ("ToolTxt=P;" & StrFields).Split(";"c))
        ' FnOpenedWindow fetches the URL from the reply's window.open and returns Nothing when the
        ' reply opens no window.
        Dim StrLetter As String = objScreen.FnOpenedWindow()
        Assert.NotNull(StrLetter)
        For Each StrText As String In StrExpected.Split(";"c)
            Assert.Contains(StrText, StrLetter)
        Next
    End Sub

    <Fact>
    Public Sub ExecuteShowsTheLetterOnceThenTheViewShowsAnEmptyTable()
        Dim objScreen As New WebScreen("manager")
        objScreen.FnGet(objScreen.FnMenuLink("UL_LonRemndrNotice2"))
        ' ToolTxt=E executes the screen rather than printing it.
        objScreen.FnPost("btnToolHidden", "ToolTxt=E", "TXTBrID=101", "TXTPrdID=PL", "TXTAcctID=1002", "TXTRefNo=RN2/5")
        Assert.Contains("Meena Iyer", objScreen.FnOpenedWindow())
        ' Fetching the same window a second time returns the letter template without the account
        ' holder, so the filled letter is served only once.
        Dim StrAgain As String = objScreen.FnOpenedWindow()
        Assert.Contains("Dear Sir/Madam", StrAgain)
        Assert.DoesNotContain("Meena Iyer", StrAgain)
        ' A separate session opening the view by ScrId directly still gets the Letter page.
        Assert.Contains("<title>Letter</title>", New WebScreen("manager").FnGet("/Correspondence/UL_CorrespondenceView.aspx?ScrId=S1013"))
    End Sub

    <Fact>
    Public Sub AnUnknownAccountShowsTheValidationMessageAndNoLetter()
        Dim objScreen As New WebScreen("clerk")
        objScreen.FnGet(objScreen.FnMenuLink("UL_LonRemndrNotice1_Rpt"))
        objScreen.FnPost("btnToolHidden", "ToolTxt=P", "TXTBrID=101", "TXTPrdID=HL", "TXTAcctID=9999")
        ' The validation XML reaches the page as the argument of an FnDispMsg script call, and no
        ' letter window is opened.
        Assert.Contains("FnDispMsg('<ERRMSG><VALIDATIONS><MSGCODE>V102</MSGCODE><MSGVALUE>Account ID 9999 does not exist in branch 101 for product HL.", objScreen.StrHtml)
        Assert.Null(objScreen.FnOpenedWindow())
        objScreen.FnPost("btnToolHidden", "ToolTxt=P", "TXTBrID=101", "TXTPrdID=HL", "TXTAcctID=O'Neil")
        ' The apostrophe in O'Neil appears as \' so that it cannot end the single-quoted script
        ' string.
        Assert.Contains("<MSGVALUE>Account ID O\'Neil does not exist in branch 101 for product HL.", objScreen.StrHtml)
    End Sub

    <Fact>
    Public Sub ParentGoesToTheMenuAndTheScreenOpenedNextStillPrints()
        Dim objScreen As New WebScreen("manager")
        objScreen.FnGet(objScreen.FnMenuLink("UL_IndBndIss_Rpt"))
        ' BtnParent answers with a script that sends the browser up to the sign-in menu.
        Assert.Contains("FnLinkUp('/UI_login.aspx')", objScreen.FnPost("BtnParent"))
        objScreen.FnGet(objScreen.FnMenuLink("UL_LonCorrEP_Rpt"))
        ' A screen opened after leaving the previous one must still print in the same session.
        objScreen.FnPost("btnToolHidden", "ToolTxt=P", "TXTBrID=101", "TXTPrdID=PL", "TXTAcctID=1002", "TTDAsOnDate=27/03/2025")
        Assert.Contains("Meena Iyer", objScreen.FnOpenedWindow())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFields()
        Dim objScreen As New WebScreen("manager")
        objScreen.FnGet(objScreen.FnMenuLink("UL_JLNotice1_Rpt"))
        ' btnHidden fills the description fields; DTXTAcctID receives the account holder's name.
        objScreen.FnPost("btnHidden", "TXTBrID=101", "TXTPrdID=JL", "TXTAcctID=2001", "TTDAsOnDate=15/03/2025")
        Assert.Equal("Arjun Nair", objScreen.FnValue("DTXTAcctID"))
        ' ToolTxt=L must empty both the entered fields and the description fields.
        objScreen.FnPost("btnToolHidden", "ToolTxt=L")
        For Each StrName As String In {"TXTBrID", "TXTPrdID", "TXTAcctID", "TTDAsOnDate", "DTXTBrID", "DTXTAcctID"}
            Assert.Equal("", objScreen.FnValue(StrName))
        Next
    End Sub

    <Fact>
    Public Sub GetItOpensAScreenByItsAcronymOrRunsItWithKeyValuesInANewWindowAndCloseGoesToTheMenu()
        Dim objScreen As New WebScreen("manager")
        objScreen.FnGet(objScreen.FnMenuLink("UL_IndBndIss_Rpt"))
        ' Given an acronym alone, in any case, Get It opens that screen.
        Assert.Contains("<title>Loan Reminder Notice 1</title>", objScreen.FnPost("btnGetIt", "txtGetIt=rn1"))

        objScreen.FnGet(objScreen.FnMenuLink("UL_IndBndIss_Rpt"))
        ' Caret-separated parts: acronym RN1, branch 101, product HL, account 1001, reference
        ' RN1/18 and date 30/03/2025.
        objScreen.FnPost("btnGetIt", "txtGetIt=RN1^101^HL^1001^RN1/18^30/03/2025")
        ' The window opened by the reply itself opens the letter view of S1012, which is fetched
        ' next.
        Assert.Contains("window.open('/Correspondence/UL_CorrespondenceView.aspx?ScrId=S1012'", objScreen.FnOpenedWindow())
        Dim StrLetter As String = objScreen.FnGet("/Correspondence/UL_CorrespondenceView.aspx?ScrId=S1012")
        For Each StrText As String In {"Ravi Kumar", "RN1/18", "30/03/2025"}
            Assert.Contains(StrText, StrLetter)
        Next

        objScreen.FnGet(objScreen.FnMenuLink("UL_IndBndIss_Rpt"))
        Assert.Contains("FnLinkUp('/UI_login.aspx')", objScreen.FnPost("BtnClose"))
    End Sub

    <Fact>
    Public Sub SignedOutGoesToTheSignInAndARoleWithoutRightsIsRefusedThenSentUp()
        Dim StrLink As String = New WebScreen("manager").FnMenuLink("UL_LonCorrEP_Rpt")
        ' A client that never signed in is sent up to the sign-in page instead of getting the
        ' screen.
        Assert.Contains("FnLinkUp('/UI_login.aspx')", New WebScreen().FnGet(StrLink))

        Dim objScreen As New WebScreen("auditor")
        ' Role AUD is refused with S001 for menu M1010, the menu of the link that was taken from
        ' the manager's menu.
        Assert.Contains("<MSGCODE>S001</MSGCODE><MSGVALUE>Job role AUD has no rights for the screen M1010.", objScreen.FnGet(StrLink))
        ' Posting btnHdnErrMsg after the refusal sends the page up to the sign-in.
        Assert.Contains("FnLinkUp('/UI_login.aspx')", objScreen.FnPost("btnHdnErrMsg"))
    End Sub
End Class
