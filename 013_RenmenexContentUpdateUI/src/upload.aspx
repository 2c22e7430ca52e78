<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.a" %>
<html><body>
<form id="Form1" runat="server" enctype="multipart/form-data">
<input id="imageid" type="hidden" runat="server" />
<input id="uploadedFile" type="file" runat="server" />
<asp:TextBox ID="Text1" runat="server" />
<input id="upload" type="button" value="Upload" runat="server" onserverclick="Upload_Click" />
<asp:Label ID="message" runat="server" />
</form>
</body></html>
