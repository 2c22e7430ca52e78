<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Accessories" %>
<asp:Label ID="lblMessage" runat="server" />
<asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
<asp:Panel ID="pnFields" runat="server">
    <asp:HiddenField ID="hfProductAccessoriesID" runat="server" />
    <ul id="ulInput" runat="server">
        <li><asp:Literal ID="ltCategory" runat="server" />
            <asp:TreeView ID="treeCategory" runat="server" OnSelectedNodeChanged="treeCategory_SelectedNodeChanged" OnTreeNodePopulate="treeCategory_TreeNodePopulate" />
            <asp:HiddenField ID="hfCategoryID" runat="server" /></li>
        <li><asp:Literal ID="ltAccessoriesNr" runat="server" /> <asp:TextBox ID="txtAccessoriesNr" runat="server" />
            <asp:ImageButton ID="btnSearchAccessoriesNr" runat="server" CausesValidation="false" AlternateText="Search" OnClick="btnSearchAccessories_Click" /></li>
        <li><asp:Literal ID="ltAccessoriesName" runat="server" /> <asp:TextBox ID="txtAccessoriesName" runat="server" />
            <asp:ImageButton ID="btnSearchAccessoriesName" runat="server" CausesValidation="false" AlternateText="Search" OnClick="btnSearchAccessories_Click" />
            <asp:TextBox ID="hfAccessoriesID" runat="server" style="display:none" />
            <asp:RequiredFieldValidator ID="rfvAccessoriesName" runat="server" ControlToValidate="txtAccessoriesName" Display="Dynamic" /></li>
        <li><asp:Literal ID="ltPosition" runat="server" /> <asp:TextBox ID="txtPosition" runat="server" />
            <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" /></li>
    </ul>
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnCancel" runat="server" CausesValidation="false" OnClick="btnCancel_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
</asp:Panel>
<asp:GridView ID="gvAccessories" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvAccessories_RowDataBound" OnSelectedIndexChanging="gvAccessories_SelectedIndexChanging">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfID" runat="server" Value='<%# Eval("PROD_base_Product_Accessories_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="categoryName" />
        <asp:BoundField DataField="accessories_name" />
    </Columns>
</asp:GridView>
<asp:Panel ID="pnSearchResult" runat="server" Visible="false">
    <h3 id="ltSearchTitleLabel" runat="server"></h3>
    <span id="ltSearchResult" runat="server"></span>
    <asp:ImageButton ID="imbSearchClose" runat="server" CausesValidation="false" />
    <asp:GridView ID="gvSearchAccessories" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="20" OnSelectedIndexChanged="gvSearchAccessories_SelectedIndexChanged" OnRowDataBound="gvSearchAccessories_RowDataBound" OnPageIndexChanging="gvSearchAccessories_PageIndexChanging" OnSorting="gvSearchAccessories_Sorting">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_base_product_id" runat="server" Value='<%# Eval("PROD_base_Product_id") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortproduct_nr" runat="server" CommandName="Sort" CommandArgument="product_nr" /></HeaderTemplate><ItemTemplate><%# Eval("product_nr") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortproduct_name" runat="server" CommandName="Sort" CommandArgument="product_name" /></HeaderTemplate><ItemTemplate><%# Eval("product_name") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortdescription" runat="server" CommandName="Sort" CommandArgument="description" /></HeaderTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:Button ID="btnSearchCancel" runat="server" CausesValidation="false" OnClick="btnSearchCancel_Click" />
</asp:Panel>
<asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
</asp:Panel>
