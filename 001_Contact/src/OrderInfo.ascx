<%@ Control Language="C#" AutoEventWireup="true" Inherits="Activity_infocontrols_OrderInfo" %>
<%@ Register TagPrefix="uc" TagName="OrderProducts" Src="OrderProducts.ascx" %>
<h3><span id="TitleLabel" runat="server"></span> <asp:ImageButton ID="NewImageButton" runat="server" AlternateText="Neu" OnClick="NewImageButton_Click" /></h3>
<asp:GridView ID="OrderGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="OrderGrid_RowDataBound" OnSelectedIndexChanged="OrderGrid_SelectedIndexChanged">
    <Columns>
        <asp:BoundField DataField="OrderNr" />
        <asp:BoundField DataField="OrderID" />
        <asp:TemplateField />
        <asp:TemplateField />
        <asp:CommandField ShowSelectButton="true" SelectText="&gt;" />
    </Columns>
</asp:GridView>
<uc:OrderProducts ID="OrderProducts1" runat="server" />
