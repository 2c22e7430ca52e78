<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUControl" %>
<%-- A form part ("formular", class 54): 044's CUForm over the part (its action, button and checks, 005's Form) and the
     fields of its container "fields", which the page editor makes. --%>
<cu:CUForm runat="server" Name="form" Method="post" FormTest="true" Summary="Header" SubmitButton="true">
  <ul><cu:CUFormFields runat="server" Name="fields"><ItemTemplate>
    <li><cu:CUFormField runat="server" Tag="label" Property="caption" /> <cu:CUFormField runat="server" /></li>
  </ItemTemplate></cu:CUFormFields></ul>
</cu:CUForm>
