<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseUserInfo" %>
<div id="Info1Label" runat="server"></div>
<div id="AddressLabel" runat="server"></div>
<div id="Info2Label" runat="server"></div>
<ul>
  <li><a id="AddressLink" runat="server"></a></li>
  <li id="AbsenceLi" runat="server"><a id="AbsenceLink" runat="server"></a></li>
  <li><a id="CourseLink" runat="server"></a></li>
  <li id="CourseListLi" runat="server"><a id="CourseListLink" runat="server"></a></li>
  <li id="ForwardLi" runat="server"><a id="ForwardLink" runat="server"></a></li>
</ul>
