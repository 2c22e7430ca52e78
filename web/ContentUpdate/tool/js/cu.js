// The CU back end's client functions that several of its screens call (013, 039, 005's fields); each opens the page
// that the code has for it, with the query string that page reads.

// 005 Field.Editor and FieldHistory register each rich-text field here (wysiwygArray: the simple editor, wysiwyg.aspx;
// wysiwyg10Array: wysiwyg10.aspx); before the form posts, each editor's text goes into the hidden field of its name
var wysiwygArray = [], wysiwyg10Array = [];
document.addEventListener('DOMContentLoaded', function () {
    var form = document.forms[0];
    if (form) form.addEventListener('submit', function () {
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
    });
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
