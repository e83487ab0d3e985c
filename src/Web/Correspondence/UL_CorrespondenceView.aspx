<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_CorrespondenceView" %>
<html>
<head><title>Letter</title></head>
<body>
<asp:Xml id="XmlReport" runat="server" />
</body>
</html>
