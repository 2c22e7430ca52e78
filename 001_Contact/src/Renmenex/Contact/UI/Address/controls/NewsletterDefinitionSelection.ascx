<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.NewsletterDefinitionSelection" %>
<%-- The newsletter's additional selection: its script shows the criteria (currentData) in groups and posts them back in
     criteriaValues, one base64 JSON row per criterion, separated by "##". --%>
<h2><asp:Literal ID="ltHeader" runat="server" /></h2>
<script type="text/javascript">
<asp:Literal ID="ltLabels" runat="server" />
<asp:Literal ID="ltPermission" runat="server" />
var definitionID = <%= definitionID %>;
var currentData = [<asp:Literal ID="ltCurrentData" runat="server" />];
</script>
<asp:TextBox ID="criteriaValues" runat="server" TextMode="MultiLine" style="display:none" />
