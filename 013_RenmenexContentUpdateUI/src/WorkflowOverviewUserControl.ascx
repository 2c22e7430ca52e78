<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowOverviewUserControl" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI" Assembly="RenmenexContentUpdateUI" %>
<div>
    <asp:Label ID="lblObjectID" runat="server" /> <asp:TextBox ID="txtObjectID" runat="server" />
    <asp:Label ID="lblWorkflow" runat="server" /> <asp:DropDownList ID="drpWorkFlow" runat="server" />
    <asp:Label ID="lblContact" runat="server" /> <asp:DropDownList ID="drpContact" runat="server" />
    <asp:Label ID="lblFromDate" runat="server" /> <input type="text" id="txtFromStartDate" runat="server" /> <asp:Label ID="lblBis1" runat="server" Text="-" /> <input type="text" id="txtToStartDate" runat="server" />
    <asp:Label ID="lblToDate" runat="server" /> <input type="text" id="txtFromEndDate" runat="server" /> <asp:Label ID="Label1" runat="server" Text="-" /> <input type="text" id="txtToEndDate" runat="server" />
    <asp:Label ID="lblSearchFor" runat="server" /> <asp:TextBox ID="txtSearchFor" runat="server" />
    <asp:CheckBox ID="chkIsNotNullDebugInfo" runat="server" /> <asp:Label ID="lblIsNotNullDebugInfo" runat="server" />
    <asp:Button ID="btnSearch" runat="server" OnClick="btnSearch_Click" />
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
        <td><a id="lnkInfo" runat="server" href="#"></a></td>
    </tr></ItemTemplate>
    <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<cu:Paginator ID="pagWorkflowList" runat="server" />
