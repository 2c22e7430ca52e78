<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentProperty.Controls.BaseUserControl" %>
<%@ Register TagPrefix="cp" Namespace="Renmenex.ContentProperty.Controls" Assembly="RenmenexContentPropertyControls" %>
<%-- 011's property controls on a page: the page's object and language come from the CUPage that holds this control. --%>
<h1 class="name"><cp:CUPropField runat="server" FieldKey="ContentName" /></h1>
<p class="date"><cp:CUPropField runat="server" FieldKey="DocDate" DateFormat="yyyy-MM-dd" /></p>
<p class="themes"><cp:CUPropField runat="server" FieldKey="Theme" Separator=", " /></p>
