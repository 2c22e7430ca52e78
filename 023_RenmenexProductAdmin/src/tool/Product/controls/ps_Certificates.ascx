<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.tool.Product.controls.ps_Certificates" %>
    <asp:HiddenField ID="hfCertificateID" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <asp:Literal ID="ltImage" runat="server" />
    <asp:Image ID="imgImage" runat="server" />
    <asp:RequiredFieldValidator ID="rfvImageName" runat="server" ControlToValidate="txtImageName" Display="Dynamic" />
    <asp:TextBox ID="txtImageName" runat="server" />
    <span id="lblCertificateName" runat="server"></span>
    <asp:TextBox ID="txtCertificateName" runat="server" />
    <asp:RequiredFieldValidator ID="rfvCertificateName" runat="server" ControlToValidate="txtCertificateName" Display="Dynamic" />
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
    <asp:GridView ID="gvCertificate" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvCertificate_RowDataBound" OnRowEditing="gvCertificate_RowEditing">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfPROD_code_Certificate_id" runat="server" Value='<%# Eval("PROD_code_Certificate_id") %>' /><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="position" />
            <asp:BoundField DataField="certificateName" />
            <asp:TemplateField><ItemTemplate><asp:Image ID="imgDetail" runat="server" /></ItemTemplate></asp:TemplateField>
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
