<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.infocontrols.DocumentInfo" %>
<asp:Literal ID="ScriptValidationLiteral" runat="server" />
<div id="DeletePanel" runat="server" visible="false">
    <h3 id="DeleteTitleLabel" runat="server"></h3>
    <asp:ImageButton ID="DeleteCloseImageButton" runat="server" OnClick="DeleteCancelButton_Click" />
    <div id="DeleteTextLabel" runat="server"></div>
    <asp:TextBox ID="DeleteDocumentTextBox" runat="server" />
    <asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
<div id="PartContainer" runat="server">
    <a id="TitleLink" runat="server"></a>
    <asp:MultiView ID="DocumentMultiView" runat="server" ActiveViewIndex="0">
        <asp:View ID="NewDocumentView" runat="server">
            <div id="NewOrder" runat="server"><asp:ImageButton ID="NewImageButton" runat="server" OnClick="NewImageButton_Click" /></div>
        </asp:View>
        <asp:View ID="SelectDocumentTypeView" runat="server">
            <asp:Label ID="DocumentTypeLabel" runat="server" /> <asp:DropDownList ID="DocumentTypeDropDownList" runat="server" />
            <asp:Button ID="SelectTypeButton" runat="server" OnClick="SelectTypeButton_Click" />
        </asp:View>
        <asp:View ID="NewDocumentInputView" runat="server">
            <asp:Literal ID="ValidationSummaryLiteral" runat="server" /><asp:Literal ID="ValidationDateSummaryLiteral" runat="server" />
            <div id="FieldList" runat="server"></div>
            <asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
            <asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" />
        </asp:View>
    </asp:MultiView>
    <div id="ContentGrid" runat="server"></div>
</div>
