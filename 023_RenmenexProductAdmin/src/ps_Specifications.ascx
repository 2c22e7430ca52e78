<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.ps_Specifications" %>
    <asp:HiddenField ID="hfSpecificationID" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <span id="lblType" runat="server"></span>
    <asp:DropDownList ID="ddlType" runat="server" />
    <asp:RequiredFieldValidator ID="rfvType" runat="server" ControlToValidate="ddlType" Display="Dynamic" />
    <span id="lblSpecificationName" runat="server"></span>
    <asp:TextBox ID="txtSpecificationName" runat="server" />
    <asp:RequiredFieldValidator ID="rfvSpecificationName" runat="server" ControlToValidate="txtSpecificationName" Display="Dynamic" />
    <span id="lblStatus" runat="server"></span>
    <asp:DropDownList ID="ddlStatus" runat="server" />
    <asp:RequiredFieldValidator ID="rfvStatus" runat="server" ControlToValidate="ddlStatus" Display="Dynamic" />
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" />
    <asp:Button ID="btnReset" runat="server" CausesValidation="false" OnClick="btnReset_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
    <asp:GridView ID="gvSpecification" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvSpecification_RowDataBound" OnRowEditing="gvSpecification_RowEditing">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_code_Specification_id" runat="server" Value='<%# Eval("PROD_code_Specification_id") %>' /><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="PROD_code_Specification_id" />
            <asp:BoundField DataField="specificationTypeName" />
            <asp:BoundField DataField="specificationName" />
            <asp:BoundField DataField="active" />
        </Columns>
    </asp:GridView>
    <asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
    </asp:Panel>
