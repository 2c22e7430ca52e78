<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Download" %>
<asp:Label ID="lblMessage" runat="server" />
<asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
<asp:HiddenField ID="hfProductDownloadID" runat="server" />
<asp:HiddenField ID="hfDownloadID" runat="server" />
<ul id="ulInput" runat="server">
    <li><asp:Literal ID="ltDownloads" runat="server" /> <asp:DropDownList ID="ddlDownloads" runat="server" /></li>
    <li><asp:Literal ID="ltDownloadType" runat="server" /> <asp:DropDownList ID="ddlDownloadType" runat="server" /></li>
    <li><asp:Literal ID="ltName" runat="server" /> <asp:TextBox ID="txtName" runat="server" /></li>
    <li><asp:Literal ID="ltFile" runat="server" /> <asp:TextBox ID="txtFile" runat="server" /></li>
    <li><asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" /></li>
</ul>
<asp:GridView ID="gvDownloads" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvDownloads_RowDataBound" OnSelectedIndexChanging="gvDownloads_SelectedIndexChanging">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfID" runat="server" Value='<%# Eval("PROD_base_Product_Download_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="Name" />
        <asp:BoundField DataField="downloadTypeName" />
        <asp:BoundField DataField="file" />
    </Columns>
</asp:GridView>
