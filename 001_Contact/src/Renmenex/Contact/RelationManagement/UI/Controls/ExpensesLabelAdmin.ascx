<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.ExpensesLabelAdmin" %>
<h2 id="TitleLabel" runat="server"></h2>
<div><span id="lbl_language" runat="server"></span> <asp:DropDownList ID="ddl_fk_language_id" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_fk_language_id_SelectedIndexChanged" /></div>
<div><span id="lbl_expenses1" runat="server"></span> <asp:TextBox ID="txt_expenses1" runat="server" /></div>
<div><span id="lbl_expenses2" runat="server"></span> <asp:TextBox ID="txt_expenses2" runat="server" /></div>
<div><span id="lbl_expenses3" runat="server"></span> <asp:TextBox ID="txt_expenses3" runat="server" /></div>
<asp:Label ID="lblError" runat="server" /><asp:Label ID="Label1" runat="server" />
<asp:Button ID="butSave" runat="server" OnClick="Save_Click" />
<asp:Button ID="butCancel" runat="server" OnClick="Cancel_Click" />
