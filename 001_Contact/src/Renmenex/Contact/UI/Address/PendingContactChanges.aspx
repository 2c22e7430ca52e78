<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.PendingContactChanges" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="CategoriesV3" Src="controls/CategoriesV3.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>PendingContactChanges</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="BarWithTabs" runat="server" />
        <asp:Label ID="LabelError" runat="server" />
        <asp:Label ID="LabelMessage" runat="server" />
        <asp:Label ID="LblStepIndicator" runat="server" />
        <asp:GridView ID="GridViewContactsWithPendingChanges" runat="server" AutoGenerateColumns="false" DataSourceID="ObjectDSContactsWithPendingChanges"
            DataKeyNames="fk_contact_id,_CUB_log_NL_CONTACT_id" OnSelectedIndexChanged="GridViewContactsWithPendingChanges_SelectedIndexChanged"
            OnRowDataBound="GridViewContactsWithPendingChanges_RowDataBound">
            <Columns>
                <asp:CommandField ShowSelectButton="true" />
                <asp:BoundField DataField="fk_contact_id" /><asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" />
                <asp:BoundField DataField="email" /><asp:BoundField DataField="phone" /><asp:BoundField DataField="created" />
            </Columns>
            <EmptyDataTemplate><asp:Label ID="NoChangesToApproveLabel" runat="server" /></EmptyDataTemplate>
        </asp:GridView>
        <asp:ObjectDataSource ID="ObjectDSContactsWithPendingChanges" runat="server" TypeName="Renmenex.Contact.Contact"
            SelectMethod="GetLatestHistoryEntriesThatUseChangeApproval" />
        <asp:Panel ID="ComparisonTable" runat="server" Visible="false">
            <asp:Literal ID="LblPropertyName" runat="server" /> <asp:Literal ID="LblActiveContact" runat="server" />
            <asp:Literal ID="LblRequestedChange" runat="server" /> <asp:Literal ID="LblValueToUse" runat="server" />
            <asp:CheckBox ID="NotUseEmptyFields" runat="server" AutoPostBack="true" Checked="true" OnCheckedChanged="NotUseEmptyFields_CheckedChanged" />
            <asp:Literal ID="LblNotUseEmptyFields" runat="server" />
            <asp:Repeater ID="RepeaterComparisonValues" runat="server" OnItemDataBound="RepeaterComparisonValues_ItemDataBound">
                <ItemTemplate>
                    <div>
                        <asp:HiddenField ID="ItemIdentifier" runat="server" />
                        <asp:Label ID="Label" runat="server" />
                        <asp:Label ID="LabelForOriginalValue" runat="server" /><asp:CheckBox ID="CheckboxForOriginalValue" runat="server" Visible="false" Enabled="false" />
                        <asp:Label ID="LabelForChangeRequestValue" runat="server" /><asp:CheckBox ID="CheckboxForChangeRequestValue" runat="server" Visible="false" Enabled="false" />
                        <asp:TextBox ID="TextBoxInComparisonValues" runat="server" Visible="false" />
                        <asp:CheckBox ID="CheckBoxInComparisonValues" runat="server" Visible="false" />
                        <asp:DropDownList ID="DropDownListInComparisonValues" runat="server" Visible="false" />
                    </div>
                </ItemTemplate>
            </asp:Repeater>
            <asp:Button ID="btnContinueWithTheNextStep" runat="server" OnClick="btnContinueWithTheNextStep_Click" />
            <asp:Button ID="btnDeny" runat="server" OnClick="btnDeny_Click" />
            <asp:Button ID="btnSkipToTheNextStep" runat="server" OnClick="btnSkipToTheNextStep_Click" />
            <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" />
        </asp:Panel>
        <asp:Panel ID="CategoriesCombinerPanel" runat="server" Visible="false">
            <asp:Literal ID="LblActiveContactCategories" runat="server" /> <uc:CategoriesV3 ID="CategoriesBefore" runat="server" FormId="2" />
            <asp:Literal ID="LblRequestedChangeCategories" runat="server" /> <uc:CategoriesV3 ID="CategoriesInRequest" runat="server" />
            <asp:Literal ID="LblValueToUseCategories" runat="server" /> <uc:CategoriesV3 ID="CategoriesToApply" runat="server" />
            <asp:Button ID="btnAcceptCategories" runat="server" OnClick="btnAcceptCategories_Click" />
            <asp:Button ID="btnGoBackToCompareContact" runat="server" OnClick="btnGoBackToCompareContact_Click" />
            <asp:Button ID="btnCancelCategories" runat="server" />
        </asp:Panel>
    </form>
</body>
</html>
