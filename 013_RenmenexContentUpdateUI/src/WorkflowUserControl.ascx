<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowUserControl" %>
<div>
    <asp:Label ID="lblObjectID" runat="server" /> <asp:TextBox ID="txtObjectID" runat="server" />
    <asp:Label ID="lblWorkflow" runat="server" /> <asp:DropDownList ID="drpWorkFlow" runat="server" />
    <asp:Label ID="lblContact" runat="server" /> <asp:DropDownList ID="drpContact" runat="server" />
    <asp:Label ID="lblSearchFor" runat="server" /> <asp:TextBox ID="txtSearchFor" runat="server" />
    <asp:CheckBox ID="chkIsNotNullDebugInfo" runat="server" /> <asp:Label ID="lblIsNotNullDebugInfo" runat="server" />
    <asp:Button ID="btnSearch" runat="server" OnClick="btnSearch_Click" />
    <asp:Button ID="btnRefresh" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
</div>
<asp:Repeater ID="repWorkFlow" runat="server">
    <HeaderTemplate><table><tr>
        <th><asp:LinkButton ID="lnkObjID" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkWorkFlowName" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkStatus" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkStartDate" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkEndDate" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkContactName" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkContactID" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkFirstName" runat="server" OnClick="Sort_Click" /></th>
        <th><asp:LinkButton ID="lnkLastName" runat="server" OnClick="Sort_Click" /></th>
        <th></th></tr></HeaderTemplate>
    <ItemTemplate><tr id="trRow" runat="server">
        <td><asp:Literal ID="ltrObjID" runat="server" /></td>
        <td><asp:Literal ID="ltrWorkflowName" runat="server" /></td>
        <td><asp:Literal ID="ltrStatus" runat="server" /></td>
        <td><asp:Literal ID="ltrStartDate" runat="server" /></td>
        <td><asp:Literal ID="ltrEndDate" runat="server" /></td>
        <td><asp:Literal ID="ltrContactName" runat="server" /></td>
        <td><asp:Literal ID="ltrContactID" runat="server" /></td>
        <td><asp:Literal ID="ltrFirstName" runat="server" /></td>
        <td><asp:Literal ID="ltrLastName" runat="server" /></td>
        <td><a id="lnkInfo" runat="server" href="#"></a> <asp:LinkButton ID="lnkExecutable" runat="server" OnClick="lnkExecutable_Click" /> <asp:LinkButton ID="lnkCancel" runat="server" OnClick="lnkCancel_Click" /></td>
    </tr></ItemTemplate>
    <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="repPager" runat="server">
    <ItemTemplate><asp:LinkButton ID="lnkPage" runat="server" OnClick="lnkPager_Click" /> </ItemTemplate>
</asp:Repeater>
<div id="divCancel" runat="server" visible="false">
    <a id="lnkPopUpClose" runat="server" onserverclick="lnkPopUpClose_Click"><span id="spnClose" runat="server">X</span></a>
    <asp:Literal ID="ltrCancelQuestion" runat="server" />
    <asp:Label ID="lblInformation" runat="server" /> <asp:TextBox ID="txtInformation" runat="server" TextMode="MultiLine" />
    <asp:Button ID="btnAbort" runat="server" OnClick="btnAbort_Click" />
    <asp:Button ID="btnClose" runat="server" OnClick="btnClose_Click" />
</div>
