<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseUserInfo" %>
<div id="Info1Label" runat="server"></div>
<div id="AddressLabel" runat="server"></div>
<div id="Info2Label" runat="server"></div>
<a id="AddressLink" runat="server"></a>
<div id="AbsenceLi" runat="server"></div>
<a id="AbsenceLink" runat="server"></a>
<a id="CourseLink" runat="server"></a>
<div id="CourseListLi" runat="server"></div>
<a id="CourseListLink" runat="server"></a>
<div id="ForwardLi" runat="server"></div>
<a id="ForwardLink" runat="server"></a>
