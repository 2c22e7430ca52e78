<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FileManager" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<h1 id="TitleLabel" runat="server"></h1>
<div id="PermissionPanel" runat="server" visible="false">No permission</div>
<div id="MainPanel" runat="server">
<asp:Literal ID="TabLiteral" runat="server" />
<fieldset><legend id="BrowsePathLegend" runat="server"></legend>
<%= strBar %>
<div id="NewFolderDiv" runat="server"><asp:TextBox ID="NewFolderTextBox" runat="server" /><asp:Button ID="NewFolderButton" runat="server" /></div>
<div id="NewFileDiv" runat="server"><asp:TextBox ID="NewFileTextBox" runat="server" /><asp:Button ID="NewFileButton" runat="server" /></div>
<%= strList %>
</fieldset>
<asp:Literal ID="DeleteLiteral" runat="server" /> <asp:Button ID="DeleteButton" runat="server" />
<div id="ContainerInfoPanel" runat="server"></div>
<asp:Literal ID="UploadLiteral" runat="server" /> <asp:FileUpload ID="FileUpload" runat="server" />
<asp:Literal ID="ExistedFilenameLiteral" runat="server" /> <input type="text" name="NewName" />
<select name="UploadOption"><option value="overwrite">overwrite</option><option value="rename">rename</option></select>
<asp:Button ID="UploadButton" runat="server" />
<asp:ImageButton ID="ShowZip" runat="server" ImageUrl="img/file-zip.gif" />
<div id="ZipPanel" runat="server" visible="false">
<asp:Literal ID="ZipCaptionLiteral" runat="server" /> <input type="text" name="ZipFileName" />
<asp:Literal ID="ZipInfoLiteral" runat="server" />
<asp:Button ID="ZipButton" runat="server" /><asp:Button ID="ZipCancelButton" runat="server" />
</div>
<span id="ExistedZipFilenameLiteral" runat="server"></span>
<asp:Literal ID="UnZipCaptionLiteral" runat="server" /> <asp:Literal ID="UnZipOverwriteLiteral" runat="server" />
<select name="UnZipOption"><option value="2">no</option><option value="1">yes</option></select>
<asp:Button ID="UnZipButton" runat="server" />
<asp:Literal ID="MoveCaptionLiteral" runat="server" /> <input type="text" name="MoveDestination" />
<asp:Literal ID="MoveOverwriteLiteral" runat="server" />
<select name="MoveOption"><option value="2">no</option><option value="1">yes</option></select>
<asp:Button ID="MoveButton" runat="server" />
</div>
</form>
</body>
</html>
