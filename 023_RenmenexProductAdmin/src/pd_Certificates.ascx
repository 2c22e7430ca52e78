<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Certificates" %>
<asp:Label ID="lblMessage" runat="server" />
<asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
<asp:Panel ID="pnFields" runat="server">
    <asp:HiddenField ID="hfProductCertificateID" runat="server" />
    <asp:TextBox ID="txtCertificateID" runat="server" style="display:none" />
    <ul id="ulInput" runat="server">
        <li><asp:Literal ID="ltImage" runat="server" /> <asp:LinkButton ID="lnkSelectCertificate" runat="server" CausesValidation="false" OnClick="lnkSelectCertificate_Click" />
            <asp:Image ID="imgImage" runat="server" />
            <asp:RequiredFieldValidator ID="rfvCertificateID" runat="server" ControlToValidate="txtCertificateID" Display="Dynamic" /></li>
        <li><asp:Literal ID="ltDescription" runat="server" /> <asp:TextBox ID="txtDescription" runat="server" ReadOnly="true" /></li>
        <li><asp:Literal ID="ltPosition" runat="server" /> <asp:TextBox ID="txtPosition" runat="server" />
            <asp:RangeValidator ID="ranPosition" runat="server" ControlToValidate="txtPosition" Type="Integer" MinimumValue="0" MaximumValue="99999" Display="Dynamic" /></li>
    </ul>
    <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
    <asp:Button ID="btnCancel" runat="server" CausesValidation="false" OnClick="btnCancel_Click" />
    <asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" />
</asp:Panel>
<asp:GridView ID="gvCertificates" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvCertificates_RowDataBound" OnSelectedIndexChanging="gvCertificates_SelectedIndexChanging">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_base_Product_Certificate_id" runat="server" Value='<%# Eval("PROD_base_Product_Certificate_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="certificateName" />
        <asp:TemplateField><ItemTemplate><asp:Image ID="imgDetail" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
<asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" />
    <asp:Literal ID="lblConfirmDeleteEntry" runat="server" />
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" CausesValidation="false" OnClick="btnComfirmDelete_Cancel_Click" />
</asp:Panel>
<asp:Panel ID="pnlSearchCertificate" runat="server" Visible="false">
    <asp:ImageButton ID="ImageButton1" runat="server" />
    <asp:Label ID="lblCertificateSearch" runat="server" />
    <asp:Literal ID="lblAddCertificate_FoundEntries" runat="server" />
    <asp:GridView ID="gvAddCertificate" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" OnRowDataBound="gvAddCertificate_RowDataBound" OnSelectedIndexChanging="gvAddCertificate_SelectedIndexChanging" OnPageIndexChanging="gvAddCertificate_PageIndexChanging">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hidCertificateID" runat="server" Value='<%# Eval("PROD_code_Certificate_id") %>' /><asp:HiddenField ID="hidCertificateName" runat="server" Value='<%# Eval("certificateName") %>' /><asp:HiddenField ID="hidImageName" runat="server" Value='<%# Eval("imageName") %>' /><asp:LinkButton ID="lnkChoose" runat="server" CommandName="Select" CausesValidation="false" Text='<%# Eval("PROD_code_Certificate_id") %>' /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="certificateName" />
            <asp:TemplateField><ItemTemplate><asp:Image ID="imgCertificate" runat="server" /></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:Button ID="btnSearchCertificateCancel" runat="server" CausesValidation="false" OnClick="btnSearchCertificateCancel_Click" />
</asp:Panel>
