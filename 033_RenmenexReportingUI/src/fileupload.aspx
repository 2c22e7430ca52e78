<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="fileupload.aspx.cs" Inherits="Renmenex.Reporting.UI.fileupload" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Upload</title></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:FileUpload ID="FileUploadControl" runat="server" />
  <input type="hidden" id="fileid" runat="server" />
  <asp:Button ID="UploadButton" runat="server" Text="Upload" OnClick="UploadButton_Click" />
  <asp:Button ID="CloseButton" runat="server" Text="Close" />
</form>
</body>
</html>
