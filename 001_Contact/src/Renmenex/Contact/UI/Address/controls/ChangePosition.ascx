<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.ChangePosition" %>
<input type="hidden" name="inputChanges" id="inputChanges" value="///" />
<div id="divPersonTitle" runat="server"></div>
<div id="divAddressTitle" runat="server"></div>
<div id="divContactTitle" runat="server"></div>
<div id="divInfoTitle" runat="server"></div>
<asp:Literal ID="ltrFormFields" runat="server" />
<input type="submit" name="savePositions" value="<%= inpText %>" />
<script type="text/javascript">
// the fields are dragged within and between the panels' lists (sortable1 to 4); the save posts each list's item ids in
// their order, joined by "-", the lists by "/" (inputChanges)
window.addEventListener('load', function () {
    var lists = [1, 2, 3, 4].map(function (n) { return document.getElementById('sortable' + n); }).filter(Boolean), dragged = null;
    lists.forEach(function (ul) {
        ul.style.minHeight = '1.5em';
        ul.addEventListener('dragover', function (e) { e.preventDefault(); });
        ul.addEventListener('drop', function (e) {
            e.preventDefault();
            var li = e.target.closest('li');
            if (dragged && li !== dragged) ul.insertBefore(dragged, li && li.parentNode === ul ? li : null);
        });
        [].forEach.call(ul.getElementsByTagName('li'), function (li) {
            li.draggable = true;
            li.addEventListener('dragstart', function (e) { dragged = li; e.dataTransfer.setData('text', li.id); });
        });
    });
    document.forms[0].addEventListener('submit', function () {
        document.getElementById('inputChanges').value = lists.map(function (ul) {
            return [].map.call(ul.getElementsByTagName('li'), function (li) { return li.id; }).join('-');
        }).join('/');
    });
});
</script>
