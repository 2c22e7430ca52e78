<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Specifications" %>
    <asp:Label ID="lblMessage" runat="server" />
    <asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
    <asp:Panel ID="pnFields" runat="server">
        <asp:HiddenField ID="hfProductSpecificationID" runat="server" />
        <ul id="ulInput" runat="server">
            <li><asp:Literal ID="ltType" runat="server" /> <asp:TextBox ID="txtType" runat="server" /> <asp:HiddenField ID="hfTypeID" runat="server" />
                <asp:Button ID="btnChangeType" runat="server" CausesValidation="false" OnClick="btnChangeType_Click" />
                <asp:RequiredFieldValidator ID="rfvType" runat="server" ControlToValidate="txtType" Display="Dynamic" /></li>
            <li><asp:Literal ID="ltSpecification" runat="server" /> <asp:TextBox ID="txtSpecification" runat="server" /> <asp:HiddenField ID="hfSpecificationID" runat="server" />
                <asp:RequiredFieldValidator ID="rfvSpecification" runat="server" ControlToValidate="txtSpecification" Display="Dynamic" /></li>
            <li><asp:Literal ID="ltPosition" runat="server" /> <asp:TextBox ID="txtPosition" runat="server" />
                <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" /></li>
        </ul>
        <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
        <asp:Button ID="btnCancel" runat="server" CausesValidation="false" OnClick="btnCancel_Click" />
        <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
    </asp:Panel>
    <asp:GridView ID="gvSpecification" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvSpecification_RowDataBound" OnSelectedIndexChanging="gvSpecification_SelectedIndexChanging">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfID" runat="server" Value='<%# Eval("PROD_base_Product_Specification_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="specificationTypeName" />
            <asp:BoundField DataField="specificationName" />
        </Columns>
    </asp:GridView>
    <asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
    </asp:Panel>
    <script type="text/javascript">
        var spectypes, specs;
        <asp:Literal ID="ltSpecTypeData" runat="server" />
        <asp:Literal ID="ltSpecData" runat="server" />
    </script>
