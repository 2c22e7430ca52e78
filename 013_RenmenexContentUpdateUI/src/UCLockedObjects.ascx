<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.UCLockedObjects" %>
<asp:GridView ID="grdLockedObjects" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundField DataField="obj_id" HeaderText="ID" />
        <asp:BoundField DataField="objname" HeaderText="Name" />
        <asp:BoundField DataField="caption" HeaderText="Caption" />
        <asp:TemplateField>
            <ItemTemplate><asp:LinkButton ID="butUnlock" runat="server" CommandName="Unlock" CommandArgument='<%# Eval("obj_id") %>' Text="Unlock" /></ItemTemplate>
        </asp:TemplateField>
    </Columns>
</asp:GridView>
