<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.PendingContactDeletions" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>PendingContactDeletions</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="BarWithTabs" runat="server" />
        <asp:Label ID="LabelError" runat="server" />
        <asp:Label ID="LabelMessage" runat="server" />
        <asp:Label ID="LblStepIndicator" runat="server" />
        <asp:GridView ID="GridViewContactDeletionsToApprove" runat="server" AutoGenerateColumns="false" DataSourceID="ObjectDSPendingContactDeletions"
            DataKeyNames="fk_contact_id,_CUB_log_NL_CONTACT_id" OnSelectedIndexChanged="GridViewContactDeletionsToApprove_SelectedIndexChanged" OnRowDataBound="GridViewContactDeletionsToApprove_RowDataBound">
            <Columns>
                <asp:CommandField ShowSelectButton="true" />
                <asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="email" />
                <asp:BoundField DataField="phone" /><asp:BoundField DataField="city" /><asp:BoundField DataField="created" />
            </Columns>
            <EmptyDataTemplate><asp:Label ID="NoChangesToApproveLabel" runat="server" /></EmptyDataTemplate>
        </asp:GridView>
        <asp:ObjectDataSource ID="ObjectDSPendingContactDeletions" runat="server" TypeName="Renmenex.Contact.Contact" SelectMethod="GetUnapprovedContactDeletionsFromHistory" />
        <div id="ComparisionTable" runat="server" visible="false">
            <asp:Literal ID="LblPropertyName" runat="server" />
            <asp:Repeater ID="RepeaterComparisionValues" runat="server" OnItemDataBound="RepeaterComparisionValues_ItemDataBound">
                <ItemTemplate>
                    <div>
                        <asp:HiddenField ID="ItemIdentifier" runat="server" />
                        <asp:Label ID="Label" runat="server" />
                        <asp:Label ID="LabelForChangeRequestValue" runat="server" /><asp:CheckBox ID="CheckboxForChangeRequestValue" runat="server" Visible="false" Enabled="false" />
                    </div>
                </ItemTemplate>
            </asp:Repeater>
            <asp:Button ID="btnAccept" runat="server" OnClick="btnAccept_Click" />
            <asp:Button ID="btnDeny" runat="server" OnClick="btnDeny_Click" />
            <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" />
        </div>
    </form>
</body>
</html>
