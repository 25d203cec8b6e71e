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
