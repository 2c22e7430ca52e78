<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.ChangePosition" %>
<input type="hidden" name="inputChanges" id="inputChanges" value="///" />
<div id="divPersonTitle" runat="server"></div>
<div id="divAddressTitle" runat="server"></div>
<div id="divContactTitle" runat="server"></div>
<div id="divInfoTitle" runat="server"></div>
<asp:Literal ID="ltrFormFields" runat="server" />
<input type="submit" name="savePositions" value="<%= inpText %>" />
