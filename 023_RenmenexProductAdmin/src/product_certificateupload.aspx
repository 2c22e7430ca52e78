<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.product_certificateupload" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <table><tr>
        <td id="ChooseTab" runat="server"><asp:LinkButton ID="ChooseTabLink" runat="server" CausesValidation="false" OnClick="ChooseTabLink_Click" /></td>
        <td id="ChangeTab" runat="server"><asp:LinkButton ID="ChangeTabLink" runat="server" CausesValidation="false" /></td>
    </tr></table>
    <asp:Label ID="lblMessage" runat="server" />
    <asp:MultiView ID="Views" runat="server" ActiveViewIndex="0">
        <asp:View ID="ChooseView" runat="server">
            <fieldset id="UploadPart" runat="server">
                <legend id="ltImageUpload" runat="server"></legend>
                <asp:FileUpload ID="fuImageUpload" runat="server" />
                <asp:Button ID="btnUpload" runat="server" OnClick="btnUpload_Click" />
                <asp:RequiredFieldValidator ID="rfvImageUpload" runat="server" ControlToValidate="fuImageUpload" Display="Dynamic" />
            </fieldset>
            <fieldset id="UpdateFieldset" runat="server">
                <legend id="UpdateLegend" runat="server"></legend>
                <asp:Button ID="btnShowImages" runat="server" CausesValidation="false" OnClick="btnShowImages_Click" />
                <asp:Button ID="btnShowImagesList" runat="server" CausesValidation="false" OnClick="btnShowImagesList_Click" />
                <asp:Repeater ID="rptPager" runat="server" OnItemDataBound="rptPager_ItemDataBound" OnItemCommand="rptPager_ItemCommand">
                    <ItemTemplate><asp:LinkButton ID="lnkPager" runat="server" CommandName="paging" CausesValidation="false" /></ItemTemplate>
                </asp:Repeater>
                <asp:Repeater ID="rptImageList" runat="server" OnItemDataBound="rptImageList_ItemDataBound">
                    <HeaderTemplate><ul></HeaderTemplate>
                    <ItemTemplate><li id="li" runat="server"><asp:ImageButton ID="btnPreview" runat="server" CausesValidation="false" OnClick="btnPreview_Click" /></li></ItemTemplate>
                    <FooterTemplate></ul></FooterTemplate>
                </asp:Repeater>
                <asp:Repeater ID="rptImageNameList" runat="server" OnItemDataBound="rptImageNameList_ItemDataBound">
                    <HeaderTemplate><table><tr><th><asp:Literal ID="ltImagenameHeader" runat="server" /></th><th><asp:Literal ID="ltDateHeader" runat="server" /></th><th><asp:Literal ID="ltSizeHeader" runat="server" /></th></tr></HeaderTemplate>
                    <ItemTemplate><tr id="imagerow" runat="server"><td><asp:ImageButton ID="btnPreview" runat="server" CausesValidation="false" OnClick="btnPreview_Click" /> <asp:Literal ID="ltImagename" runat="server" /></td><td><asp:Literal ID="ltDate" runat="server" /></td><td><asp:Literal ID="ltSize" runat="server" /></td></tr></ItemTemplate>
                    <FooterTemplate></table></FooterTemplate>
                </asp:Repeater>
            </fieldset>
        </asp:View>
        <asp:View ID="ChangeView" runat="server">
            <fieldset id="ChangeFieldset" runat="server">
                <legend id="ChangeLegend" runat="server"></legend>
                <asp:Image ID="imgCurrentImage" runat="server" />
                <asp:Literal ID="ChosenFilename" runat="server" /> <asp:Literal ID="ChosenSize" runat="server" />
                <asp:Literal ID="ChosenResolution" runat="server" /> <asp:Literal ID="ChosenDPI" runat="server" />
                <asp:Button ID="btnSave" runat="server" CausesValidation="false" OnClick="btnSave_Click" />
                <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
            </fieldset>
        </asp:View>
    </asp:MultiView>
    <div id="divPreviewPopUp" runat="server" visible="false">
        <asp:LinkButton ID="lnkClosePreview" runat="server" CausesValidation="false" OnClick="lnkClosePreview_Click"><asp:Image ID="imgClosePreview" runat="server" /><asp:Label ID="lbClosePreview" runat="server" /></asp:LinkButton>
        <asp:Image ID="imgPreviewImage" runat="server" />
        <asp:Literal ID="ltPreviewFilename" runat="server" /> <asp:Literal ID="ltPreviewSize" runat="server" />
        <asp:Literal ID="ltPreviewResolution" runat="server" /> <asp:Literal ID="ltPreviewDPI" runat="server" />
        <asp:LinkButton ID="btnPreviewChoose" runat="server" CausesValidation="false" OnClick="btnPreviewChoose_Click" />
        <asp:LinkButton ID="btnPreviewDelete" runat="server" CausesValidation="false" OnClick="btnPreviewDelete_Click" />
        <asp:HyperLink ID="lnkPreviewDownload" runat="server" />
    </div>
    <div id="divDeletePopUp" runat="server" visible="false">
        <span id="lbDeleteConfirmText" runat="server"></span>
        <asp:ImageButton ID="DeleteCloseImage" runat="server" CausesValidation="false" OnClick="imgDeleteClose_Click" />
        <span id="OverwriteQuestionLabel" runat="server"></span>
        <asp:Button ID="btnOKDelete" runat="server" CausesValidation="false" OnClick="btnOKDelete_Click" />
        <asp:Button ID="btnCancelDelete" runat="server" CausesValidation="false" OnClick="btnCancelDelete_Click" />
    </div>
    <div id="divOverwrite" runat="server" style="display:none">
        <span id="lbOverwrite" runat="server"></span>
        <asp:ImageButton ID="imgOverwriteClose" runat="server" CausesValidation="false" />
        <asp:Image ID="imgOldImageTemp" runat="server" />
        <asp:Image ID="imgOldImage" runat="server" />
        <asp:Button ID="btnOverwrite" runat="server" CausesValidation="false" OnClick="btnOverwrite_Click" />
        <asp:Button ID="btnNewName" runat="server" CausesValidation="false" OnClick="btnNewName_Click" />
        <asp:Button ID="btnCancelOverwrite" runat="server" CausesValidation="false" />
    </div>
</form>
</body>
</html>
