<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.PendingContactDeleteMutations" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="SearchAddressForMutation" Src="controls/SearchAddressForMutation.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>PendingContactDeleteMutations</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="BarWithTabs" runat="server" />
        <asp:Label ID="LabelError" runat="server" />
        <asp:Label ID="LabelMessage" runat="server" />
        <asp:Label ID="LblStepIndicator" runat="server" />
        <asp:GridView ID="GridViewContactMutationsToApprove" runat="server" AutoGenerateColumns="false" DataSourceID="ObjectDSPendingContactDeleteMutations"
            DataKeyNames="oldaddress_id" OnSelectedIndexChanged="GridViewContactMutationsToApprove_SelectedIndexChanged" OnRowDataBound="GridViewContactMutationsToApprove_RowDataBound">
            <Columns>
                <asp:CommandField ShowSelectButton="true" />
                <asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="email" />
                <asp:BoundField DataField="phone" /><asp:BoundField DataField="city" /><asp:BoundField DataField="postalcode" />
            </Columns>
            <EmptyDataTemplate><asp:Label ID="NoChangesToApproveLabel" runat="server" /></EmptyDataTemplate>
        </asp:GridView>
        <asp:ObjectDataSource ID="ObjectDSPendingContactDeleteMutations" runat="server" TypeName="Renmenex.Contact.OldAddress" SelectMethod="LoadAllDeletions" />
        <div id="searchPart" runat="server" visible="false">
            <div id="commentDisplayingPart" runat="server"><asp:Label ID="lblCommentaryOfSelectedRequest" runat="server" />
                <asp:TextBox ID="tbCommentaryOfSelectedRequest" runat="server" TextMode="MultiLine" ReadOnly="true" /></div>
            <uc:SearchAddressForMutation ID="searchAddress" runat="server" />
            <asp:Button ID="btnDeleteHis" runat="server" OnClick="btnDeny_Click" />
            <asp:Button ID="btnCancelLeftSide" runat="server" />
        </div>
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
