<%@ Control Language="C#" AutoEventWireup="true" Inherits="Activity_infocontrols_ProductInfo" %>
<%@ Register TagPrefix="uc" TagName="OrderProducts" Src="OrderProducts.ascx" %>
<div id="ContainerDiv" runat="server">
<h3><a id="TitleLink" runat="server"></a></h3>
<asp:GridView ID="ProductGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnRowDataBound="ProductGrid_RowDataBound"
    OnRowEditing="ProductGrid_RowEditing" OnRowCancelingEdit="ProductGrid_RowCancelingEdit" OnRowUpdating="ProductGrid_RowUpdating"
    OnSelectedIndexChanged="ProductGrid_SelectedIndexChanged" OnPageIndexChanging="ProductGrid_PageIndexChanging" OnRowDeleting="ProductGrid_RowDeleting">
    <Columns>
        <asp:BoundField DataField="Nr" ReadOnly="true" />
        <asp:TemplateField><ItemTemplate><%# Eval("Quantity") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="QuantityTextBox" runat="server" Text='<%# Eval("Quantity") %>' /></EditItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><%# Eval("Description1") %> <asp:Image ID="CommentImage" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField>
            <ItemTemplate><%# Eval("Serial") %> <%# Eval("Licence") %> <%# Eval("Comment") %></ItemTemplate>
            <EditItemTemplate><asp:Label ID="ProductSerialLabel" runat="server" /> <asp:TextBox ID="ProductSerialTextBox" runat="server" />
                <asp:Label ID="ProductLicenceLabel" runat="server" /> <asp:TextBox ID="ProductLicenceTextBox" runat="server" />
                <asp:Label ID="ProductCommentLabel" runat="server" /> <asp:TextBox ID="ProductCommentTextBox" runat="server" />
                <asp:Label ID="ProductAttribute2Label" runat="server" /> <asp:TextBox ID="ProductAttribute2TextBox" runat="server" />
                <asp:Label ID="ProductAttribute3Label" runat="server" /> <asp:TextBox ID="ProductAttribute3TextBox" runat="server" /></EditItemTemplate>
        </asp:TemplateField>
        <asp:BoundField ReadOnly="true" />
        <asp:BoundField DataField="Price" ReadOnly="true" />
        <asp:CommandField ShowEditButton="true" ShowDeleteButton="true" ShowSelectButton="true" />
    </Columns>
</asp:GridView>
<div id="DeletePanel" runat="server" visible="false">
    <span id="DeleteTitleLabel" runat="server"></span> <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
    <span id="DeleteTextLabel" runat="server"></span>
    <input type="hidden" id="productid" runat="server" /><input type="hidden" id="orderid" runat="server" />
    <asp:Button ID="DeleteDeleteButton" runat="server" Text="Löschen" OnClick="DeleteDeleteButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" Text="Abbrechen" OnClick="DeleteCancelButton_Click" />
</div>
<uc:OrderProducts ID="OrderProducts1" runat="server" />
</div>
