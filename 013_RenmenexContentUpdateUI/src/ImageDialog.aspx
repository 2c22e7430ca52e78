<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.ImageDialog" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI" Assembly="RenmenexContentUpdateUI" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<script type="text/javascript">
// the language of the page the dialog was opened from (its Lang, as the page editor's address names it; else 0)
function getQueryStringLang(url) { var m = /[?&]lang=(\d+)/i.exec(url); return m ? m[1] : '0'; }
</script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:ScriptManager ID="scriptmanager1" runat="server" />
<asp:MultiView ID="Views" runat="server"><asp:View ID="ChooseView" runat="server"></asp:View><asp:View ID="ChangeView" runat="server"></asp:View><asp:View ID="DeleteViewVvw" runat="server"></asp:View><asp:View ID="DisableViewVvw" runat="server"></asp:View></asp:MultiView>
<%= strLabelSprache %>
<asp:Literal ID="imgIDLiteral" runat="server" />
<asp:Literal ID="langLiteral" runat="server" />
<asp:Literal ID="webidLiteral" runat="server" />
<asp:Button ID="HiddenUploadButton" runat="server" OnClick="HiddenUploadButton_Click" />
<asp:HiddenField ID="PageNumber" runat="server" />
<asp:HiddenField ID="EventBox" runat="server" />
<asp:Button ID="PageClick" runat="server" />
<asp:UpdatePanel ID="TabPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<table><tr><td id="ChooseTab" runat="server"></td></tr></table>
<asp:LinkButton ID="ChooseTabLink" runat="server" />
<table><tr><td id="ChangeTab" runat="server"></td></tr></table>
<asp:LinkButton ID="ChangeTabLink" runat="server" />
<table><tr><td id="DeleteTab" runat="server"><asp:LinkButton ID="DeleteTabLink" runat="server" OnClick="DeleteTabLink_Click" /></td></tr></table>
<table><tr><td id="DisableTab" runat="server"><asp:LinkButton ID="DisableTabLink" runat="server" OnClick="DisableTabLink_Click" /></td></tr></table>
<asp:UpdateProgress ID="updPrgImage" runat="server"><ProgressTemplate></ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="ViewPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<span id="UploadPart" runat="server">
<span id="UploadLegend" runat="server"></span>
<asp:FileUpload ID="FileUpload" runat="server" />
<input type="button" id="UploadButton" runat="server" />
<asp:Label ID="ErrorMessage" runat="server" />
</span>
<asp:UpdatePanel ID="ImagesPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<span id="UpdateFieldset" runat="server"></span>
<span id="UpdateLegend" runat="server"></span>
<asp:Button ID="ShowImages" runat="server" />
<asp:Button ID="ShowImagesList" runat="server" OnClick="ShowImagesList_Click" />
<asp:Button ID="btnRetrieveInformation" runat="server" OnClick="btnRetrieveInformation_Click" />
<span id="pnlCTSearch" runat="server">
<asp:Label ID="lblCTCategory" runat="server" />
<asp:DropDownList ID="TagsDDL" runat="server" />
<asp:Label ID="lblCTFileName" runat="server" />
<asp:TextBox ID="txtCTFileName" runat="server" />
<asp:DropDownList ID="drpCTType" runat="server" />
<asp:Label ID="lblCTSize" runat="server" />
<asp:DropDownList ID="drpCTSize" runat="server" />
<asp:Label ID="lblCTDate" runat="server" />
<asp:DropDownList ID="drpCTDateFrom" runat="server" />
<asp:DropDownList ID="drpCTDateTo" runat="server" />
<asp:Button ID="btnCTSearch" runat="server" OnClick="btnCTSearch_Click" />
</span>
<cu:Paginator ID="PagingControl1" runat="server" />
<asp:Repeater ID="ImageRepeater" runat="server"><ItemTemplate><asp:ImageButton ID="ImgButton" runat="server" OnClick="Image_Preview" /></ItemTemplate></asp:Repeater>
<asp:Repeater ID="ImageListRepeater" runat="server"><HeaderTemplate><asp:LinkButton ID="ImagenameHeader" runat="server" OnClick="Sort_Click" /> <asp:LinkButton ID="DateHeader" runat="server" OnClick="Sort_Click" /> <asp:LinkButton ID="SizeHeader" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><table><tr id="imagerow" runat="server"><td id="tdImageCol" runat="server"><asp:Literal ID="ImagenameLiteral" runat="server" /> <asp:Literal ID="DateLiteral" runat="server" /> <asp:Literal ID="SizeLiteral" runat="server" /></td></tr></table><asp:ImageButton ID="SelectButton" runat="server" OnClick="Image_Preview" /></ItemTemplate></asp:Repeater>
<asp:UpdatePanel ID="PreviewPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="PreviewPopUp" runat="server" Visible="false">
<asp:LinkButton ID="ClosePreviewLink" runat="server" OnClick="ClosePreviewPanel" />
<asp:Image ID="ClosePreview" runat="server" />
<asp:Label ID="ClosePreviewLabel" runat="server" />
<asp:Image ID="PreviewImage" runat="server" />
<asp:Literal ID="PreviewFilename" runat="server" />
<asp:Literal ID="PreviewSize" runat="server" />
<asp:Literal ID="PreviewResolution" runat="server" />
<asp:Literal ID="PreviewDPI" runat="server" />
<asp:LinkButton ID="PreviewChooseButton" runat="server" OnClick="PreviewChooseButton_Click" />
<asp:LinkButton ID="PreviewDeleteButton" runat="server" OnClick="PreviewDeleteButton_Click" />
<asp:HyperLink ID="PreviewDownloadButton" runat="server" />
</div>
<span id="OverwriteLabel" runat="server"></span>
<asp:Label ID="OverwriteImageLabel" runat="server" />
<input type="button" id="OverwriteButton" runat="server" />
<input type="button" id="NewNameButton" runat="server" />
<input type="button" id="CancelOverwriteButton" runat="server" />
<asp:UpdatePanel ID="DeletePanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="DeletePopUp" runat="server" Visible="false">
<span id="DeleteLabel" runat="server"></span>
<asp:ImageButton ID="DeleteCloseImage" runat="server" OnClick="DeleteCloseImage_Click" />
<span id="OverwriteQuestionLabel" runat="server"></span>
<asp:Button ID="OKDeleteButton" runat="server" OnClick="OKDeleteButton_Click" />
<asp:Button ID="CancelDeleteButton" runat="server" OnClick="CancelDeleteButton_Click" />
</div>
<asp:UpdatePanel ID="UploadErrorPopup" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="UploadErrorPopupPanel" runat="server" Visible="false">
<asp:LinkButton ID="btnUploadError" runat="server" OnClick="btnUploadError_Click" />
<asp:Image ID="Image3" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:Label ID="lblUploadError" runat="server" />
</div>
<asp:UpdatePanel ID="ChangePanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<span id="ChangeFieldset" runat="server"></span>
<span id="ChangeLegend" runat="server"></span>
<asp:Image ID="CurrentImage" runat="server" />
<asp:Literal ID="ChosenFilename" runat="server" />
<asp:Literal ID="ChosenSize" runat="server" />
<asp:Literal ID="ChosenResolution" runat="server" />
<asp:Literal ID="ChosenDPI" runat="server" />
<asp:Label ID="DescriptionLabel" runat="server" />
<asp:TextBox ID="DescriptionBox" runat="server" />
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
<asp:Button ID="btnSaveClose" runat="server" CommandArgument="SaveClose" OnClick="SaveButton_Click" />
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" />
<asp:UpdatePanel ID="LastTagRemovedPanel" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="LastTagRemovedPopUp" runat="server" Visible="false">
<div id="LastTagPopUpTitle" runat="server"></div>
<asp:ImageButton ID="ImageButton1" runat="server" OnClick="LastTagCloseImage_Click" />
<span id="LastTagQuestion" runat="server"></span>
<asp:Button ID="LastTagOKButton" runat="server" OnClick="LastTagOKButton_Click" />
</div>
<asp:UpdatePanel ID="updDelete" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<asp:Label ID="lblDelCategory" runat="server" />
<asp:DropDownList ID="drpDelCategory" runat="server" />
<asp:Label ID="lblDelFileName" runat="server" />
<asp:TextBox ID="txtDelFileName" runat="server" />
<asp:DropDownList ID="drpDelFileType" runat="server" />
<asp:Label ID="lblDelSize" runat="server" />
<asp:DropDownList ID="drpDelSize" runat="server" />
<asp:Label ID="lblDelDate" runat="server" />
<asp:DropDownList ID="drpDelFromDate" runat="server" />
<asp:DropDownList ID="drpDelToDate" runat="server" />
<asp:Button ID="btnDelSearch" runat="server" OnClick="btnDelSearch_Click" />
<cu:Paginator ID="pagDelete" runat="server" />
<asp:Repeater ID="DeleteableImageRepeater" runat="server" OnItemDataBound="DeleteableImageRepeater_ItemDataBound"><HeaderTemplate><asp:LinkButton ID="ImagenameHeader" runat="server" OnClick="SortDeleteRepeater_Click" /> <asp:LinkButton ID="DateHeader" runat="server" OnClick="SortDeleteRepeater_Click" /> <asp:LinkButton ID="SizeHeader" runat="server" OnClick="SortDeleteRepeater_Click" /></HeaderTemplate><ItemTemplate><table><tr id="imagerow" runat="server"><td id="tdImgDelCol" runat="server"><asp:Literal ID="ImagenameLiteral" runat="server" /> <asp:Literal ID="DateLiteral" runat="server" /> <asp:Literal ID="SizeLiteral" runat="server" /></td></tr></table><asp:ImageButton ID="SelectButton" runat="server" OnClick="DeleteImage_Preview" /></ItemTemplate></asp:Repeater>
<asp:UpdatePanel ID="MyPreviewPopup" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="MyPreviewPopuppanel" runat="server" Visible="false">
<asp:LinkButton ID="btnDeleteClose" runat="server" OnClick="CloseMyPreviewPanel_Click" />
<asp:Image ID="Image1" runat="server" />
<asp:Label ID="Label1" runat="server" />
<span id="MyDeleteConfirmQuestion" runat="server"></span>
<asp:Image ID="DeletePreviewImg" runat="server" />
<asp:Literal ID="DeletePreviewFilename" runat="server" />
<asp:Literal ID="DeletePreviewSize" runat="server" />
<asp:Literal ID="DeletePreviewResolution" runat="server" />
<asp:Literal ID="DeletePreviewDPI" runat="server" />
<asp:LinkButton ID="DeleteConfirmed" runat="server" OnClick="DeleteConfirmed_Click" />
<asp:Button ID="btnDeleteCancel" runat="server" OnClick="btnDeleteCancel_click" />
</div>
<asp:UpdatePanel ID="updDisable" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<asp:Label ID="lblDisCategory" runat="server" />
<asp:DropDownList ID="drpDisCategory" runat="server" />
<asp:Label ID="lblDisFileName" runat="server" />
<asp:TextBox ID="txtDisFileName" runat="server" />
<asp:DropDownList ID="drpDisFileType" runat="server" />
<asp:Label ID="lblDisSize" runat="server" />
<asp:DropDownList ID="drpDisSize" runat="server" />
<asp:Label ID="lblDisDate" runat="server" />
<asp:DropDownList ID="drpDisFromDate" runat="server" />
<asp:DropDownList ID="drpDisToDate" runat="server" />
<asp:Button ID="btnDisSearch" runat="server" OnClick="btnDisSearch_Click" />
<cu:Paginator ID="pagDisable" runat="server" />
<asp:Repeater ID="repDisableImage" runat="server" OnItemDataBound="repDisableImage_ItemDataBound"><HeaderTemplate><asp:LinkButton ID="lnkDisableImagenameHeader" runat="server" OnClick="SortDisableRepeater_Click" /> <asp:LinkButton ID="lnkDisableDateHeader" runat="server" OnClick="SortDisableRepeater_Click" /> <asp:LinkButton ID="lnkDisableSizeHeader" runat="server" OnClick="SortDisableRepeater_Click" /> <asp:LinkButton ID="lnkDisableStatus" runat="server" OnClick="SortDisableRepeater_Click" /> <asp:Literal ID="ltrDisableDetail" runat="server" /></HeaderTemplate><ItemTemplate><table><tr><td id="tdImgDisCol" runat="server"><asp:Literal ID="ltrDisableFileName" runat="server" /> <asp:Literal ID="ltrDisableDate" runat="server" /> <asp:Literal ID="ltrDisableSize" runat="server" /></td></tr></table> <asp:LinkButton ID="lnkEnableDisable" runat="server" /> <a id="lnkDetail" runat="server"></a></ItemTemplate></asp:Repeater>
<asp:UpdatePanel ID="DisablePreviewPopup" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
<div id="DisablePreviewPopupPanel" runat="server" Visible="false">
<asp:LinkButton ID="btnDisableClose" runat="server" OnClick="btnDisableClose_Click" />
<asp:Image ID="Image2" runat="server" />
<asp:Label ID="Label2" runat="server" />
<span id="DisabledConfirmQuestion" runat="server"></span>
<asp:Image ID="diabledPreviewImg" runat="server" />
<asp:Literal ID="ltrDisableFileName" runat="server" />
<asp:Literal ID="ltrDisableSize" runat="server" />
<asp:Literal ID="ltrDisableResolution" runat="server" />
<asp:Literal ID="ltrDisablePreviewDPI" runat="server" />
<asp:Button ID="btnDisableConfirmed" runat="server" OnClick="btnDisableConfirmed_Click" />
<asp:Button ID="btnDisableCancel" runat="server" OnClick="btnDisableCancel_Click" />
</div>
</form>
</body>
</html>
