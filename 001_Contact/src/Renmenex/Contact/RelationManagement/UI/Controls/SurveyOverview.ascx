<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.SurveyOverview" %>
<%= htmlStringK %>
<asp:DataGrid ID="dgdDelivery" runat="server" AutoGenerateColumns="true" />
<%= htmlStringW %>
