<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.tool.ShopAdmin.controls.OrdersList" %>
<table id="ordersTable"><tbody></tbody></table>
<button type="button" id="moreOrders">...</button>
<script type="text/javascript">
(function () {
    var index = 0, body = document.getElementById('ordersTable').tBodies[0], more = document.getElementById('moreOrders');
    function text(v) { return document.createTextNode(v == null ? '' : v); }
    function show(list) {
        for (var i = 0; i < list.orders.length; i++) {
            var o = list.orders[i], row = body.insertRow(-1);
            var status = o.Status;
            for (var s = 0; s < shopStatuses.length; s++) if (shopStatuses[s].id == o.Status) status = shopStatuses[s].name;
            var values = [o.OrderNr, o.OrderDate, status, o.ProductsCount, o.TotalCosts, o.Comment];
            for (var c = 0; c < values.length; c++) row.insertCell(-1).appendChild(text(values[c]));
            row.onclick = (function (id, row) { return function () { lines(id, row); }; })(o.OrderID, row);
        }
        more.style.display = list.isLastPossibleResultList ? 'none' : '';
    }
    function lines(orderId, row) {
        PageMethods.set_useHttpGet(true);
        PageMethods.GetProducts(orderId, function (json) {
            var p = JSON.parse(json).products, cell = body.insertRow(row.rowIndex + 1).insertCell(-1);
            cell.colSpan = 6;
            for (var i = 0; i < p.length; i++) cell.appendChild(text(p[i].Quantity + ' x ' + p[i].ProductName + ' ' + p[i].FormattedTotal + '; '));
        });
    }
    more.onclick = function () {
        PageMethods.set_useHttpGet(false);
        PageMethods.LoadOrders(shopContactId, ++index, function (json) { show(JSON.parse(json)); });
    };
    show(shopOrders);
})();
</script>
