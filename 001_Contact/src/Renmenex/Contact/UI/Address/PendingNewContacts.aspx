<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.PendingNewContacts" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="CategoriesV3" Src="controls/CategoriesV3.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>PendingNewContacts</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="BarWithTabs" runat="server" />
        <asp:Label ID="LabelError" runat="server" />
        <asp:Label ID="LabelMessage" runat="server" />
        <asp:Label ID="LblStepIndicator" runat="server" />
        <asp:GridView ID="GridViewNewContactsToApprove" runat="server" AutoGenerateColumns="false" DataSourceID="ObjectDSPendingNewContacts"
            DataKeyNames="_CUB_log_NL_CONTACT_id" OnSelectedIndexChanged="GridViewNewContactsToApprove_SelectedIndexChanged"
            OnRowDataBound="GridViewNewContactsToApprove_RowDataBound">
            <Columns>
                <asp:CommandField ShowSelectButton="true" />
                <asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="email" />
                <asp:BoundField DataField="phone" /><asp:BoundField DataField="city" /><asp:BoundField DataField="created" />
            </Columns>
            <EmptyDataTemplate><asp:Label ID="NoChangesToApproveLabel" runat="server" /></EmptyDataTemplate>
        </asp:GridView>
        <asp:ObjectDataSource ID="ObjectDSPendingNewContacts" runat="server" TypeName="Renmenex.Contact.Contact"
            SelectMethod="GetNewUnapprovedContactsFromHistory" />
        <asp:Panel ID="ComparisionTable" runat="server" Visible="false">
            <asp:Literal ID="LblPropertyName" runat="server" /> <asp:Literal ID="LblRequestedChange" runat="server" />
            <asp:Literal ID="LblValueToUse" runat="server" />
            <asp:Repeater ID="RepeaterComparisionValues" runat="server" OnItemDataBound="RepeaterComparisionValues_ItemDataBound">
                <ItemTemplate>
                    <div>
                        <asp:HiddenField ID="ItemIdentifier" runat="server" />
                        <asp:Label ID="Label" runat="server" />
                        <asp:Label ID="LabelForChangeRequestValue" runat="server" /><asp:CheckBox ID="CheckboxForChangeRequestValue" runat="server" Visible="false" Enabled="false" />
                        <asp:TextBox ID="TextBoxInComparisionValues" runat="server" Visible="false" />
                        <asp:CheckBox ID="CheckBoxInComparisionValues" runat="server" Visible="false" />
                        <asp:DropDownList ID="DropDownListInComparisionValues" runat="server" Visible="false" />
                    </div>
                </ItemTemplate>
            </asp:Repeater>
            <asp:Button ID="btnContinueWithTheNextStep" runat="server" OnClick="btnContinueWithTheNextStep_Click" />
            <asp:Button ID="btnDeny" runat="server" OnClick="btnDeny_Click" />
            <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" />
        </asp:Panel>
        <asp:Panel ID="CategoriesCheckPanel" runat="server" Visible="false">
            <asp:Literal ID="LblRequestedChangeCategories" runat="server" /> <uc:CategoriesV3 ID="CategoriesInRequest" runat="server" />
            <asp:Literal ID="LblValueToUseCategories" runat="server" /> <uc:CategoriesV3 ID="CategoriesToApply" runat="server" />
            <asp:Button ID="btnAcceptCategories" runat="server" OnClick="btnAcceptCategories_Click" />
            <asp:Button ID="btnGoBackToCompareContact" runat="server" OnClick="btnGoBackToCompareContact_Click" />
            <asp:Button ID="btnCancelCategories" runat="server" />
        </asp:Panel>
    </form>
</body>
</html>
