// Client functions that several screens of the CU back end (/ContentUpdate) call; the pages that call them include this file.

// Contacts (001): the address editor, the relations and the address of the activity page. CopyToClipboard(text) copies
// an address, its lines joined by "#n" and its apostrophes written ";apos;".
function CopyToClipboard(text) {
    text = text.replace(/#n/g, '\r\n').replace(/;apos;/g, "'");
    if (window.clipboardData) { window.clipboardData.setData('Text', text); return; }
    var box = document.createElement('textarea');
    box.value = text;
    document.body.appendChild(box);
    box.select();
    document.execCommand('copy');
    document.body.removeChild(box);
}

// The postcode lookup of the address editor and the contact overview (tool/address): PLZLookup(field) looks the postcode
// or the city typed into field up in PLZLookup.aspx (plz or city, its umlauts and accents written as the page reads them,
// and the country chosen), which answers "[postcode - city,...]" or NOENTRIES. One answer fills the postcode and the city,
// several are offered in the form's list plzselect. The form names its fields in PlzFieldID, CityFieldID, CountryFieldID
// and PlzSelectID.
function PLZLookup(fieldId) {
    var value = document.getElementById(fieldId).value.trim();
    if (value == '') return;
    var query;
    if (fieldId == PlzFieldID) query = 'plz=' + encodeURIComponent(value);
    else query = 'city=' + encodeURIComponent(value.replace(/\u00e4/g, '[ae]').replace(/\u00f6/g, '[oe]').replace(/\u00fc/g, '[ue]')
        .replace(/\u00e0/g, '[a]').replace(/\u00e9/g, '[ea]').replace(/\u00e8/g, '[ee]').replace(/\u00e7/g, '[c]'));
    var country = document.getElementById(CountryFieldID);
    if (country && country.value) query += '&CountryId=' + encodeURIComponent(country.value);
    var fill = function (entry) {
        var dash = entry.indexOf(' - ');
        document.getElementById(PlzFieldID).value = entry.substring(0, dash).replace(/\s+$/, '');
        document.getElementById(CityFieldID).value = entry.substring(dash + 3);
    };
    var request = window.XMLHttpRequest ? new XMLHttpRequest() : new ActiveXObject('Microsoft.XMLHTTP');
    request.open('GET', 'PLZLookup.aspx?' + query, true);
    request.onreadystatechange = function () {
        if (request.readyState != 4 || request.status != 200) return;
        var answer = request.responseText.replace(/^\s+|\s+$/g, '');
        if (answer.charAt(0) != '[') return;
        var entries = answer.substring(1, answer.length - 1).split(',');
        if (entries.length == 1) { fill(entries[0]); return; }
        var select = document.getElementById(PlzSelectID);
        select.options.length = 0;
        for (var i = 0; i < entries.length; i++) select.options[i] = new Option(entries[i], entries[i]);
        select.selectedIndex = -1;
        select.onchange = function () { fill(select.options[select.selectedIndex].value); __HidePlzSelect(); };
        select.style.display = '';
    };
    request.send(null);
}

// __HidePlzSelect(): the list of postcodes closes (also when another country is chosen)
function __HidePlzSelect() {
    var select = document.getElementById(PlzSelectID);
    select.options.length = 0;
    select.style.display = 'none';
}

// 039 container, list and pager editors: the form that the clicked element posts, the hidden field of that name in it
// (made where the page has none), the page's language (its query string's Lang)
function cuForm(el) { return el && el.form ? el.form : document.forms[0]; }
function cuField(form, name, value) {
    var field = document.getElementsByName(name)[0];
    if (!field) { field = document.createElement('input'); field.type = 'hidden'; field.name = name; form.appendChild(field); }
    field.value = value;
}
function cuLang() { var m = /[?&]lang=(\d+)/i.exec(document.location.search); return m ? m[1] : '0'; }
// posts the editor's event (ContainerEditor.ProcessPostBack reads Event, and SaveContainerId for the container whose
// button it is); a submit button posts the form itself. "Upload|page|default page|default part|lang|web" uploads into
// the page's file directory.
function sendButton(eventName, el, containerId) {
    if (eventName.indexOf('Upload|') == 0) { openMultiUpload(eventName); return; }
    var form = cuForm(el);
    cuField(form, 'Event', eventName);
    if (containerId) cuField(form, 'SaveContainerId', containerId);
    if (!el || el.type != 'submit') cuSubmit(form);
}
// a question's, an answer's detail (answerDetail(0) closes it; the answer left keeps its detail fields through
// PreviousActiveAnswer), a form field's answer deleted, a matrix row deleted or copied, a survey question's new answer
function questionDetail(questionId, el) { cuField(cuForm(el), 'ActiveQuestion', questionId); sendButton('QuestionDetail', el); }
function answerDetail(answerId, el) {
    var form = cuForm(el), active = document.getElementsByName('ActiveAnswer')[0];
    cuField(form, 'PreviousActiveAnswer', active ? active.value : '');
    cuField(form, 'ActiveAnswer', answerId);
    sendButton('AnswerDetail', el);
}
function deleteAnswer(answerId, el) { cuField(cuForm(el), 'ActiveAnswer', answerId); sendButton('DeleteAnswer', el); }
function MatrixButton(eventName, questionId, el) { cuField(cuForm(el), 'MatrixQuestion', questionId); sendButton(eventName, el); }
function AddSurveyAnswer(questionId, el) { cuField(cuForm(el), 'ActiveQuestion', questionId); sendButton('AddAnswer', el); }

// the dialogs of a part's image, file and link field, for that field
function imageWindow(imageId, lang, webId) {
    window.open('ImageDialog.aspx?image_id=' + imageId + '&lang=' + lang + '&webid=' + webId, 'imagedialog', 'width=900,height=700,resizable=yes,scrollbars=yes');
}
function fileWindow(fileId, lang, parentId) {
    window.open('fileupload.aspx?image_id=' + fileId + '&Lang=' + lang + '&parent_id=' + parentId, 'fileupload', 'width=900,height=700,resizable=yes,scrollbars=yes');
}
function SelectLinkWindow(linkId, lang) {
    var web = /[?&]WebID=(\d+)/i.exec(document.location.search);
    window.open('SelectLink.aspx?obj_id=' + linkId + '&lang=' + lang + (web ? '&WebID=' + web[1] : ''), 'selectlink', 'width=700,height=500,resizable=yes,scrollbars=yes');
}

// opens the editor at a path of part, list and entry ids ("3-4401-4406-4407"); an "#anchor-<id>" after it scrolls to
// that part
function OpenPath(path) {
    var hash = path.indexOf('#') < 0 ? '' : path.substring(path.indexOf('#')), query = String(document.location.search).substring(1);
    path = path.replace(hash, '');
    if (/(^|&)Path=/i.test(query)) query = query.replace(/(^|&)Path=[^&]*/i, '$1Path=' + path);
    else query += (query ? '&' : '') + 'Path=' + path;
    document.location.href = '?' + query + hash;
}

// a list's new row: posted with the list (ActiveObjectSet) and the path it opens at, or, in the blog editor, added
// through ObjectSetEditorAsync.ashx, which answers the row's id
function newEntry(path, objectSetId, el) {
    var form = cuForm(el);
    cuField(form, 'Path', path);
    cuField(form, 'ActiveObjectSet', objectSetId);
    sendButton('AddEntry', el);
}
function newEntryAsync(el, objectSetId, path) {
    var request = new XMLHttpRequest(), template = document.getElementById('ContainerTemplateId');
    request.open('POST', 'ObjectSetEditorAsync.ashx?lang=' + cuLang() + '&OpenPath=' + path, true);
    request.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    request.onreadystatechange = function () {
        if (request.readyState == 4 && request.status == 200) OpenPath(path + '-' + request.responseText);
    };
    request.send('Event=AddEntry&ObjectSetId=' + objectSetId + '&ActiveObjectSet=' + objectSetId + (template ? '&ContainerTemplateId=' + template.value : ''));
}
// a list's rows from its procedure (LoadContainerData / LoadContentListData), or loaded at once (LoadContainerSet)
function loadContainerSet2(objectSetId, lang, showFilter) {
    window.open('LoadContainerData.aspx?cuListId=' + objectSetId + '&langid=' + lang + '&showFilter=' + showFilter, 'loaddata', 'width=900,height=700,resizable=yes,scrollbars=yes');
}
function loadContentList(objectSetId, lang, showFilter, autoImport) {
    window.open('LoadContentListData.aspx?cuListId=' + objectSetId + '&langid=' + lang + '&showFilter=' + showFilter + '&autoImport=' + autoImport, 'loaddata', 'width=900,height=700,resizable=yes,scrollbars=yes');
}
function loadContainerSet(objectSetId) {
    var form = cuForm();
    cuField(form, 'ActiveObjectSet', objectSetId);
    sendButton('LoadContainerSet');
}
function ShowLoadContainerSetMessage(id, message) {
    var box = document.getElementById(id);
    if (box) { box.innerHTML = message; box.style.display = ''; }
}
// a list's columns: a new one (ObjectSetID opens the page's column popup), a header's double click edits one
// (ObjectsetColumn: list, column, caption)
function newColumn(objectSetId) { var form = cuForm(); cuField(form, 'ObjectSetID', objectSetId); cuSubmit(form); }
function sendClick(column) {
    clearTimeout(cuSortTimer);
    var form = cuForm();
    if (!form.elements['ObjectsetColumn']) return;
    cuField(form, 'ObjectsetColumn', column);
    cuSubmit(form);
}
// images and files uploaded as a list's rows (tool_FileBulkUpload.aspx, mode 1 images), its import and export
function showGaleryImport(objectSetId, webId, lang, pageId, path) {
    window.open('tool_FileBulkUpload.aspx?listid=' + objectSetId + '&webid=' + webId + '&lang=' + lang + '&page_id=' + pageId + '&path=' + path + '&mode=1', 'bulkupload', 'width=700,height=500,resizable=yes,scrollbars=yes');
}
function showFileBulkUpload(objectSetId, webId, lang, pageId, path) {
    window.open('tool_FileBulkUpload.aspx?listid=' + objectSetId + '&webid=' + webId + '&lang=' + lang + '&page_id=' + pageId + '&path=' + path + '&mode=0', 'bulkupload', 'width=700,height=500,resizable=yes,scrollbars=yes');
}
function openImportExportWindow(listId, lang, button) {
    window.open('ListImportExport.aspx?List_ID=' + listId + '&lang=' + lang + '&button=' + button, 'importexport', 'width=700,height=500,resizable=yes,scrollbars=yes');
}

// a list's sorting and paging: a header's click sorts after a moment, so that a double click (sendClick) can take its
// place; in the blog editor the list is loaded again from ObjectSetEditorAsync.ashx (the list and the path it reads)
// into its cell
var cuSortTimer;
function delaySort(url) {
    clearTimeout(cuSortTimer);
    cuSortTimer = setTimeout(function () { document.location.href = url; }, 300);
}
function delaySortAsync(objectSetId, url) {
    url = url.replace('&Path=', '&OpenPath=') + (/[?&]ObjectSetId=/i.test(url) ? '' : '&ObjectSetId=' + objectSetId);
    clearTimeout(cuSortTimer);
    cuSortTimer = setTimeout(function () { cuLoadList(objectSetId, url); }, 300);
}
function pagingAsync(link) { cuLoadList(link.getAttribute('data-objset-id'), link.getAttribute('data-href')); }
function cuLoadList(objectSetId, url) {
    var request = new XMLHttpRequest(), cell = document.getElementById('List' + objectSetId).parentNode.parentNode;
    request.open('GET', url, true);
    request.onreadystatechange = function () {
        if (request.readyState == 4 && request.status == 200) cell.innerHTML = request.responseText;
    };
    request.send(null);
}

// 039 ObjectSetEditor's rows and the editor of a blog entry's list row (ContainerEditor.RenderLoadSave.vb): a searched list's row opens
// its entry by a post of the page (Path, which page.aspx reads before its query string's)
function OpenEntryPath(path) { var form = cuForm(); cuField(form, 'Path', path); cuSubmit(form); }
// a blog entry's list row (data-open-async: its path, data-container-id: the entry) shows its editor from
// ContainerEditorAsync.ashx in the list's cell; Save and Save / Close post the editor's fields (isAsync: "true"), Delete
// the entry (isDelete: "deleted"); Cancel and a done Save / Close or Delete load the list again from
// ObjectSetEditorAsync.ashx (the list is the path's last but one id)
function cuAsync(cell, url, data, done) {
    var request = new XMLHttpRequest();
    request.open(data ? 'POST' : 'GET', url, true);
    if (data) request.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    request.onreadystatechange = function () {
        if (request.readyState == 4 && request.status == 200) { if (done) done(request.responseText); else cell.innerHTML = request.responseText; }
    };
    request.send(data);
}
function cuEditorUrl(containerId, openPath) { return 'ContainerEditorAsync.ashx?ContainerId=' + containerId + '&lang=' + cuLang() + '&OpenPath=' + openPath; }
document.addEventListener('click', function (e) {
    var row = e.target.closest ? e.target.closest('tr[data-open-async]') : null;
    if (row) cuAsync(row.closest('table').parentNode.parentNode, cuEditorUrl(row.getAttribute('data-container-id'), row.getAttribute('data-open-async')));
});
function saveContainerAsync(el, containerId, parentId, openPath, close) {
    var editor = document.getElementById('Container' + containerId), data = new URLSearchParams();
    editor.querySelectorAll('input, select, textarea').forEach(function (f) {
        if (f.name && !/^(submit|button|image)$/i.test(f.type) && (!/^(checkbox|radio)$/i.test(f.type) || f.checked)) {
            if (f.multiple) Array.prototype.forEach.call(f.selectedOptions, function (o) { data.append(f.name, o.value); });
            else data.append(f.name, f.value);
        }
    });
    data.set('Event', close ? 'SaveClose' : 'Save'); data.set('ActiveContainer', containerId); data.set('SaveContainerId', containerId); data.set('isAsync', 'true');
    cuAsync(null, cuEditorUrl(containerId, openPath), data.toString(), function () {
        if (close) closeEditor(el); else cuAsync(editor.parentNode, cuEditorUrl(containerId, openPath));
    });
}
function deleteContainerAsync(el, containerId, parentId, openPath) {
    cuAsync(null, cuEditorUrl(containerId, openPath), 'Event=Delete&isDelete=true&ActiveContainer=' + containerId, function () { closeEditor(el); });
}
function closeEditor(el) {
    var editor = el.closest('div[id^="Container"]'), path = editor.querySelector('input[name="Path"]').value, ids = path.split('-');
    cuAsync(editor.parentNode, 'ObjectSetEditorAsync.ashx?lang=' + cuLang() + '&OpenPath=' + path + '&ObjectSetId=' + ids[ids.length - 2]);
}

// Reporting (033), the time entry (Leistungserfassung.aspx) and the project administration (tool/Reporting/ProjectManagement.aspx):
// TextCounter(box, counter, max): cuts the box's text at max characters and shows in counter how many are left.
function TextCounter(boxId, counterId, max) {
    var box = document.getElementById(boxId);
    if (box.value.length > max) box.value = box.value.substring(0, max);
    document.getElementById(counterId).innerHTML = max - box.value.length;
}

// hidedropdowns(container, visibility): hides ('hidden') the select boxes inside container while a calendar or suggestion
// list is open, and shows them again ('visible') when it closes.
function hidedropdowns(containerId, visibility) {
    var container = document.getElementById(containerId);
    if (!container) return;
    var selects = container.getElementsByTagName('select');
    for (var i = 0; i < selects.length; i++) selects[i].style.visibility = visibility;
}

// setclass(row, name) and removeclass(row, ' name'): the search results' row under the mouse gets the class and loses it.
function setclass(element, name) {
    element.className += ' ' + name;
}

function removeclass(element, name) {
    element.className = element.className.split(name).join('');
}

// 005 Field.Editor and FieldHistory register each rich-text field here (wysiwygArray: the simple editor, wysiwyg.aspx;
// wysiwyg10Array: wysiwyg10.aspx); before the form posts, each editor's text goes into the hidden field of its name:
// on a submit button, and where a function here posts the form itself (cuSubmit)
var wysiwygArray = [], wysiwyg10Array = [];
function cuCopyEditors() {
    var i, f, t;
    for (i = 0; i < wysiwygArray.length; i++) {
        f = document.getElementById('Editor' + wysiwygArray[i]);
        if (f && f.contentWindow.document.body) document.getElementsByName(wysiwygArray[i])[0].value = f.contentWindow.document.body.innerHTML;
    }
    for (i = 0; i < wysiwyg10Array.length; i++) {
        f = document.getElementById('Editor' + wysiwyg10Array[i]);
        t = f && f.contentWindow.document.getElementById('FreeTextBox1');
        if (t) document.getElementsByName(wysiwyg10Array[i])[0].value = t.value;
    }
}
function cuSubmit(form) { cuCopyEditors(); form.submit(); }
document.addEventListener('DOMContentLoaded', function () {
    if (document.forms[0]) document.forms[0].addEventListener('submit', cuCopyEditors);
});

// the simple editor's toolbar (005 Field, FieldHistory; 023 HelperWysiwyg): the command on the text of the iframe
// "Editor" + name (a page that does not say whether it is editable, as 023's, is made so)
function doFormat(name, command) {
    var win = document.getElementById('Editor' + name).contentWindow;
    if (!win.document.body.hasAttribute('contenteditable')) win.document.designMode = 'on';
    win.focus();
    win.document.execCommand(command, false, null);
}
function RemoveFormat(name) { doFormat(name, 'RemoveFormat'); }
// the toolbar's hyperlink: the link and target popup (tool_link.aspx) makes the link in that editor
function LinkWindow(name) { window.open('tool_link.aspx?field=' + encodeURIComponent(name), 'LinkWindow', 'width=450,height=150,resizable=yes'); }

// the page's template as the public site shows it (its address from Page.GetTemplateUrl)
function TemplatePreview(url) { window.open(url, 'Preview', 'scrollbars=yes,resizable=yes,width=1024,height=700'); }
// a newsletter's text version (PlainText.aspx)
function plainText(pageId, lang, webId) {
    window.open('PlainText.aspx?page_id=' + pageId + '&Lang=' + lang + '&WebID=' + (webId == null ? '' : webId), 'PlainText', 'scrollbars=yes,resizable=yes,width=700,height=600');
}
// an object's workflow of the event (Publish, Notification): its task editors and start (address/contactworkflow.aspx)
function openworkflow(eventName, objId) {
    window.open('address/contactworkflow.aspx?objid=' + objId + '&eventname=' + eventName, 'workflow', 'scrollbars=yes,resizable=yes,width=600,height=400');
}
// an object's categories (the newsletter categories tab's form); a list's master entry passes no language
function CategoryWindow(objId, lang) {
    if (lang == null) lang = typeof LangID == 'undefined' ? 0 : LangID;
    window.open('address/objcategoriesadminform.aspx?type=1&obj_id=' + objId + '&Lang=' + lang, 'Categories', 'scrollbars=yes,resizable=yes,width=600,height=600');
}
// the folder and file picker (browse.aspx) for the field with that id, of the property type; CodeGen.aspx passes the
// type only (its field TemplateTextBox, its page Page_id). It opens in the folder of the field's value.
function BrowseWindow(field, objId, type) {
    if (type == null) { type = field; field += 'TextBox'; objId = (/[?&]page_id=(\d+)/i.exec(location.search) || [0, 0])[1]; }
    var box = document.getElementById(field), value = box ? String(box.value) : '';
    window.open('browse.aspx?field=' + field + '&obj_id=' + objId + '&type=' + type + '&folder=' + encodeURIComponent(value.substring(0, value.lastIndexOf('/'))),
        'Browse', 'scrollbars=yes,resizable=yes,width=500,height=500');
}
// a dialog on the page shown ('true') or hidden
function displayElementByID(id, show) {
    var element = document.getElementById(id);
    if (element) element.style.display = show == 'true' ? '' : 'none';
}
// the bulk upload (JavaMultiUpload.aspx) of "Upload|page|default page|default part|language|web" (PageSearchNew,
// replacing) or "Upload|page|temporary folder|language|web" (File_Directory_Search)
function openMultiUpload(parameter) {
    var p = parameter.split('|'), url = 'JavaMultiUpload.aspx?pageId=' + p[1];
    if (p.length > 5) url += '&defaultPageId=' + p[2] + '&defaultPartId=' + p[3] + '&lang=' + p[4] + '&isReplace=1';
    else url += '&defaultPageId=&defaultPartId=&lang=' + p[3] + '&Temp4FileDirectorySearch=' + encodeURIComponent(p[2]);
    window.open(url, 'MultiUpload', 'scrollbars=yes,resizable=yes,width=650,height=500');
}
// where an image is used (ImageDetail.aspx; folder, file and referring file Base64)
function showImageDetail(lang, folder, file, refer) {
    window.open('ImageDetail.aspx?lang=' + lang + '&folder=' + encodeURIComponent(folder) + '&file=' + encodeURIComponent(file) + '&refer=' + encodeURIComponent(refer || ''),
        'Detail', 'scrollbars=yes,resizable=yes,width=600,height=400');
}
// the link dialogs' preview: the chosen page's address, else the address typed
function openURL() {
    var intern = document.getElementById('InternRadioButton');
    window.open(intern && intern.checked ? document.getElementById('PreviewURL').value : document.getElementById('URLTextBox').value, 'URLPreview');
}

// 005 Theme.RenderScript: a blog entry's theme tree (005 Tree.BuildTree: the list ul#ul<field> of boxes whose value is a
// theme's id, with data-parent-id and data-has-child) keeps the ticked themes in the hidden field <field> as a comma list.
// A box ticked ticks the themes above it, one cleared clears those below it; an iconsublist link shows or hides a theme's
// sub-themes. The list of a locked field is marked disabled: its boxes are.
function InsTree(options) { this.HidSourceEId = options.HidSourceEId; }
InsTree.prototype.Init = function () {
    var hidden = document.getElementById(this.HidSourceEId), list = document.getElementById('ul' + this.HidSourceEId);
    if (!hidden || !list) return;
    var boxes = list.querySelectorAll('input[type=checkbox]'), links = list.querySelectorAll('a.iconsublist'), i;
    var tick = function (box, on) {
        box.checked = on;
        var related = on ? list.querySelectorAll('input[value="' + box.getAttribute('data-parent-id') + '"]')
            : box.getAttribute('data-has-child') == '1' ? list.querySelectorAll('input[data-parent-id="' + box.value + '"]') : [];
        for (var j = 0; j < related.length; j++) tick(related[j], on);
    };
    var store = function () {
        var ids = [];
        for (var j = 0; j < boxes.length; j++) if (boxes[j].checked) ids.push(boxes[j].value);
        hidden.value = ids.join(',');
    };
    for (i = 0; i < boxes.length; i++) {
        boxes[i].disabled = list.hasAttribute('disabled');
        boxes[i].addEventListener('change', function () { tick(this, this.checked); store(); });
    }
    for (i = 0; i < links.length; i++) links[i].addEventListener('click', function () {
        var sub = this.parentNode.getElementsByTagName('ul')[0];
        sub.style.display = sub.style.display == 'none' ? 'block' : 'none';
    });
};
// 005 ProcessBase.RenderEditorHtml: a workflow task's planned date (its box as a jQuery object), checked as it is typed:
// empty or a day as dd.mm.yyyy (the task's DATE_FORMAT), else the box is marked red
function doDateValidation(box) {
    var m = /^(\d{2})\.(\d{2})\.(\d{4})$/.exec(box.val()), day = m && new Date(m[3], m[2] - 1, m[1]);
    box.css('border-color', box.val() == '' || (day && day.getDate() == m[1] && day.getMonth() == m[2] - 1) ? '' : 'red');
}
