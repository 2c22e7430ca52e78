<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.fileupload" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI" Assembly="RenmenexContentUpdateUI" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<script type="text/javascript">
// where a file is used (ImageDetail.aspx with isFile; folder, file and referring file Base64)
function showFileDetail(lang, folder, file, refer, isFile) {
    window.open('ImageDetail.aspx?lang=' + lang + '&folder=' + encodeURIComponent(folder) + '&file=' + encodeURIComponent(file) + '&refer=' + encodeURIComponent(refer) + '&isFile=' + isFile,
        'Detail', 'scrollbars=yes,resizable=yes,width=600,height=400');
}
// the opener's field (its id: the caller's filecomponent, else the file object's name) receives the file's name, as an
// input's value or an element's text; the opener reloads instead where the caller or the content property asks for it
function refreshOpener(fileName, previewUrl, liveUrl, reload) {
    if (!window.opener || window.opener.closed) return;
    var doc = window.opener.document, field = doc.getElementById('<asp:Literal ID="ScriptLiteral1" runat="server" />');
    if (<asp:Literal ID="ReloadLiteral" runat="server" /> || reload) { window.opener.location.reload(); return; }
    field = field || doc.getElementById('<asp:Literal ID="ScriptLiteral2" runat="server" />');
    if (field) { if (field.tagName == 'INPUT') field.value = fileName; else field.innerHTML = fileName; }
}
// the upload's progress (updPrgImage), which each render hides
function showHideLoadingIcon(show) { var icon = document.getElementById('updPrgImage'); if (icon) icon.style.display = show ? '' : 'none'; }
</script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:ScriptManager ID="scriptmanager1" runat="server" />
<asp:MultiView ID="Views" runat="server"><asp:View ID="ChooseView" runat="server"></asp:View><asp:View ID="ChangeView" runat="server"></asp:View><asp:View ID="DeleteViewVvw" runat="server"></asp:View><asp:View ID="DisableViewVvw" runat="server"></asp:View></asp:MultiView>
<asp:Button ID="HiddenUploadButton" runat="server" />
<asp:UpdatePanel ID="TabPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<table><tr><td id="ChooseTab" runat="server"></td></tr></table>
<asp:LinkButton ID="ChooseTabLink" runat="server" />
<table><tr><td id="ChangeTab" runat="server"></td></tr></table>
<asp:LinkButton ID="ChangeTabLink" runat="server" />
<table><tr><td id="DeleteTab" runat="server"><asp:LinkButton ID="DeleteTabLink" runat="server" OnClick="DeleteTabLink_Click" /></td></tr></table>
<table><tr><td id="DisableTab" runat="server"><asp:LinkButton ID="DisableTabLink" runat="server" OnClick="DisableTabLink_Click" /></td></tr></table>
<asp:UpdateProgress ID="updPrgImage" runat="server"><ProgressTemplate></ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="ViewPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<span id="Validation" runat="server" Visible="false"><span id="MessageText" runat="server"></span></span>
<span id="TitleLegend" runat="server"></span>
<input type="file" id="filefield" runat="server" />
<input type="submit" id="UploadButton" runat="server" />
<input type="hidden" id="imageid" runat="server" />
<span id="TemplatePathCaptionChooseLabel" runat="server"></span>
<span id="TemplatePathValueChooseLabel" runat="server"></span>
<asp:Label ID="message" runat="server" />
<% if (!string.IsNullOrEmpty(previewLinkFileUrl)) { %><iframe id="PreviewFrame" src="<%= previewLinkFileUrl %>"></iframe><% } %>
<asp:UpdatePanel ID="updChooseView" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<asp:Panel ID="UploadProperties" runat="server" />
<asp:Label ID="filenameLabel" runat="server" />
<asp:TextBox ID="FilenameBox" runat="server" />
<asp:Literal ID="FiletypeLiteral" runat="server" />
<span id="DescriptionLabel" runat="server"></span>
<asp:TextBox ID="Legend" runat="server" />
<span id="liPDFbrowser" runat="server"><asp:Label ID="lblPDFBrowser" runat="server" /><asp:CheckBox ID="cbkPDFBrowser" runat="server" AutoPostBack="true" OnCheckedChanged="cbkPDFBrowser_OnCheckedChanged" /></span>
<span id="liPDFdownload" runat="server"><asp:Label ID="lblPDFDownload" runat="server" /><asp:CheckBox ID="cbkPDFDownload" runat="server" /></span>
<span id="liPDFPrint" runat="server"><asp:Label ID="lblPDFPrint" runat="server" /><asp:CheckBox ID="cbkPDFPrint" runat="server" /></span>
<asp:Button ID="btnSaveClose" runat="server" CommandName="SaveClose" OnClick="save_ServerClick" />
<asp:Button ID="SaveButton" runat="server" CommandName="Save" />
<input type="button" id="DeleteButton" runat="server" />
<input type="button" id="CloseButton" runat="server" />
<input type="button" id="btnFlashViewer" runat="server" OnServerClick="btnFlashViewer_Click" />
<asp:Literal ID="DeleteLiteral" runat="server" />
<asp:Label ID="lblCTCategory" runat="server" />
<asp:DropDownList ID="drpCTCategory" runat="server" />
<asp:Label ID="lblCTFileName" runat="server" />
<asp:TextBox ID="txtCTFileName" runat="server" />
<asp:DropDownList ID="drpCTType" runat="server" />
<asp:Label ID="lblCTSize" runat="server" />
<asp:DropDownList ID="drpCTSize" runat="server" />
<asp:Label ID="lblCTDate" runat="server" />
<asp:DropDownList ID="drpCTDateFrom" runat="server" />
<asp:DropDownList ID="drpCTDateTo" runat="server" />
<asp:Button ID="btnCTSearch" runat="server" OnClick="btnCTSearch_Click" />
<asp:Button ID="btnRetrieveInformation" runat="server" OnClick="btnRetrieveInformation_Click" />
<asp:Button ID="btnImportFiles" runat="server" OnClick="btnImportFiles_Click" />
<cu:FilePaginator ID="pagCTList" runat="server" />
<asp:Repeater ID="repCTList" runat="server"><HeaderTemplate><asp:LinkButton ID="lnkFileName" runat="server" OnClick="CTListSort_Click" /> <asp:LinkButton ID="lnkDate" runat="server" OnClick="CTListSort_Click" /> <asp:LinkButton ID="lnkSize" runat="server" OnClick="CTListSort_Click" /> <asp:LinkButton ID="lnkStatus" runat="server" OnClick="CTListSort_Click" /></HeaderTemplate><ItemTemplate><table><tr><td id="tdFileName" runat="server"><asp:Literal ID="ltrFileName" runat="server" /> <asp:Literal ID="ltrDate" runat="server" /> <asp:Literal ID="ltrSize" runat="server" /> <a id="lnkDownLoad" runat="server"></a> <asp:Literal ID="ltrStatus" runat="server" /></td></tr></table><asp:ImageButton ID="SelectButton" runat="server" OnClick="SelectFile_Click" /></ItemTemplate></asp:Repeater>
<asp:UpdatePanel ID="updChangeView" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<span id="ChangeFieldset" runat="server"></span>
<span id="ChangeLegend" runat="server"></span>
<asp:Literal ID="ChosenFilename" runat="server" />
<asp:Literal ID="ChosenSize" runat="server" />
<span id="MussTagsListAll" runat="server">
<asp:Label ID="MussTagsTitle" runat="server" />
<span id="MussTagsList" runat="server"><asp:Repeater ID="MussRepeater" runat="server" OnItemDataBound="MussRepeater_ItemDataBound"><ItemTemplate><asp:Label ID="CatLabel" runat="server" /><asp:CheckBox ID="CatBox" runat="server" AutoPostBack="true" OnCheckedChanged="CategoryChanged" /><asp:HiddenField ID="hiddenId" runat="server" /></ItemTemplate></asp:Repeater></span>
</span>
<span id="TagsListAll" runat="server">
<asp:Label ID="TagsTitle" runat="server" />
<span id="TagsList" runat="server"><asp:Repeater ID="TagsRepeater" runat="server" OnItemDataBound="MussRepeater_ItemDataBound"><ItemTemplate><asp:Label ID="CatLabel" runat="server" /><asp:CheckBox ID="CatBox" runat="server" AutoPostBack="true" OnCheckedChanged="TagChanged" /><asp:HiddenField ID="hiddenId" runat="server" /></ItemTemplate></asp:Repeater></span>
</span>
<span id="newTag" runat="server" Visible="false">
<asp:TextBox ID="NewTagBox" runat="server" />
<asp:Button ID="NewTagButton" runat="server" OnClick="NewTagButton_Click" />
</span>
<div id="LastTagRemovedPopUp" runat="server" Visible="false">
<div id="LastTagPopUpTitle" runat="server"></div>
<asp:ImageButton ID="btnLastTagPopUpTitle" runat="server" OnClick="btnLastTagPopUpTitle_Click" />
<span id="LastTagQuestion" runat="server"></span>
<asp:Button ID="LastTagOKButton" runat="server" OnClick="LastTagOKButton_Click" />
</div>
<asp:UpdatePanel ID="updDeleteView" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<asp:Label ID="lblDelCategory" runat="server" />
<asp:DropDownList ID="drpDelCategory" runat="server" />
<asp:Label ID="lblDelFileName" runat="server" />
<asp:TextBox ID="txtDelFileName" runat="server" />
<asp:DropDownList ID="drpDelType" runat="server" />
<asp:Label ID="lblDelSize" runat="server" />
<asp:DropDownList ID="drpDelSize" runat="server" />
<asp:Label ID="lblDelDate" runat="server" />
<asp:DropDownList ID="drpDelFromDate" runat="server" />
<asp:DropDownList ID="drpDelToDate" runat="server" />
<asp:Button ID="btnDelSearch" runat="server" OnClick="btnDelSearch_Click" />
<cu:FilePaginator ID="pagDelete" runat="server" />
<asp:Repeater ID="repDelList" runat="server"><HeaderTemplate><asp:LinkButton ID="lnkFileName" runat="server" OnClick="DelListSort_Click" /> <asp:LinkButton ID="lnkDate" runat="server" OnClick="DelListSort_Click" /> <asp:LinkButton ID="lnkSize" runat="server" OnClick="DelListSort_Click" /></HeaderTemplate><ItemTemplate><asp:Literal ID="ltrFileName" runat="server" /> <asp:Literal ID="ltrDate" runat="server" /> <asp:Literal ID="ltrSize" runat="server" /> <a id="lnkDownLoad" runat="server"></a> <asp:LinkButton ID="lnkDeleteFile" runat="server" OnClick="lnkDeleteFile_Click" /></ItemTemplate></asp:Repeater>
<div id="DeleteDiv" runat="server" Visible="false">
<a id="DeletePopUpClose" runat="server" OnServerClick="DeletePopUpClose_Click"></a>
<span id="DeleteLabel" runat="server"></span>
<asp:Literal ID="DeleteQuestionLabel" runat="server" />
<asp:Button ID="DeleteOKButton" runat="server" />
<asp:Button ID="CancelDeleteButton" runat="server" />
</div>
<asp:HiddenField ID="hdSelectedFileNameInDeleteTab" runat="server" />
<span id="ResultInfo" runat="server"></span>
<asp:Literal ID="ResultTextLiteral" runat="server" />
<asp:Literal ID="ResultValueLiteral" runat="server" />
<asp:GridView ID="DocumentGrid" runat="server" />
<asp:UpdatePanel ID="updDisableView" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<asp:Label ID="lblDisCategory" runat="server" />
<asp:DropDownList ID="drpDisCategory" runat="server" />
<asp:Label ID="lblDisFileName" runat="server" />
<asp:TextBox ID="txtDisFileName" runat="server" />
<asp:DropDownList ID="drpDisType" runat="server" />
<asp:Label ID="lblDisSize" runat="server" />
<asp:DropDownList ID="drpDisSize" runat="server" />
<asp:Label ID="lblDisDate" runat="server" />
<asp:DropDownList ID="drpDisFromDate" runat="server" />
<asp:DropDownList ID="drpDisToDate" runat="server" />
<asp:Button ID="btnDisSearch" runat="server" OnClick="btnDisSearch_Click" />
<cu:FilePaginator ID="pagDisable" runat="server" />
<asp:Repeater ID="repDisList" runat="server"><HeaderTemplate><asp:LinkButton ID="lnkFileName" runat="server" OnClick="DisListSort_Click" /> <asp:LinkButton ID="lnkDate" runat="server" OnClick="DisListSort_Click" /> <asp:LinkButton ID="lnkSize" runat="server" OnClick="DisListSort_Click" /> <asp:LinkButton ID="lnkStatus" runat="server" OnClick="DisListSort_Click" /></HeaderTemplate><ItemTemplate><asp:Literal ID="ltrFileName" runat="server" /> <asp:Literal ID="ltrDate" runat="server" /> <asp:Literal ID="ltrSize" runat="server" /> <a id="lnkDownLoad" runat="server"></a> <a id="lnkDetail" runat="server"></a> <asp:LinkButton ID="lnkStatus" runat="server" OnClick="lnkStatus_Click" /></ItemTemplate></asp:Repeater>
<asp:HiddenField ID="hdSelectedFileNameInDisableTab" runat="server" />
<span id="ResultInfoDisable" runat="server"></span>
<asp:Literal ID="ResultTextLiteralDisable" runat="server" />
<asp:Literal ID="ResultValueLiteralDisable" runat="server" />
<asp:GridView ID="DocumentGridDisable" runat="server" />
<div id="EnableDisableDiv" runat="server" Visible="false">
<a id="EnableDisablePopUpClose" runat="server" OnServerClick="EnableDisablePopUpClose_Click"></a>
<span id="EnableDisableLabel" runat="server"></span>
<asp:Literal ID="EnableDisableQuestionLabel" runat="server" />
<asp:Button ID="EnableDisableOKButton" runat="server" />
<asp:Button ID="CancelEnableDisableButton" runat="server" />
</div>
<asp:Panel ID="PopUpClose" runat="server" />
<span id="OverwriteLabel" runat="server"></span>
<asp:Label ID="OverwriteQuestionLabel" runat="server" />
<asp:Button ID="OverwriteButton" runat="server" />
<asp:Button ID="NewNameButton" runat="server" />
<input type="button" id="CancelButton" runat="server" />
<input type="hidden" id="IsErrorFileLink" runat="server" />
<asp:Literal ID="LegendLiteral" runat="server" />
</form>
</body>
</html>
