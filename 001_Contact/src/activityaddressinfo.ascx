<%@ Control Language="C#" AutoEventWireup="true" Inherits="Activity_infocontrols_AddressInfo" %>
<h3><a id="TitleLink" runat="server"></a> <a id="CopyLink" runat="server"><asp:Image ID="CopyImage" runat="server" /></a></h3>
<div id="AddressLabel" runat="server"></div>
<asp:HyperLink ID="EMailHyperLink" runat="server"><asp:Image ID="EMailImage" runat="server" /></asp:HyperLink>
<asp:HyperLink ID="WebHyperLink" runat="server"><asp:Image ID="WebImage" runat="server" /></asp:HyperLink>
