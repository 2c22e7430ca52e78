<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.ProjecttypeAdmin" %>
<h2 id="TitleLabel" runat="server"></h2>
<div><span id="lblNumber" runat="server"></span> <asp:Label ID="txt_Nr" runat="server" /></div>
<div><span id="lblprojecttype" runat="server"></span> <asp:TextBox ID="txt_type" runat="server" /></div>
<div><span id="lblbusinessunit" runat="server"></span> <asp:DropDownList ID="ddl_business_unit_id" runat="server" /></div>
<asp:Label ID="lblError" runat="server" />
<asp:Button ID="butSave" runat="server" OnClick="Save_Click" />
<asp:Button ID="butDelete" runat="server" OnClick="Delete_Click" />
<asp:Button ID="butClear" runat="server" OnClick="Clear_Click" />
<asp:LinkButton ID="deleteLinkButton" runat="server" Visible="false" /><asp:Label ID="Label1" runat="server" />
<asp:DataGrid ID="TableGrid" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundColumn DataField="projecttype_id" />
        <asp:BoundColumn DataField="projecttype" />
        <asp:BoundColumn DataField="businessunit_id" />
        <asp:BoundColumn DataField="unitname" />
        <asp:ButtonColumn CommandName="Edit" ButtonType="LinkButton" Text="Bearbeiten" />
    </Columns>
</asp:DataGrid>
<asp:Panel ID="Question" runat="server" Visible="false">
    <p id="lblDeleteQuestion" runat="server"></p>
    <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
    <p id="P1" runat="server"></p>
    <asp:Button ID="butYesDelete" runat="server" Text="Ja" OnClick="YesDelete_Click" />
    <asp:Button ID="butNoDelete" runat="server" Text="Nein" OnClick="butNoDelete_Click" />
</asp:Panel>
