<%@ Page Language="C#" AutoEventWireup="true" Inherits="CreateNewProductFile" %><asp:Literal ID="returnLiteral" runat="server" />
