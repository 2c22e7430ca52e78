<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Relations" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <div id="lblParentRelations" runat="server"></div>
    <asp:DataGrid ID="ParentRelationGrid" runat="server" AutoGenerateColumns="false" DataKeyField="RelationId">
        <Columns>
            <asp:EditCommandColumn EditText="Edit" UpdateText="Save" CancelText="Cancel" />
            <asp:ButtonColumn CommandName="Delete" Text="Delete" />
            <asp:TemplateColumn><ItemTemplate><%# Eval("ParentObj.ClassId") %></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn><ItemTemplate><%# Eval("ParentObj.ObjName") %> (<%# Eval("ParentId") %>)</ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn><ItemTemplate><%# Eval("Position") %></ItemTemplate><EditItemTemplate><asp:TextBox ID="PositionTextBox" runat="server" /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn><EditItemTemplate><asp:DropDownList ID="StatusDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn><EditItemTemplate><asp:DropDownList ID="TypeDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Mode"><EditItemTemplate><asp:DropDownList ID="ModeDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
        </Columns>
    </asp:DataGrid>
    <asp:Panel ID="InheritingPanel" runat="server">
        <div id="lblInheritingParentRelations" runat="server"></div>
        <asp:DataGrid ID="InheritingRelationGrid" runat="server" AutoGenerateColumns="false" DataKeyField="RelationId">
            <Columns>
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
                <asp:TemplateColumn><ItemTemplate><%# Eval("ParentObj.ClassId") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("ParentObj.ObjName") %> (<%# Eval("ParentId") %>)</ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="ChildPanel" runat="server">
        <div id="lblChildRelations" runat="server"></div>
        <asp:DataGrid ID="ChildRelationGrid" runat="server" AutoGenerateColumns="false" DataKeyField="RelationId">
            <Columns>
                <asp:EditCommandColumn EditText="Edit" UpdateText="Save" CancelText="Cancel" />
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
                <asp:TemplateColumn><ItemTemplate><%# Eval("ChildObj.ClassId") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("ChildObj.ObjName") %> (<%# Eval("ChildId") %>)</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("Position") %></ItemTemplate><EditItemTemplate><asp:TextBox ID="PositionTextBox" runat="server" /></EditItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><EditItemTemplate><asp:DropDownList ID="StatusDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><EditItemTemplate><asp:DropDownList ID="TypeDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Mode"><EditItemTemplate><asp:DropDownList ID="ModeDropDown" runat="server" DataTextField="Key" DataValueField="Value" /></EditItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="BequeathingPanel" runat="server">
        <div id="bequeathingRelations" runat="server"></div>
        <asp:DataGrid ID="BequeathingRelationGrid" runat="server" AutoGenerateColumns="false" DataKeyField="RelationId">
            <Columns>
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
                <asp:TemplateColumn><ItemTemplate><%# Eval("ChildObj.ClassId") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("ChildObj.ObjName") %> (<%# Eval("ChildId") %>)</ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </asp:Panel>
</form>
</body>
</html>
