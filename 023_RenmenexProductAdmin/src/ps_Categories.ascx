<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.ps_Categories" %>
    <asp:Label ID="lblMessage" runat="server" />
    <span id="lbParentCategory" runat="server"></span>
    <asp:TextBox ID="txtParentCategory" runat="server" />
    <asp:HiddenField ID="hfParentCatID" runat="server" />
    <asp:HiddenField ID="hfCurrentCatID" runat="server" />
    <asp:HiddenField ID="hfCanCheckProduct" runat="server" />
    <asp:HiddenField ID="hfCanCheckAccessories" runat="server" />
    <span id="lbCategoryName" runat="server"></span>
    <asp:TextBox ID="txtName" runat="server" />
    <asp:RequiredFieldValidator ID="reqName" runat="server" ControlToValidate="txtName" Display="Dynamic" />
    <span id="lbCategoryNr" runat="server"></span>
    <asp:TextBox ID="txtCategoryNr" runat="server" />
    <asp:RangeValidator ID="ranCategoryNr" runat="server" ControlToValidate="txtCategoryNr" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" />
    <span id="lbDesc" runat="server"></span>
    <asp:TextBox ID="txtDesc" runat="server" />
    <span id="lbProductSwitch" runat="server"></span>
    <asp:CheckBox ID="cbProductSwitch" runat="server" />
    <span id="lbAccessoriesSwitch" runat="server"></span>
    <asp:CheckBox ID="cbAccessoriesSwitch" runat="server" />
    <asp:CustomValidator ID="cvSwitch" runat="server" Display="Dynamic" />
    <asp:Literal ID="ltImage" runat="server" />
    <asp:Image ID="imgImage" runat="server" />
    <asp:TextBox ID="txtImageName" runat="server" />
    <span id="lbStatus" runat="server"></span>
    <asp:DropDownList ID="ddlStatus" runat="server" />
    <asp:RequiredFieldValidator ID="reqStatus" runat="server" ControlToValidate="ddlStatus" Display="Dynamic" />
    <span id="liaaa" runat="server"></span>
    <span id="lbPosition" runat="server"></span>
    <asp:TextBox ID="txtPosition" runat="server" />
    <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" />
    <asp:Button ID="btnAddChild" runat="server" OnClick="btnAddChild_Click" />
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" />
    <asp:Button ID="btnReset" runat="server" CausesValidation="false" OnClick="btnReset_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
    <asp:Literal ID="ltCategoryProduct" runat="server" />
    <asp:TreeView ID="trvCategories" runat="server" OnSelectedNodeChanged="trvCategories_SelectedNodeChanged" />
    <asp:Literal ID="ltCategoryAccessories" runat="server" />
    <asp:TreeView ID="trvCategoriesAccesories" runat="server" OnSelectedNodeChanged="trvCategories_SelectedNodeChanged" />
    <asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
    </asp:Panel>
