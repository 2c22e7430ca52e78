<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FileDirectorySearch" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<input id="idColection" type="hidden" runat="server" />
<input type="hidden" name="actionSelectedIndex" />
<input type="hidden" name="isReplace" />
<asp:HiddenField ID="retreivePath" runat="server" />
<div id="ErrorPannel" style="display:none"><span id="Span1" runat="server"></span><%= errorScript %></div>
<div id="ConfirmPannel"><span id="Span2" runat="server"></span><%= confirmScript %><input id="chkReplace" type="checkbox" runat="server" /><asp:Label ID="Label1" runat="server" /></div>
<div id="ProcessInfoPannel" style="display:none"><span id="Span3" runat="server"></span><%= resultScript %></div>
<cu:TabBar ID="MaskTabbar1" runat="server" />
<asp:Label ID="lblMessage" runat="server" />
<h1 id="FileNDirectorySearchLabel" runat="server"></h1>
<asp:Label ID="lblFileName" runat="server" /> <asp:TextBox ID="txtFileNameSearch" runat="server" />
<asp:Label ID="lblDirName" runat="server" /> <asp:TextBox ID="txtDirNameSearch" runat="server" />
<asp:Button ID="btnSearch" runat="server" />
<h2 id="actionTitle" runat="server"></h2>
<asp:Label ID="lblChooseAction" runat="server" /> <asp:DropDownList ID="actionDropdown" runat="server" />
<asp:Label ID="lblSource" runat="server" /> <input id="FileUpload" type="file" runat="server" /> <input id="btnBrowse" type="button" runat="server" />
<input id="chkOption" type="checkbox" runat="server" /> <asp:Label ID="lblChkOption" runat="server" />
<asp:Label ID="lblNewName" runat="server" /> <asp:TextBox ID="txtNewName" runat="server" /><asp:Label ID="lblExtension" runat="server" />
<asp:Label ID="lblTargetLevel" runat="server" /> <asp:DropDownList ID="targetDropdown" runat="server" />
<input id="btnApply" type="submit" runat="server" />
<a id="selectAllTitle" runat="server" href="#"></a> <a id="selectOneTitle" runat="server" href="#"></a>
<span id="searchResultTitle" runat="server"></span><span id="countTitle" runat="server"></span>
<asp:GridView ID="grdFileDirectorySearch" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="50">
<Columns>
<asp:TemplateField><ItemTemplate><input type="checkbox" name="chkSelect" value="<%# Eval("obj_id") %>" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><asp:Label ID="ID" runat="server" Text='<%# Eval("obj_id") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkCaption" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("caption") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkpath" runat="server" OnClick="Sort_Path" /></HeaderTemplate><ItemTemplate><asp:Label ID="DirectoryPath" runat="server" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</form>
</body>
</html>
