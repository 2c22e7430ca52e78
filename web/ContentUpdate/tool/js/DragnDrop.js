// A page's arrange mode (005 Page.DragNDropScript loads it as /contentupdate/tool/js/DragnDrop.js): the parts of 044's
// placeholders (CUPlaceholder without a CULibrary) and of the part library (CUContainerLibrary) are dragged onto a
// placeholder or the library's trash; the drop goes to the back end's DragNDropManager.ashx (CUControlId, CUSourceId:
// the placeholder it comes from, 0 the library, -2 a copy of it; CUTargetId: the placeholder, -1 the trash; Position),
// and the page shows anew.
var dragSourceId = null;
var dragControlId = null;

function Control_MouseDown(element) {
    element.draggable = true;
}

function Control_DragStart(sourceId, controlId, element) {
    dragSourceId = sourceId;
    dragControlId = controlId;
    event.dataTransfer.setData('Text', controlId);
}

function Control_Drag() {
    // the browser moves the part's image; the placeholders take it
}

function Control_DragEnd() {
    dragSourceId = null;
    dragControlId = null;
}

function PlaceHolder_DragEnter(element) {
    if (dragControlId == null) return;
    element.style.backgroundColor = '#e0e0e0';
    event.preventDefault();
}

function PlaceHolder_DragOver(element) {
    if (dragControlId != null) event.preventDefault();
}

function PlaceHolder_DragLeave(element) {
    element.style.backgroundColor = '';
}

function PlaceHolder_Drop(targetId, element) {
    if (dragControlId == null) return;
    event.preventDefault();
    element.style.backgroundColor = '';
    // the part goes after the parts whose middle stands above the pointer
    var position = 1;
    for (var i = 0; i < element.childNodes.length; i++) {
        var part = element.childNodes[i];
        if (part.getAttribute && part.getAttribute('onDragStart') && part.getAttribute('onDragStart').indexOf(',' + dragControlId + ',') < 0) {
            var box = part.getBoundingClientRect();
            if (box.top + box.height / 2 < event.clientY) position++;
        }
    }
    var request = new XMLHttpRequest();
    request.open('GET', '/ContentUpdate/tool/DragNDropManager.ashx?CUControlId=' + dragControlId + '&CUSourceId=' + dragSourceId + '&CUTargetId=' + targetId + '&Position=' + position, false);
    request.send(null);
    Control_DragEnd();
    if (request.responseText != '') location.reload();
}

function LibraryFolder_Click(folderId) {
    var url = location.href.replace(/([?&])LibraryFolderId=[^&]*&?/, '$1').replace(/[?&]$/, '');
    location.href = url + (url.indexOf('?') < 0 ? '?' : '&') + 'LibraryFolderId=' + folderId;
}
