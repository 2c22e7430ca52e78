// Client functions that several screens of the CU back end (/ContentUpdate) call; the pages that call them include this file.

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
