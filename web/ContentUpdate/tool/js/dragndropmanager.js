// 044's CULibrary in a page's arrange mode, on prototype and script.aculo.us: the page's script sets managerurl (013's
// DragNDropManager.ashx), layouturl (LayoutManager.ashx) and deleteQuestion, and hands these functions to its
// Draggables and Droppables. A part (id "Container<id>" in the library, "<placeholder>Container<id>" in a placeholder)
// names itself in its attribute container and where it comes from in sourceid (its placeholder, 0 the library, -2 a copy
// of it); a placeholder names itself in targetid, the trash -1. The manager answers what it changed, and the page then
// shows anew.

function ManagerDrop(element, targetId) {
    var position = 1;
    for (var e = element.previousSibling; e != null; e = e.previousSibling) {
        if (e.getAttribute && e.getAttribute('container')) position++;
    }
    var request = new XMLHttpRequest();
    request.open('GET', managerurl + '?CUControlId=' + element.getAttribute('container') + '&CUSourceId=' + element.getAttribute('sourceid') +
        '&CUTargetId=' + targetId + '&Position=' + position + '&ElementId=' + element.id, false);
    request.send(null);
    element.setAttribute('sourceid', targetId);
    if (request.responseText != '') location.reload();
}

// a part dropped on a placeholder
function ContainerDrop(element, dropon, event) {
    if (element.parentNode != dropon) dropon.appendChild(element);
    ManagerDrop(element, dropon.getAttribute('targetid'));
}

// the end of a library part's drag: a placeholder's list that took it in keeps it; else it goes back to the library
function elementRetour(element) {
    var targetId = element.parentNode.getAttribute('targetid');
    if (targetId == null || targetId == '-1') return true;
    if (element.getAttribute('sourceid') != targetId) ManagerDrop(element, targetId);
    return false;
}

function TrashDrop(element, dropon, event) {
    if (confirm(deleteQuestion)) ManagerDrop(element, -1);
}

// the library stays where it is dragged
function LibraryDrag(element) {
    return false;
}

// the library's place is kept for the next pages (the manager's cookies libraryX, libraryY)
function PinLibrary() {
    var library = document.getElementById('Library');
    var request = new XMLHttpRequest();
    request.open('GET', managerurl + '?LibraryX=' + library.offsetLeft + 'px&LibraryY=' + library.offsetTop + 'px', false);
    request.send(null);
}

function ChangeLayout(template, pageId) {
    var request = new XMLHttpRequest();
    request.open('GET', layouturl + '?template=' + encodeURIComponent(template) + '&page=' + pageId, false);
    request.send(null);
    if (request.responseText == 'reload') location.reload();
}

function Folder_Click(folderId) {
    var folder = document.getElementById('folder' + folderId);
    folder.style.display = folder.style.display == 'none' ? '' : 'none';
}
