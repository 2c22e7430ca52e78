<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.ImageDetail" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<asp:Image ID="imgPreview" runat="server" />
<table>
<tr><td><asp:Literal ID="ltrFileName" runat="server" /></td></tr>
<tr><td><asp:Literal ID="ltrSize" runat="server" /></td></tr>
<tr><td><asp:Literal ID="ltrResolution" runat="server" /></td></tr>
<tr><td><asp:Literal ID="ltrPreviewDPI" runat="server" /></td></tr>
</table>
<asp:Repeater ID="repImageInfos" runat="server" OnItemDataBound="repImageInfo_ItemDataBound">
<HeaderTemplate><table><tr><th><asp:Literal ID="ltrOrderNoTitle" runat="server" /></th><th><asp:Literal ID="ltrObjIDTitle" runat="server" /></th><th><asp:Literal ID="ltrObjCaptionTitle" runat="server" /></th><th><asp:Literal ID="ltrPathTitle" runat="server" /></th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Literal ID="ltrOrderNo" runat="server" /></td><td><asp:Literal ID="ltrObjID" runat="server" /></td><td><asp:Literal ID="ltrObjCaption" runat="server" /></td><td><asp:Literal ID="ltrPath" runat="server" /></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<input id="btnClose" type="button" runat="server" onclick="window.close();" />
<input id="hidFolder" type="hidden" runat="server" />
<input id="hidFile" type="hidden" runat="server" />
<input id="hidRefer" type="hidden" runat="server" />
<input id="hidLanguage" type="hidden" runat="server" />
<input id="hidIsFile" type="hidden" runat="server" />
</form>
</body>
</html>
