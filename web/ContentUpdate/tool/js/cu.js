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
    if (!el || el.type != 'submit') form.submit();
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
function newColumn(objectSetId) { var form = cuForm(); cuField(form, 'ObjectSetID', objectSetId); form.submit(); }
function sendClick(column) {
    clearTimeout(cuSortTimer);
    var form = cuForm();
    if (!form.elements['ObjectsetColumn']) return;
    cuField(form, 'ObjectsetColumn', column);
    form.submit();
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
