// Functions the server code emits into the pages (startup scripts and onclick attributes).

// Save buttons: remembers the first click, so that a second click while the form is
// being sent is told to wait instead of sending the form again.
function SubmitHRefOnce(element, message) {
    if (element.getAttribute("data-submitted") === "true") {
        if (message) { alert(message); }
        return false;
    }
    element.setAttribute("data-submitted", "true");
    return true;
}

// Shows the popup panel of the given id when the page has one.
function openPopupPage(id) {
    var panel = document.getElementById(id);
    if (panel) { panel.style.display = "block"; }
}

// A page opened as a popup (RedirectStyle=Popup) gets a bar with a close link.
function QPopupCreateHeader() {
    if (document.getElementById("QPopupHeader")) { return; }
    var bar = document.createElement("div");
    bar.id = "QPopupHeader";
    bar.className = "popupheader";
    var close = document.createElement("a");
    close.href = "#";
    close.appendChild(document.createTextNode("Close"));
    close.onclick = function () { closePopupPage(); return false; };
    bar.appendChild(close);
    document.body.insertBefore(bar, document.body.firstChild);
}

// Closes a page that was opened as a popup: its window, its frame, or goes back.
function closePopupPage() {
    if (window.opener && !window.opener.closed) {
        window.close();
    } else if (window.frameElement) {
        window.frameElement.style.display = "none";
    } else {
        window.history.back();
    }
}

// Date boxes call this on every key press with the culture's short date pattern. The server
// parses and checks the date when the form is saved; nothing is changed while typing.
function DateFormat(field, value, e, pattern) {
    return true;
}

// Many-to-many check boxes of the desktop tables: each tick or untick is kept in the add or remove
// list (a JSON list of items in the table's hidden fields) until the table is saved; undoing a
// change takes the value back out of the other list.
function AddRemoveValuesForMTM(checkId, addId, removeId, value) {
    var add = document.getElementById(addId), remove = document.getElementById(removeId);
    var to = document.getElementById(checkId).checked ? add : remove, from = to === add ? remove : add;
    var read = function (field) { return field.value ? JSON.parse(field.value).Items : []; };
    var write = function (field, items) { field.value = items.length ? JSON.stringify({ Items: items }) : ""; };
    var others = read(from).filter(function (item) { return item.Value !== value; });
    if (others.length < read(from).length) {
        write(from, others);
    } else {
        write(to, read(to).concat([{ Text: value, Value: value, Selected: true }]));
    }
}

// Hover previews of the desktop controls (a record's image, the whole text of a shortened field): the
// mouse-over saves the mouse position and calls the page method after the delay; its answer (title,
// close text, content, persist, width, height, scroll bar) shows in a box near the mouse. Mouse-out
// closes the box unless the element was clicked (gPersist); the box's close link always does.
var gPersist = false;
var gMouseX = 0, gMouseY = 0, gRolloverTimer = null;
function SaveMousePosition(e) {
    gMouseX = e.pageX;
    gMouseY = e.pageY;
}
function delayRolloverPopup(code, delay) {
    clearTimeout(gRolloverTimer);
    gRolloverTimer = setTimeout(code, delay);
}
function detailRolloverPopupClose() {
    clearTimeout(gRolloverTimer);
    var box = document.getElementById("RolloverPopup");
    if (box && !gPersist) { box.parentNode.removeChild(box); }
}
function PopupDisplayWindowCallBackWith20(result) {
    var old = document.getElementById("RolloverPopup");
    if (old) { old.parentNode.removeChild(old); }
    gPersist = gPersist || result[3];
    var box = document.createElement("div");
    box.id = "RolloverPopup";
    // 20 pixels right of and below the mouse, or left of it where the window ends.
    var left = gMouseX + 20 + result[4] > window.pageXOffset + document.documentElement.clientWidth ? gMouseX - 20 - result[4] : gMouseX + 20;
    box.style.cssText = "position:absolute;z-index:1000;background:#fff;border:1px solid #888;padding:4px;left:" + Math.max(left, 0) +
        "px;top:" + (gMouseY + 20) + "px;width:" + result[4] + "px;max-height:" + result[5] + "px;overflow:" + (result[6] ? "auto" : "hidden");
    box.innerHTML = "<div class=\"popupheader\"><b style=\"float:left\">" + result[0] + "</b><a href=\"#\"></a></div><div>" + result[2] + "</div>";
    var close = box.getElementsByTagName("a")[0];
    close.appendChild(document.createTextNode(result[1]));
    close.onclick = function () { gPersist = false; detailRolloverPopupClose(); return false; };
    document.body.appendChild(box);
}

// Opens url in a pop-up window for the element (a field, or a table's postback tracker); with
// postBack, the page posts back as "ChildWindowPostBack" once the pop-up is closed, so that its
// tables show what the pop-up saved.
function initializePopupPage2(element, url, postBack, e) {
    var popup = window.open(url, "_blank", "width=700,height=500,resizable=yes,scrollbars=yes");
    if (postBack && popup) {
        var timer = setInterval(function () {
            if (popup.closed) {
                clearInterval(timer);
                __doPostBack("ChildWindowPostBack", "");
            }
        }, 500);
    }
    return false;
}

// Quick selectors. A list field of a page opens its selector page as a pop-up window; the
// selector keeps the records picked in its QSSelection list and hands them back to the field.
function initializePopupPage(field, url, autoPostBack, e) {
    window.quickSelectorPostBack = window.quickSelectorPostBack || {};
    window.quickSelectorPostBack[field.id] = autoPostBack;
    var popup = window.open(url, "QuickSelector", "width=640,height=600,resizable=yes,scrollbars=yes");
    if (popup) { popup.focus(); }
    if (e && e.preventDefault) { e.preventDefault(); }
    return false;
}

// Shows the hint in an empty search box.
function setSearchBoxText(hint, id) {
    var box = document.getElementById(id);
    if (box && box.value === "") {
        box.value = hint;
        box.className = "Search_InputHint";
    }
}

// The selector page's list of the records picked (QSSelection); it names the opener's field.
function quickSelectionList() {
    return document.querySelector("select[data-target]");
}

// Empties the list of the records picked and unmarks their rows.
function emptyQuickSelection(list) {
    list.options.length = 0;
    var rows = document.getElementsByClassName("QStrSelected");
    for (var i = rows.length - 1; i >= 0; i--) { rows[i].className = ""; }
}

// A row of the selector: in a multiple selection list the row's record is added or removed,
// in a single one it replaces the record picked.
function selectorMultiSelectRowClick(row, listId, value, text) {
    var list = document.getElementById(listId);
    if (!list.multiple) { emptyQuickSelection(list); }
    for (var i = 0; i < list.options.length; i++) {
        if (list.options[i].value === value) {
            list.remove(i);
            row.className = "";
            return;
        }
    }
    list.options[list.options.length] = new Option(text, value, true, true);
    row.className = "QStrSelected";
}

// Clear: empties the records picked; a single selection then hands the opener the empty value.
function ClearSelection() {
    var list = quickSelectionList();
    emptyQuickSelection(list);
    if (!list.multiple) { CommitSelection(); }
}

// Selects the records picked (the empty value when there are none) in the opener's field,
// adding those it lacks; fires the field's change when its page asked for AutoPostBack; closes.
function CommitSelection() {
    var list = quickSelectionList();
    var targetId = list.getAttribute("data-target"), emptyValue = list.getAttribute("data-emptyvalue");
    var w = window.opener;
    var field = w && !w.closed ? w.document.getElementById(targetId) : null;
    if (field) {
        var picked = [];
        for (var i = 0; i < list.options.length; i++) { picked.push([list.options[i].value, list.options[i].text]); }
        if (picked.length === 0 && emptyValue) { picked.push([emptyValue, list.getAttribute("data-emptydisplaytext")]); }
        for (i = 0; i < field.options.length; i++) { field.options[i].selected = false; }
        for (var p = 0; p < picked.length; p++) {
            var option = null;
            for (i = 0; i < field.options.length; i++) {
                if (field.options[i].value === picked[p][0]) { option = field.options[i]; }
            }
            if (!option) {
                option = w.document.createElement("option");
                option.value = picked[p][0];
                option.text = picked[p][1];
                field.appendChild(option);
            }
            option.selected = true;
        }
        if (w.quickSelectorPostBack && w.quickSelectorPostBack[targetId]) {
            var change = w.document.createEvent("HTMLEvents");
            change.initEvent("change", true, false);
            field.dispatchEvent(change);
        }
    }
    closePopupPage();
}
