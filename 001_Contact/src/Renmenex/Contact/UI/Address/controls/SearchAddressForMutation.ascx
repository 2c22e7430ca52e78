<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.SearchAddressForMutation" %>
<div id="divSearchAddressForMutation" runat="server">
    <h3 id="SearchAddressForMutation_TitleLabel" runat="server"></h3>
    <asp:Label ID="laUsername" runat="server" /> <asp:TextBox ID="tbUsername" runat="server" /> <asp:ImageButton ID="imbUsername" runat="server" />
    <asp:Label ID="laSurname" runat="server" /> <asp:TextBox ID="tbSurname" runat="server" /> <asp:ImageButton ID="imbSurname" runat="server" />
    <asp:Label ID="laFirstname" runat="server" /> <asp:TextBox ID="tbFirstname" runat="server" /> <asp:ImageButton ID="imbFirstname" runat="server" />
    <asp:Label ID="laStreet" runat="server" /> <asp:TextBox ID="tbStreet" runat="server" /> <asp:ImageButton ID="imbStreet" runat="server" />
    <asp:Label ID="laPostalcode" runat="server" /> <asp:TextBox ID="tbPostalcode" runat="server" /> <asp:ImageButton ID="imbPostalcode" runat="server" />
    <asp:Label ID="laCity" runat="server" /> <asp:TextBox ID="tbCity" runat="server" /> <asp:ImageButton ID="imbCity" runat="server" />
    <asp:Label ID="laPhone" runat="server" /> <asp:TextBox ID="tbPhone" runat="server" /> <asp:ImageButton ID="imbPhone" runat="server" />
    <asp:Label ID="laEmail" runat="server" /> <asp:TextBox ID="tbEmail" runat="server" /> <asp:ImageButton ID="imbEmail" runat="server" />
    <asp:Button ID="btnSearch" runat="server" OnClick="btnSearch_Click" />
    <asp:Label ID="lblMsgInfo" runat="server" /> <asp:Label ID="lblMsgText" runat="server" />
</div>
<asp:Panel ID="SearchPanel" runat="server" Visible="false">
    <h3 id="SearchTitleLabel" runat="server"></h3>
    <asp:ImageButton ID="SearchCloseImageButton" runat="server" />
    <asp:Label ID="PeopleLabel" runat="server" />
    <asp:GridView ID="PeopleGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnRowDataBound="PeopleGrid_RowDataBound"
        OnPreRender="PeopleGrid_PreRender" OnSelectedIndexChanging="PeopleGrid_SelectedIndexChanging" OnPageIndexChanging="PeopleGrid_PageIndexChanging">
        <Columns>
            <asp:BoundField DataField="contact_id" /><asp:BoundField DataField="username" /><asp:BoundField DataField="surname" />
            <asp:BoundField DataField="firstname" /><asp:BoundField DataField="address_1" /><asp:BoundField DataField="postalcode" />
            <asp:BoundField DataField="city" /><asp:BoundField DataField="email" />
        </Columns>
    </asp:GridView>
    <asp:Button ID="SearchCancelButton" runat="server" OnClick="SearchCancelButton_Click" />
</asp:Panel>
