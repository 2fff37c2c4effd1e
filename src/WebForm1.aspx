<%@ Page AutoEventWireup="false" Inherits="vbDemoSnippet.WebForm1" %>
<html>
<body>
<form runat="server">
<asp:ValidationSummary id="vldSummary" runat="server"/>
<p>First name: <asp:TextBox id="txtFirstName" runat="server"/>
<asp:RequiredFieldValidator id="vldFirstName" runat="server" ControlToValidate="txtFirstName" ErrorMessage="Enter the first name.">*</asp:RequiredFieldValidator></p>
<p>Last name: <asp:TextBox id="txtLastName" runat="server"/>
<asp:RequiredFieldValidator id="vldLastName" runat="server" ControlToValidate="txtLastName" ErrorMessage="Enter the last name.">*</asp:RequiredFieldValidator></p>
<p><asp:Button id="butLookUp" runat="server" Text="Look up"/></p>
<p>Books: <asp:DropDownList id="drpTitles" runat="server"/></p>
</form>
</body>
</html>
