<%@ Control Language="C#" AutoEventWireup="true" Inherits="ActivityOverview" %>
<h3><a id="TitleLink" runat="server"></a> <asp:ImageButton ID="NewImageButton" runat="server" AlternateText="Neu" OnClick="NewImageButton_Click" CausesValidation="false" /></h3>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:GridView ID="ActivityGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
    OnRowDataBound="ActivityGrid_RowDataBound" OnRowEditing="ActivityGrid_RowEditing" OnRowCancelingEdit="ActivityGrid_RowCancelingEdit"
    OnRowDeleting="ActivityGrid_RowDeleting" OnRowUpdating="ActivityGrid_RowUpdating" OnRowCommand="ActivityGrid_RowCommand"
    OnPageIndexChanging="ActivityGrid_PageIndexChanging">
    <Columns>
        <asp:TemplateField>
            <ItemTemplate><%# Eval("ActivityDateString") %> <%# Eval("ActivityStatus") %></ItemTemplate>
            <EditItemTemplate>
                <asp:TextBox ID="DateTextBox" runat="server" Text='<%# Eval("ActivityDateString") %>' />
                <asp:RangeValidator ID="DateValidator" runat="server" ControlToValidate="DateTextBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" EnableClientScript="false" />
                <div id="CalendarPanel" runat="server"><asp:Panel ID="DatumPanel" runat="server" Visible="false">
                    <asp:Calendar ID="calender" runat="server" OnSelectionChanged="calender_SelectionChanged" OnVisibleMonthChanged="calender_VisibleMonthChanged" /></asp:Panel></div>
                <asp:DropDownList ID="ActivityStatusDropDown" runat="server" />
            </EditItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <ItemTemplate><%# Eval("Notice") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="NoticeTextBox" runat="server" TextMode="MultiLine" Text='<%# Eval("Notice") %>' /></EditItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <ItemTemplate><%# Eval("ContactName") %> / <%# Eval("UserName") %></ItemTemplate>
            <EditItemTemplate><asp:DropDownList ID="EmployeeDropDown" runat="server" /> <asp:DropDownList ID="ResposibleDropDown" runat="server" /></EditItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <ItemTemplate><%# Eval("ActivityType") %> / <%# Eval("ProjectType") %></ItemTemplate>
            <EditItemTemplate><asp:DropDownList ID="ActivityTypeDropDown" runat="server" /> <asp:DropDownList ID="ProjectTypeDropDown" runat="server" /></EditItemTemplate>
        </asp:TemplateField>
        <asp:BoundField DataField="BusinessUnit" ReadOnly="true" />
        <asp:BoundField DataField="ActivityID" ReadOnly="true" Visible="false" />
        <asp:TemplateField>
            <ItemTemplate><asp:LinkButton ID="EditButton" runat="server" CommandName="Edit" Text="Bearbeiten" CausesValidation="false" />
                <asp:LinkButton ID="DeleteButton" runat="server" CommandName="Delete" Text="Löschen" CausesValidation="false" /></ItemTemplate>
            <EditItemTemplate><asp:Button ID="UpdateButton" runat="server" CommandName="Update" Text="Speichern" />
                <asp:Button ID="FollowUpButton" runat="server" CommandName="Nachfassen" Text='<%# FollowUpText %>' />
                <asp:Button ID="CancelButton" runat="server" CommandName="Cancel" Text="Abbrechen" CausesValidation="false" /></EditItemTemplate>
        </asp:TemplateField>
    </Columns>
</asp:GridView>
<div id="DeletePanel" runat="server" visible="false">
    <span id="DeleteTitleLabel" runat="server"></span> <asp:ImageButton ID="DeleteCloseImageButton" runat="server" CausesValidation="false" />
    <span id="DeleteTextLabel" runat="server"></span> <asp:TextBox ID="DeleteItemTextBox" runat="server" Visible="false" />
    <asp:Button ID="DeleteDeleteButton" runat="server" Text="Löschen" OnClick="DeleteDeleteButton_Click" CausesValidation="false" />
    <asp:Button ID="DeleteCancelButton" runat="server" Text="Abbrechen" OnClick="DeleteCancelButton_Click" CausesValidation="false" />
</div>
