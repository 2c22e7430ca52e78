<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CheckExistingFile" %><asp:Literal ID="txtTrueFalse" runat="server" />
