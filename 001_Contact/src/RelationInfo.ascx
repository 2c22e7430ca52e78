<%@ Control Language="C#" AutoEventWireup="true" Inherits="infocontrols_RelationInfo" %>
<h3><a id="TitleLink" runat="server"></a></h3>
<asp:GridView ID="RelationGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="RelationGrid_RowDataBound" OnSelectedIndexChanged="RelationGrid_SelectedIndexChanged">
    <Columns>
        <asp:BoundField DataField="ContactID" />
        <asp:TemplateField><ItemTemplate><asp:Image ID="CopyRelationImage" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
