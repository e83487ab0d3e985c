<?xml version="1.0" encoding="utf-8"?>
<!-- The letters of the correspondence reports: the data of one account (NewDataSet/Table, with
     RptCode, RptTitle, LetterDate, the bank, branch, account holder, loan, locker or jewel loan, and
     the fields of the screen) as the letter of the report RptCode. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
<xsl:output method="html" />

<xsl:template match="/">
  <xsl:apply-templates select="NewDataSet/Table" />
</xsl:template>

<xsl:template match="Table">
<div style="width:45em; font-family:serif; margin:1em">
  <p><b><xsl:value-of select="BnkName" /></b><br />
    <xsl:value-of select="BrName" />, <xsl:value-of select="BrAddr1" />, <xsl:value-of select="BrAddr2" />,
    <xsl:value-of select="BrCity" /> - <xsl:value-of select="BrPin" /></p>
  <table width="100%"><tr>
    <td><xsl:if test="RefNo != ''">Ref: <xsl:value-of select="RefNo" /></xsl:if></td>
    <td align="right">Date: <xsl:value-of select="LetterDate" /></td>
  </tr></table>
  <p>To,<br />
  <xsl:choose>
    <xsl:when test="RptCode = 'LonArcFilPerm' or RptCode = 'LonForeclosePerm' or RptCode = 'LonSecurtReq' or RptCode = 'OTSProposal'">
      The General Manager,<br />Head Office, <xsl:value-of select="BnkName" />
    </xsl:when>
    <xsl:when test="AdvName != ''">
      <xsl:value-of select="AdvName" />, Advocate<br /><xsl:value-of select="AdvAddr1" />, <xsl:value-of select="AdvAddr2" /><br /><xsl:value-of select="AdvCity" />
    </xsl:when>
    <xsl:otherwise>
      <xsl:value-of select="CustName" /><br /><xsl:value-of select="CustAddr1" />, <xsl:value-of select="CustAddr2" /><br />
      <xsl:value-of select="CustCity" /> - <xsl:value-of select="CustPin" />
    </xsl:otherwise>
  </xsl:choose></p>
  <p><b>Sub: <xsl:value-of select="RptTitle" /></b> - <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" /></p>
  <p>Dear Sir/Madam,</p>
  <xsl:choose>
    <xsl:when test="RptCode = 'IndBndIss'">
      <p>With reference to your request concerning your <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" />,
      opened on <xsl:value-of select="OpenDate" />, we enclose the indemnity bond to be executed by you, <xsl:value-of select="CustName" />.
      Please return it to us duly signed and stamped, together with two sureties, so that we may proceed with the issue.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'JLNotice1'">
      <p>The jewel loan of Rs. <xsl:value-of select="JewelLoanAmt" /> granted to you, <xsl:value-of select="CustName" />, under account
      No. <xsl:value-of select="AcctID" /> on <xsl:value-of select="PledgeDate" /> against the pledge of <xsl:value-of select="JewelItems" />
      (gross weight <xsl:value-of select="GrossWt" /> g, net weight <xsl:value-of select="NetWt" /> g) fell due on
      <xsl:value-of select="JewelDueDate" />. As on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is outstanding.
      Please repay the loan with interest, or renew it, at the earliest.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'JLNotice2'">
      <p>In spite of our earlier notice, the jewel loan granted to you, <xsl:value-of select="CustName" />, under account
      No. <xsl:value-of select="AcctID" /> against the pledge of <xsl:value-of select="JewelItems" />, due on <xsl:value-of select="JewelDueDate" />,
      remains unpaid: as on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is outstanding.
      Unless the dues are cleared within 15 days of this notice, the pledged ornaments will be sold in public auction
      and the proceeds applied to the loan.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LON_ExpInt'">
      <p>The <xsl:value-of select="PrdDesc" /> of Rs. <xsl:value-of select="SanctionAmt" /> sanctioned to you, <xsl:value-of select="CustName" />,
      on <xsl:value-of select="SanctionDate" /> under account No. <xsl:value-of select="AcctID" /> expired on <xsl:value-of select="ExpiryDate" />.
      As on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is outstanding, of which Rs. <xsl:value-of select="OverdueAmt" />
      is overdue. Please repay the dues or apply for renewal at the earliest.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LckCorrLckrRentRmndr'">
      <p>The rent of Rs. <xsl:value-of select="RentAmt" /> for the safe deposit locker No. <xsl:value-of select="LockerNo" />
      (<xsl:value-of select="LockerSize" />) held by you, <xsl:value-of select="CustName" />, under account No. <xsl:value-of select="AcctID" />
      fell due on <xsl:value-of select="RentDueDate" />. Please pay the rent at the earliest to continue the use of the locker.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LglOpn'">
      <p>We enclose the documents listed below, produced by <xsl:value-of select="MortgagerName" /> in connection with the
      <xsl:value-of select="PrdDesc" /> application No. <xsl:value-of select="AcctID" /> of <xsl:value-of select="CustName" />, and request
      your legal opinion on the title to the property offered as security.</p>
      <p>Documents produced:</p>
      <div style="white-space:pre-wrap; margin-left:2em"><xsl:value-of select="Document" /></div>
    </xsl:when>
    <xsl:when test="RptCode = 'LoanClaimPetn'">
      <p>You, <xsl:value-of select="CustName" />, have defaulted in repaying your <xsl:value-of select="PrdDesc" /> account
      No. <xsl:value-of select="AcctID" />: as on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is due, including
      Rs. <xsl:value-of select="OverdueAmt" /> overdue since <xsl:value-of select="OverdueSince" />. Take notice that we are filing a claim
      petition for the recovery of this amount with interest and costs.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonArcFilPerm' or RptCode = 'LonForeclosePerm'">
      <p>We seek your permission
      <xsl:choose><xsl:when test="RptCode = 'LonArcFilPerm'">to file an ARC</xsl:when><xsl:otherwise>to foreclose the loan</xsl:otherwise></xsl:choose>
      in the <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" /> of <xsl:value-of select="CustName" />,
      sanctioned on <xsl:value-of select="SanctionDate" /> for Rs. <xsl:value-of select="SanctionAmt" />. The particulars:</p>
      <table border="1" cellpadding="3">
        <tr><td>Outstanding as on <xsl:value-of select="AsOnDate" /></td><td>Rs. <xsl:value-of select="Balance" /></td></tr>
        <tr><td>Overdue since <xsl:value-of select="OverdueSince" /></td><td>Rs. <xsl:value-of select="OverdueAmt" /></td></tr>
        <tr><td>Notices sent on</td><td><xsl:value-of select="FirstNotcDate" />, <xsl:value-of select="SecNotcDate" />, <xsl:value-of select="ThirdNotcDate" /></td></tr>
        <xsl:if test="RptCode = 'LonArcFilPerm'"><tr><td>Fore closure date</td><td><xsl:value-of select="ForeClDt" /></td></tr></xsl:if>
        <tr><td>Reasons for default</td><td><xsl:value-of select="ReasonDef1" /><br /><xsl:value-of select="ReasonDef2" /><br /><xsl:value-of select="ReasonDef3" /></td></tr>
        <tr><td>Recovery steps taken</td><td><xsl:value-of select="RecovSteps1" /><br /><xsl:value-of select="RecovSteps2" /><br /><xsl:value-of select="RecovSteps3" /></td></tr>
        <xsl:if test="RptCode = 'LonArcFilPerm'"><tr><td>Loan appraised by</td><td><xsl:value-of select="AppName" /></td></tr></xsl:if>
        <tr><td>Recommendation</td><td style="white-space:pre-wrap"><xsl:value-of select="Recommdtn" /></td></tr>
      </table>
    </xsl:when>
    <xsl:when test="RptCode = 'LonCorrArbFiling'">
      <p>In spite of our notices dated <xsl:value-of select="Notice1Dt" /> and <xsl:value-of select="Notice2Dt" />, you,
      <xsl:value-of select="CustName" />, have not repaid the dues of your <xsl:value-of select="PrdDesc" /> account
      No. <xsl:value-of select="AcctID" />: as on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is outstanding.
      Take notice that we are referring the matter to arbitration for the recovery of this amount with interest and costs.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonCorrEP'">
      <p>The dues of your <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" />, <xsl:value-of select="CustName" />,
      remain unpaid: as on <xsl:value-of select="AsOnDate" />, Rs. <xsl:value-of select="Balance" /> is due. Take notice that we are filing an
      execution petition for the recovery of this amount with interest and costs.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonRemndrNotice1'">
      <p>We remind you, <xsl:value-of select="CustName" />, that the instalments of Rs. <xsl:value-of select="EMIAmt" /> of your
      <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" /> are overdue since <xsl:value-of select="OverdueSince" />.
      As on <xsl:value-of select="LonExprDate" />, Rs. <xsl:value-of select="OverdueAmt" /> is overdue and Rs. <xsl:value-of select="Balance" />
      outstanding. Please pay the overdue amount immediately.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonRemndrNotice2'">
      <p>Further to our notice Ref. <xsl:value-of select="EvenNo" />, we find that you, <xsl:value-of select="CustName" />, have not paid the
      overdue instalments of your <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" />. As on
      <xsl:value-of select="LonExprDate" />, Rs. <xsl:value-of select="OverdueAmt" /> is overdue and Rs. <xsl:value-of select="Balance" />
      outstanding. Please pay the overdue amount within 15 days of this notice.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonRemndrNotice3'">
      <p>In spite of our notices dated <xsl:value-of select="Notice1Dt" />, <xsl:value-of select="Notice2Dt" /> and
      <xsl:value-of select="Notice3Dt" />, you, <xsl:value-of select="CustName" />, have not paid the overdue instalments of your
      <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" />. As on <xsl:value-of select="AsOnDate" />,
      Rs. <xsl:value-of select="Balance" /> is outstanding. Unless the overdue amount is paid within 15 days, the loan will be recalled
      and interest charged at <xsl:value-of select="foreClsrROI" />% p.a. until repayment.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'LonSecurtReq'">
      <p>We request permission to initiate securitisation proceedings against <xsl:value-of select="CustName" />, borrower of the
      <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" />, sanctioned on <xsl:value-of select="SanctionDate" /> for
      Rs. <xsl:value-of select="SanctionAmt" />. As on <xsl:value-of select="BusnsDate" />, Rs. <xsl:value-of select="Balance" /> is outstanding,
      of which Rs. <xsl:value-of select="OverdueAmt" /> is overdue since <xsl:value-of select="OverdueSince" />.</p>
    </xsl:when>
    <xsl:when test="RptCode = 'OTSProposal'">
      <p>We forward the one time settlement proposal of <xsl:value-of select="CustName" /> for the <xsl:value-of select="PrdDesc" />
      account No. <xsl:value-of select="AcctID" />. The particulars:</p>
      <table border="1" cellpadding="3">
        <tr><td>Outstanding as on <xsl:value-of select="BusnsDate" /></td><td>Rs. <xsl:value-of select="Balance" /></td></tr>
        <tr><td>Date of the demand promissory note</td><td><xsl:value-of select="DPNDate" /></td></tr>
        <tr><td>First default on</td><td><xsl:value-of select="FDefDate" /></td></tr>
        <tr><td>Arbitration claim filed</td><td><xsl:choose><xsl:when test="ArbClim = 'Y'">Yes</xsl:when><xsl:otherwise>No</xsl:otherwise></xsl:choose></td></tr>
        <tr><td>Status of the claim</td><td style="white-space:pre-wrap"><xsl:value-of select="StatClim" /></td></tr>
      </table>
    </xsl:when>
    <xsl:when test="RptCode = 'RemitConfirm'">
      <p>We confirm that your remittance to the <xsl:value-of select="PrdDesc" /> account No. <xsl:value-of select="AcctID" /> of
      <xsl:value-of select="CustName" /> has been received and credited. The balance in the account on <xsl:value-of select="LetterDate" />
      is Rs. <xsl:value-of select="Balance" />.</p>
    </xsl:when>
  </xsl:choose>
  <p>Yours faithfully,<br /><br />Branch Manager<br /><xsl:value-of select="BrName" /></p>
</div>
</xsl:template>
</xsl:stylesheet>
