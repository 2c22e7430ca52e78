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
