<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.surveyquestion" %>
<asp:TextBox ID="TicketID" runat="server"></asp:TextBox>
<div id="ProgressLabel" runat="server"></div>
<div id="PercentBar" runat="server"></div>
<div id="PercentLabel" runat="server"></div>
<div id="QuestionLabel" runat="server"></div>
<div id="WarningPart" runat="server" Visible="false"><div id="WarningPartText" runat="server"></div></div>
<div id="QuestionPart" runat="server"></div>
<asp:Button ID="BackButton" runat="server" OnClick="BackButton_Click"></asp:Button>
<asp:Button ID="ForwardButton" runat="server" OnClick="ForwardButton_Click"></asp:Button>
