<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_LonSecurtReq_Rpt" %>
<%@ Register TagPrefix="TT" Namespace="TTtext.FRW" Assembly="App" %>
<%@ Register TagPrefix="TTD" Namespace="TTDateWeb.TTControl" Assembly="App" %>
<html>
<head><title>Securitisation Request</title><script type="text/javascript" src="/Includes/WELNONO.js"></script></head>
<body>
<form id="frmMain" method="post" runat="server">
<table width="100%"><tr><td><asp:Label id="LBLCmpName" runat="server" /></td><td id="tdBankName" runat="server"></td><td id="tdPrdDesc" runat="server"></td><td id="tdBusDt" runat="server"></td></tr>
<tr><td colspan="4" id="tdMenuPath" runat="server"></td></tr></table>
<div><span id="divToolBar"></span>
<input type="button" id="BtnParent" runat="server" value="Parent" /> <input type="button" id="BtnClose" runat="server" value="Close" />
Get It <input type="text" id="txtGetIt" runat="server" size="20" /> <input type="button" id="btnGetIt" runat="server" value="Get It" /></div>
<h3><asp:Label id="LTXTPGCaption" runat="server" /></h3>
<div id="divKeyF" runat="server"><table>
<tr><td><asp:Label id="LTXTBrID" runat="server" /></td><td><TT:TTtext id="TXTBrID" runat="server" onchange="document.getElementById('btnHidden').click()" /> <input type="button" id="TTFTXTBrID" runat="server" value="..." style="display:none" /> <asp:TextBox id="DTXTBrID" runat="server" ReadOnly="true" TabIndex="-1" /> <asp:Label id="VTXTBrID" runat="server" /></td></tr>
<tr><td><asp:Label id="LTXTPrdID" runat="server" /></td><td><TT:TTtext id="TXTPrdID" runat="server" onchange="document.getElementById('btnHidden').click()" /> <input type="button" id="TTFTXTPrdID" runat="server" value="..." style="display:none" /> <asp:TextBox id="DTXTPrdID" runat="server" ReadOnly="true" TabIndex="-1" /> <asp:Label id="VTXTPrdID" runat="server" /></td></tr>
<tr><td><asp:Label id="LTXTAcctID" runat="server" /></td><td><TT:TTtext id="TXTAcctID" runat="server" onchange="document.getElementById('btnHidden').click()" /> <input type="button" id="TTFTXTAcctID" runat="server" value="..." style="display:none" /> <asp:TextBox id="DTXTAcctID" runat="server" ReadOnly="true" TabIndex="-1" /> <asp:Label id="VTXTAcctID" runat="server" /></td></tr>
</table></div>
<table>
<tr><td><asp:Label id="LTTDBusnsDate_TEXT" runat="server" /></td><td><TTD:TTDateWeb id="TTDBusnsDate" runat="server" MaxLength="10" placeholder="dd/mm/yyyy" /> <asp:Label id="VTTDBusnsDate_TEXT" runat="server" /></td></tr>
</table>
<table width="100%"><tr><td id="sbUsrPnl" runat="server"></td><td id="sbDatePnl" runat="server"></td><td id="sbOprTag" runat="server"></td><td id="sbRecStatus" runat="server"></td><td id="sbRecModifiedStatus" runat="server"></td><td id="sbModifiedBy" runat="server"></td><td id="sbModifiedDate" runat="server"></td><td><asp:Label id="sbProcess" runat="server" /> <asp:Label id="msgvalue" runat="server" /></td></tr></table>
<input type="hidden" id="HDNCommon" runat="server" />
<input type="hidden" id="HdnPageQryStrVal" runat="server" />
<input type="hidden" id="HdnScrType" runat="server" />
<input type="hidden" id="HdnErrMsgvalue" runat="server" />
<input type="hidden" id="ToolTxt" runat="server" />
<input type="hidden" id="PrevToolTxt" runat="server" />
<input type="hidden" id="HdnErrMsgTxt" runat="server" />
<input type="hidden" id="HdnMenuID" runat="server" />
<input type="hidden" id="HdnScreenID" runat="server" />
<input type="hidden" id="Hdnxml" runat="server" />
<input type="hidden" id="hdndt" runat="server" />
<input type="hidden" id="HdnStrTag" runat="server" />
<input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
<input type="hidden" id="HdnDynTlBrChange" runat="server" />
<input type="hidden" id="HDN_URL" runat="server" />
<input type="hidden" id="HDNDisableAll" runat="server" />
<input type="hidden" id="HDNOprBrID" runat="server" />
<div style="display:none"><input type="button" id="btnChildMnu" runat="server" value="btnChildMnu" /> <input type="button" id="BtnHome" runat="server" value="BtnHome" /> <input type="button" id="BtnLogout" runat="server" value="BtnLogout" /> <input type="button" id="BtnExit" runat="server" value="BtnExit" /> <input type="button" id="BtnHelp" runat="server" value="BtnHelp" /> <input type="button" id="btnHdnErrMsg" runat="server" value="btnHdnErrMsg" /> <input type="button" id="btnToolHidden" runat="server" value="btnToolHidden" /> <input type="button" id="btnHidden" runat="server" value="btnHidden" /></div>
<asp:Xml id="Xml1" runat="server" /> <asp:Xml id="Xml2" runat="server" />
</form>
</body>
</html>
