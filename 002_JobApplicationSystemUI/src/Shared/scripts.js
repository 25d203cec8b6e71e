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

// Images of the desktop tables: the hover preview is not shown, the image stands in the row itself.
var gPersist = false;
function SaveMousePosition(e) { }
function delayRolloverPopup(code, delay) { }
function detailRolloverPopupClose() { }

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
