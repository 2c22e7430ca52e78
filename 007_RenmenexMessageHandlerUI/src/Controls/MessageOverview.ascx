<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.MessageHandler.UI.Controls.MessageOverview" %>
<div>
    <asp:Label ID="SubjectLabel" runat="server" /> <asp:DropDownList ID="SubjectDropDown" runat="server" />
    <asp:Label ID="StatusLabel" runat="server" /> <asp:DropDownList ID="StatusDropDown" runat="server" />
    <asp:Label ID="SenderLabel" runat="server" /> <asp:TextBox ID="SenderTextBox" runat="server" />
    <asp:Label ID="CreatedFromLabel" runat="server" /> <asp:TextBox ID="CreatedFromTextBox" runat="server" />
    <asp:CustomValidator ID="cusvDateFrom" runat="server" ControlToValidate="CreatedFromTextBox" />
    <asp:Label ID="CreatedToLabel" runat="server" /> <asp:TextBox ID="CreatedToTextBox" runat="server" />
    <asp:CustomValidator ID="cusvDateTo" runat="server" ControlToValidate="CreatedToTextBox" />
    <asp:Button ID="SearchButton" runat="server" OnClick="SearchButton_Click" />
</div>
<div id="GridRowInfo" runat="server"></div>
<asp:GridView ID="MessageGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true"
    OnRowDataBound="MessageGrid_RowDataBound" OnPageIndexChanging="MessageGrid_PageIndexChanging"
    OnSorting="MessageGrid_Sorting" OnRowCreated="OnRowCreated" OnRowEditing="MessageGrid_RowEditing">
    <Columns>
        <asp:ButtonField CommandName="Edit" Text="&raquo;" />
        <asp:BoundField DataField="Sender" HeaderText="Sender" SortExpression="0 sender" />
        <asp:BoundField DataField="Subject" HeaderText="Subject" SortExpression="1 subject" />
        <asp:BoundField DataField="Language" HeaderText="Language" SortExpression="2 language" />
        <asp:BoundField DataField="Created" HeaderText="Created" SortExpression="3 created" />
        <asp:BoundField DataField="Status" HeaderText="Status" SortExpression="4 status" />
    </Columns>
</asp:GridView>
<asp:Panel ID="MessagePanel" runat="server">
    <h2 id="MessageTitleLabel" runat="server"></h2>
    <asp:LinkButton ID="CloseLinkButton" runat="server" Text="x" OnClick="CloseLinkButton_Click" />
    <asp:LinkButton ID="DeleteLink" runat="server" OnClick="DeleteLink_Click" />
    <a id="ContactsLink" runat="server"></a>
    <div><span id="MailCreatedLabel" runat="server"></span> <span id="MailCreatedContent" runat="server"></span></div>
    <div><span id="MailSenderLabel" runat="server"></span> <span id="MailSenderContent" runat="server"></span></div>
    <div><span id="MailRecipientLabel" runat="server"></span> <span id="MailRecipientContent" runat="server"></span></div>
    <div><span id="MailSubjectLabel" runat="server"></span> <span id="MailSubjectContent" runat="server"></span></div>
    <asp:LinkButton ID="DetailLink" runat="server" CssClass="ExpandButton" OnClick="DetailLink_Click" />
    <asp:Panel ID="DetailPanel" runat="server">
        <div><span id="ModifiedLabel" runat="server"></span> <span id="ModifiedContent" runat="server"></span></div>
        <div><span id="IPLabel" runat="server"></span> <span id="IPContent" runat="server"></span></div>
        <div><span id="FromURLLabel" runat="server"></span> <span id="FromURLContent" runat="server"></span></div>
        <div><span id="ToURLLabel" runat="server"></span> <span id="ToURLContent" runat="server"></span></div>
    </asp:Panel>
    <textarea id="BodyArea" runat="server" rows="20" cols="80"></textarea>
    <iframe id="BodyIFrame" runat="server"></iframe>
</asp:Panel>
<asp:Panel ID="DeletePanel" runat="server">
    <h2 id="DeleteTitle" runat="server"></h2>
    <p id="DeleteText" runat="server"></p>
    <asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" />
    <asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" />
</asp:Panel>
