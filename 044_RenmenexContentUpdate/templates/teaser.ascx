<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUControl" %>
<%-- A part ("teaser") that the start page's placeholder loads for each of its containers. --%>
<div class="teaser"><cu:CUField runat="server" Name="text" /> <cu:CUFile runat="server" Name="brochure" /></div>
