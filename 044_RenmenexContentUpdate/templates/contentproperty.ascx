<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentProperty.Controls.BaseUserControl" %>
<%@ Register TagPrefix="cp" Namespace="Renmenex.ContentProperty.Controls" Assembly="RenmenexContentPropertyControls" %>
<%-- 011's property controls on a page: the page's object and language come from the CUPage that holds this control. --%>
<h1 class="name"><cp:CUPropField runat="server" FieldKey="ContentName" /></h1>
<p class="date"><cp:CUPropField runat="server" FieldKey="DocDate" DateFormat="yyyy-MM-dd" /></p>
<p class="themes"><cp:CUPropField runat="server" FieldKey="Theme" Separator=", " /></p>
<ul class="theme-list"><cp:CUPropFieldStringRepeater runat="server" FieldKey="Fachgebiet"><ItemTemplate><li><%# Container.DataItem %></li></ItemTemplate></cp:CUPropFieldStringRepeater></ul>
<p class="labels"><cp:CUPropFieldLabel runat="server" FieldKey="CoFi_ContentName" />, <cp:CUPropFieldLabel runat="server" FieldKey="CoFi_DateContent" /></p>
<%-- The news list (2901): as the CU's preview builds it, its new entries, and the placeholders
     of the list and of its related list that the public site fills. --%>
<ul class="news"><cp:CUPageContentList runat="server" ObjId="2901" Preview="true" /></ul>
<ul class="new"><cp:CUPageNewContentList runat="server" ObjId="2901" PageSize="5" SortBy="date desc" /></ul>
<cp:CUPageContentList runat="server" ObjId="2901" ItemTag="li" Css="news" />
<cp:CUFlexibleContentList runat="server" ObjId="2901" ItemTag="li" />
