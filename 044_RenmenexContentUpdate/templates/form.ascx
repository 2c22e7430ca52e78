<%@ Control AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUControl" %>
<%-- A form (class 54) that a page's placeholder loads: 044's CUForm writes its own form, posted to the form's Action
     (the back end's mailer by default), with the questions of the form's first part, each its caption and its field. --%>
<script type="text/javascript">
// A drop-down whose question names a TargetDropDown (044 CUFormField): the target offers the entries of the item
// chosen, <name>Array[index] (caption: value; none for the fixed answers before the list's items).
function DropDownChange(entries, index, targetId) {
  var target = document.getElementById(targetId), items = entries[index] || {};
  target.options.length = 0;
  for (var caption in items) target.options[target.options.length] = new Option(caption, items[caption]);
}
</script>
<cu:CUForm runat="server" Name="form" Method="post" SubmitButton="true">
  <cu:CUFormFields runat="server" Name="1">
    <ItemTemplate><p><cu:CUFormField runat="server" Tag="label" Property="caption" /> <cu:CUFormField runat="server" /></p></ItemTemplate>
  </cu:CUFormFields>
</cu:CUForm>
