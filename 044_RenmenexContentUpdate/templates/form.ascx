<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUControl" %>
<%-- A form part (class 54, the library's "formular"): 044's CUForm over the part (its action, by default the back end's
     mailer, its button and checks, 005's Form) and the questions of its first container, which the page editor makes. --%>
<script type="text/javascript">
// A drop-down whose question names a TargetDropDown (044 CUFormField): the target offers the entries of the item
// chosen, <name>Array[index] (caption: value; none for the fixed answers before the list's items).
function DropDownChange(entries, index, targetId) {
  var target = document.getElementById(targetId), items = entries[index] || {};
  target.options.length = 0;
  for (var caption in items) target.options[target.options.length] = new Option(caption, items[caption]);
}
</script>
<cu:CUForm runat="server" Name="form" Method="post" FormTest="true" Summary="Header" SubmitButton="true">
  <ul><cu:CUFormFields runat="server" Name="1"><ItemTemplate>
    <li><cu:CUFormField runat="server" Tag="label" Property="caption" /> <cu:CUFormField runat="server" /></li>
  </ItemTemplate></cu:CUFormFields></ul>
</cu:CUForm>
