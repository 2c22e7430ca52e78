<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Images" %>
<asp:Label ID="lblMessage" runat="server" />
<asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
<asp:Panel ID="pnFields" runat="server">
    <asp:TextBox ID="txtProductImageID" runat="server" style="display:none" />
    <ul id="ulInput" runat="server">
        <li><asp:Literal ID="ltImage" runat="server" /> <asp:Image ID="imgImage" runat="server" />
            <asp:TextBox ID="txtImageName" runat="server" />
            <asp:RequiredFieldValidator ID="rfvProductImageID" runat="server" ControlToValidate="txtImageName" Display="Dynamic" />
            <asp:Button ID="btnRefresh" runat="server" CausesValidation="false" OnClick="btnRefresh_Click" /></li>
        <li><asp:Literal ID="ltDescription" runat="server" /> <asp:TextBox ID="txtDescription" runat="server" /></li>
        <li><asp:Literal ID="ltLanguage" runat="server" /> <asp:DropDownList ID="ddlLanguage" runat="server" /></li>
        <li><asp:Literal ID="ltPosition" runat="server" /> <asp:TextBox ID="txtPosition" runat="server" />
            <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" /></li>
    </ul>
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnCancel" runat="server" CausesValidation="false" OnClick="btnCancel_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
</asp:Panel>
<asp:GridView ID="gvImages" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvImages_RowDataBound" OnSelectedIndexChanging="gvImages_SelectedIndexChanging">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfID" runat="server" Value='<%# Eval("PROD_base_Product_Image_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:Image ID="imgDetail" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="Description" />
        <asp:BoundField DataField="ImageName" />
    </Columns>
</asp:GridView>
<asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
</asp:Panel>
