<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.standard" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>standard</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <h2 id="TitlePartLabel" runat="server"></h2>
        <ul>
            <li><span id="lblNumber" runat="server"></span> <asp:TextBox ID="txt_Nr" runat="server" /></li>
            <li><span id="lblNotation" runat="server"></span> <asp:TextBox ID="txt_name" runat="server" /></li>
            <li><span id="lblLanguage" runat="server"></span> <asp:DropDownList ID="ddl_fk_language_id" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_fk_language_id_SelectedIndexChanged" /></li>
            <li><span id="lblStatus" runat="server"></span> <asp:DropDownList ID="ddl_status" runat="server" /></li>
        </ul>
        <span id="lblError" runat="server"></span>
        <asp:Button ID="butSave" runat="server" OnClick="Save_Click" />
        <asp:Button ID="butDelete" runat="server" OnClick="Delete_Click" />
        <asp:Button ID="butClear" runat="server" OnClick="Clear_Click" />
        <asp:DataGrid ID="TableGrid" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:EditCommandColumn EditText="&gt;" /><asp:BoundColumn DataField="ID" /><asp:BoundColumn DataField="name" /><asp:BoundColumn DataField="status" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel ID="Question" runat="server">
            <h2 id="DeleteTitleLabel" runat="server"></h2>
            <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
            <span id="lblDeleteQuestion" runat="server"></span>
            <asp:Button ID="butYesDelete" runat="server" OnClick="YesDelete_Click" />
            <asp:Button ID="butNoDelete" runat="server" OnClick="butNoDelete_Click" />
        </asp:Panel>
    </form>
</body>
</html>
