<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.TopicAdminMultiLang" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="TabBar.ascx" %>
<%@ Register TagPrefix="mt" Namespace="Renmenex.MultiText" Assembly="Renmenex.MultiText" %>
<h1 id="TitleLabel" runat="server"></h1>
<uc:TabBar ID="TabBar1" runat="server" />
<asp:ValidationSummary ID="summary" runat="server" />
<h2 id="TitlePartLabel" runat="server"></h2>
<ul>
    <li><span id="lblNumber" runat="server"></span> <span id="txt_Nr" runat="server"></span></li>
    <li><span id="lblNotation" runat="server"></span> <asp:TextBox ID="txt_name" runat="server" /></li>
    <li><span id="lblStatus" runat="server"></span> <asp:DropDownList ID="ddl_status" runat="server" /></li>
    <li><span id="lblParentID" runat="server"></span> <asp:DropDownList ID="ddlParentID" runat="server" /></li>
    <li id="SenderLI" runat="server"><span id="SMSSenderLabel" runat="server"></span> <asp:CheckBox ID="smssenderbox" runat="server" /></li>
    <li id="RecipientLI" runat="server"><span id="SMSRecipientLabel" runat="server"></span> <asp:CheckBox ID="smsrecipientbox" runat="server" /></li>
    <li id="CodeLI" runat="server"><span id="SMSCodeLabel" runat="server"></span> <asp:TextBox ID="smscodebox" runat="server" MaxLength="4" />
        <asp:RangeValidator ID="codevalidator" runat="server" ControlToValidate="smscodebox" Type="Integer" MinimumValue="0" MaximumValue="9999" /></li>
    <li><span id="lblIndLanguage" runat="server"></span> <asp:CheckBox ID="chkIndLanguage" runat="server" /></li>
    <li><span id="lblPosition" runat="server"></span> <asp:TextBox ID="txtPosition" runat="server" /></li>
    <li id="liShowText" runat="server"><span id="lblShowText" runat="server"></span> <asp:CheckBox ID="chkShowText" runat="server" /></li>
</ul>
<span id="lblError" runat="server"></span>
<asp:Literal ID="lblCategoryLang" runat="server" /> <asp:CheckBoxList ID="chkListLanguages" runat="server" />
<asp:Panel ID="pnlWysiwyg" runat="server"><span id="lblText" runat="server"></span> <mt:FreeTextBox ID="FreeTextBox1" runat="server" /></asp:Panel>
<asp:Button ID="butSave" runat="server" OnClick="Save_Click" />
<asp:Button ID="butDelete" runat="server" OnClick="Delete_Click" />
<asp:Button ID="butClear" runat="server" OnClick="Clear_Click" />
<asp:DataGrid ID="TableGrid" runat="server" AutoGenerateColumns="false" OnItemDataBound="TableGrid_ItemDataBound">
    <Columns>
        <asp:EditCommandColumn EditText="&gt;" />
        <asp:BoundColumn DataField="ID" /><asp:BoundColumn DataField="name" /><asp:BoundColumn DataField="individualLanguage" />
        <asp:BoundColumn DataField="languages" /><asp:BoundColumn DataField="status" />
        <asp:BoundColumn DataField="parent_topics_id" /><asp:BoundColumn DataField="CatTopicID" /><asp:BoundColumn DataField="parent" />
        <asp:TemplateColumn><ItemTemplate><asp:Literal ID="SenderLiteral" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Literal ID="RecipientLiteral" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Literal ID="CodeLiteral" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="category" /><asp:BoundColumn DataField="showtext" /><asp:BoundColumn DataField="position" />
    </Columns>
</asp:DataGrid>
<asp:Panel ID="Question" runat="server">
    <h2 id="DeleteTitleLabel" runat="server"></h2>
    <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
    <span id="lblDeleteQuestion" runat="server"></span>
    <asp:Button ID="butYesDelete" runat="server" OnClick="YesDelete_Click" />
    <asp:Button ID="butNoDelete" runat="server" OnClick="butNoDelete_Click" />
</asp:Panel>
