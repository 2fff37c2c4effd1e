<%@ Page AutoEventWireup="false" Inherits="vbDemoSnippet.SystemClass" %>
<html>
<body>
<form runat="server">
<p>Radius: <asp:TextBox id="txtRadius" runat="server"/> <asp:Button id="butCalculate" runat="server" Text="Calculate area"/></p>
<p>Words: <asp:TextBox id="txtSort" runat="server"/> <asp:Button id="butSort" runat="server" Text="Sort"/></p>
<asp:Literal id="litResult" runat="server"/>
</form>
</body>
</html>
