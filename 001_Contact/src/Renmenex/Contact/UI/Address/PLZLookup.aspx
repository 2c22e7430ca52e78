<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.PLZLookup" %><asp:Literal ID="city" runat="server" />
