<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_BasicTechData" %>
<asp:Panel ID="pnSearchResult" runat="server" Visible="false">
    <h3 id="ltSearchTitleLabel" runat="server"></h3>
    <span id="ltSearchResult" runat="server"></span>
    <asp:ImageButton ID="imbSearchClose" runat="server" />
    <asp:GridView ID="gvProducts" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="20" OnSelectedIndexChanged="gvProducts_SelectedIndexChanged" OnRowDataBound="gvProducts_RowDataBound" OnPageIndexChanging="gvProducts_PageIndexChanging" OnSorting="gvProducts_Sorting">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_base_product_id" runat="server" Value='<%# Eval("PROD_base_Product_id") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortproduct_nr" runat="server" CommandName="Sort" CommandArgument="product_nr" /></HeaderTemplate><ItemTemplate><%# Eval("product_nr") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortproduct_name" runat="server" CommandName="Sort" CommandArgument="product_name" /></HeaderTemplate><ItemTemplate><%# Eval("product_name") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSortdescription" runat="server" CommandName="Sort" CommandArgument="description" /></HeaderTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:Button ID="btnSearchCancel" runat="server" CausesValidation="false" OnClick="btnSearchCancel_Click" />
</asp:Panel>
<asp:Label ID="lbMessage" runat="server" />
<h2 id="ltBasicTechTitle" runat="server"></h2>
<asp:Literal ID="ltProductId" runat="server" /> <asp:TextBox ID="txtProductID" runat="server" ReadOnly="true" /><br />
<asp:Literal ID="ltActive" runat="server" /> <asp:CheckBox ID="cbActive" runat="server" />
<asp:Literal ID="ltProduct" runat="server" /> <asp:CheckBox ID="cbProduct" runat="server" />
<asp:Literal ID="ltAccessories" runat="server" /> <asp:CheckBox ID="cbAccessories" runat="server" /><br />
<asp:Literal ID="ltProductNumber" runat="server" /> <asp:TextBox ID="txtProductNr" runat="server" />
<asp:ImageButton ID="btnSearchProductNr" runat="server" CausesValidation="false" AlternateText="Search" OnClick="btnSearchProductNr_Click" />
<asp:RequiredFieldValidator ID="reqProductNr" runat="server" ControlToValidate="txtProductNr" Display="Dynamic" /><br />
<asp:Literal ID="ltProductName" runat="server" /> <asp:TextBox ID="txtProductName" runat="server" />
<asp:ImageButton ID="btnSearchProductName" runat="server" CausesValidation="false" AlternateText="Search" OnClick="btnSearchProductName_Click" /><br />
<asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
<asp:Button ID="btnCancel" runat="server" CausesValidation="false" OnClick="btnCancel_Click" />
<asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
<asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
</asp:Panel>
