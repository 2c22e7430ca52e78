<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.ps_SpecificationType" %>
    <asp:HiddenField ID="hfSpecificationTypeID" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <span id="lblTypeName" runat="server"></span>
    <asp:TextBox ID="txtTypeName" runat="server" />
    <asp:RequiredFieldValidator ID="rfvTypeName" runat="server" ControlToValidate="txtTypeName" Display="Dynamic" />
    <span id="lblStatus" runat="server"></span>
    <asp:DropDownList ID="ddlStatus" runat="server" />
    <asp:RequiredFieldValidator ID="rfvStatus" runat="server" ControlToValidate="ddlStatus" Display="Dynamic" />
    <span id="lblPosition" runat="server"></span>
    <asp:TextBox ID="txtPosition" runat="server" />
    <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" />
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" />
    <asp:Button ID="btnReset" runat="server" CausesValidation="false" OnClick="btnReset_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
    <asp:GridView ID="gvSpecificationType" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvSpecificationType_RowDataBound" OnRowEditing="gvSpecificationType_RowEditing">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_code_Specification_Type_id" runat="server" Value='<%# Eval("PROD_code_Specification_Type_id") %>' /><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="position" />
            <asp:BoundField DataField="specificationTypeName" />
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
