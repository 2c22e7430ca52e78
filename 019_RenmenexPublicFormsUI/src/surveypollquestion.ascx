<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.surveypollquestion" %>
<asp:Literal ID="QuestionLiteral" runat="server"></asp:Literal>
<asp:Button ID="ForwardButton" runat="server"></asp:Button>
