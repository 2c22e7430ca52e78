<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.NewsletterDefinitionSelection" %>
<%-- The newsletter's additional selection: its script shows the criteria (currentData) in groups and posts them back in
     criteriaValues, one base64 JSON row per criterion, separated by "##"; the dialogs SelectionCriteria and SelectionGroup
     hand a criterion or a group's relations back through def. --%>
<h2><asp:Literal ID="ltHeader" runat="server" /></h2>
<script type="text/javascript">
<asp:Literal ID="ltLabels" runat="server" />
<asp:Literal ID="ltPermission" runat="server" />
var definitionID = <%= definitionID %>;
var currentData = [<asp:Literal ID="ltCurrentData" runat="server" />];
</script>
<div id="criteriaList"></div>
<asp:TextBox ID="criteriaValues" runat="server" TextMode="MultiLine" style="display:none" />
<script type="text/javascript">
var def = (function () {
    var fields = ['ConditionInPanel', 'ConditionOutPanel', 'fk_categories_id', 'fk_categories_topics_id', 'fk_CUB_sys_ConditionField_id',
        'fk_CUB_sys_ConditionFunction_id', 'fk_NL_SELECTION_DEFINITION_id', 'fk_obj_id_Newsletter', 'fk_obj_id_NewsletterOutbox',
        'fk_obj_id_NewsletterTemplate', 'Hide', 'nl_OBJ_SelectionDefinition_id', 'Panel_Id', 'Panel_Id_Parent', 'Position_Id',
        'searchValue_number', 'searchValue_Text', 'searchValue_Date', 'Selectionfield_type', 'fk_newsletter_id', 'fk_obj_link_id', 'fk_obj_link_name'];
    var rows = currentData, panels = [], outer = rows.length ? rows[0].ConditionOutPanel : '0';
    rows.forEach(function (r) { if (!panels.some(function (p) { return p.id == r.Panel_Id; })) panels.push({ id: r.Panel_Id, inner: r.ConditionInPanel }); });
    function b64(s) { return btoa(unescape(encodeURIComponent(s))); }
    function esc(s) { return String(s).replace(/&/g, '&amp;').replace(/</g, '&lt;'); }
    function inPanel(id) { return rows.filter(function (r) { return r.Panel_Id == id; }); }
    function link(call, text) { return '<a href="#" onclick="def.' + call + '; return false;">' + esc(text) + '</a>'; }
    function name(list, id) { return list && list[id] !== undefined ? list[id] : ''; }
    function label(r) {
        var v = r.searchValue_Text || (r.searchValue_number != 'null' && r.searchValue_number) || (r.searchValue_Date != 'null' && r.searchValue_Date) || '';
        return [name(myDimensionName, r.fk_categories_id), name(myCategoryName, r.fk_categories_topics_id), name(objName, r.fk_newsletter_id),
            name(fieldName, r.fk_CUB_sys_ConditionField_id), name(functionName, r.fk_CUB_sys_ConditionFunction_id), v].filter(String).join(' ');
    }
    function open(url) { window.open('../address/' + url, 'selection', 'width=640,height=520,resizable=yes,scrollbars=yes'); }
    function dialog(sid, r) {
        open('SelectionCriteria.aspx?sid=' + sid + (sid < 0 ? '&isnew=true' : '') + '&values=' + encodeURIComponent(fields.map(function (f) {
            var text = f == 'searchValue_Text' || f == 'fk_obj_link_name';
            return text ? b64(r[f] || '') : r[f] == null ? 'null' : String(r[f]);
        }).join('|')));
    }
    function show() {
        var html = '';
        panels.forEach(function (p, i) {
            html += '<div class="selectionGroup"><h3>' + (i > 0 ? esc(outer == '1' ? defLabels.orLabel : defLabels.andLabel) + ' ' : '') +
                link('group(' + i + ')', defLabels.selectionGroup + ' ' + (i + 1)) + ' (' + esc(p.inner == '1' ? defLabels.orLabel : defLabels.andLabel) + ')</h3><ul>';
            inPanel(p.id).forEach(function (r) { html += '<li>' + link('criterion(' + rows.indexOf(r) + ')', label(r)) + '</li>'; });
            if (defPermission == '2') html += '<li>' + link('criterion(-1, ' + i + ')', defLabels.newSelectionLong) + '</li>';
            html += '</ul></div>';
        });
        if (defPermission == '2') html += link('group(-1)', defLabels.newGroupLong);
        document.getElementById('criteriaList').innerHTML = html;
        document.getElementById('<%= criteriaValues.ClientID %>').value = rows.map(function (r) { return b64(JSON.stringify(r)) + '##'; }).join('');
    }
    window.addEventListener('load', show);
    return {
        // opens the criterion dialog: row sid, or a new one (-1) in the group at panel
        criterion: function (sid, panel) {
            if (sid >= 0) { dialog(sid, rows[sid]); return; }
            var p = panels[panel];
            dialog(-1, { ConditionInPanel: p.inner, ConditionOutPanel: outer, fk_NL_SELECTION_DEFINITION_id: definitionID, fk_obj_id_Newsletter: '<%= HttpUtility.JavaScriptStringEncode(newsletterID) %>',
                Hide: '0', nl_OBJ_SelectionDefinition_id: 'null', Panel_Id: p.id, Panel_Id_Parent: '0', Position_Id: inPanel(p.id).length + 1, Selectionfield_type: '1' });
        },
        // the group dialog of group i, or of a new one (-1)
        group: function (i) {
            var p = panels[i];
            open('SelectionGroup.aspx?type=top&sid=' + i + '&group=' + (i < 0 ? panels.length + 1 : i + 1) + '&outter=' + outer + (p ? '&inner=' + p.inner : '&isnew=true'));
        },
        // SelectionCriteria's save: the criterion's values (base64 JSON) for row sid or a new one
        setSelectionValue: function (sid, value) {
            var r = JSON.parse(decodeURIComponent(escape(atob(value))));
            r.status = sid >= 0 ? rows[sid].status : 'new';
            if (sid >= 0) rows[sid] = r; else rows.push(r);
            show();
        },
        deleteSelection: function (sid) { if (sid >= 0) rows.splice(sid, 1); show(); },
        // SelectionGroup's save: the relation between the groups (outter, null where not shown) and within group sid (inner)
        setGroupValue: function (sid, outter, inner) {
            if (outter != null) outer = String(outter);
            var p = panels[sid] || { id: String(panels.reduce(function (m, q) { return Math.max(m, q.id); }, 0) + 1) };
            if (sid < 0) panels.push(p);
            p.inner = String(inner);
            rows.forEach(function (r) { r.ConditionOutPanel = outer; if (r.Panel_Id == p.id) r.ConditionInPanel = p.inner; });
            show();
        },
        deleteGroup: function (sid) {
            var p = panels.splice(sid, 1)[0];
            if (p) rows = rows.filter(function (r) { return r.Panel_Id != p.id; });
            show();
        }
    };
})();
</script>
