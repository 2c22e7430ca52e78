<%@ Page Language="C#" AutoEventWireup="true" Inherits="CreateNewProductImage" %><asp:Literal ID="returnLiteral" runat="server" />
