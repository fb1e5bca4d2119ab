// Client script of the site's pages: frame and tab navigation.

// Opens a module navigator in the main page's work area. Returning false keeps the link from
// posting back.
function showNavigator(link, url) {
    document.getElementById('objiframe').src = url.replace(/\\/g, '/').replace(/^\//, '');
    return false;
}

// Report viewer: prints the report window.
function PrintReport() {
    window.print();
}

// Report viewer: shows or hides the e-mail format list.
function ShowObject(id) {
    document.getElementById(id).style.display = '';
}
function HideObject(id) {
    document.getElementById(id).style.display = 'none';
}

// Report viewer: opens the e-mail page for the report in the format chosen in the list.
function OpenEmail(id, title, fileName) {
    var list = document.getElementById(id);
    window.open('frmGlobalEmail.aspx?EasyName=' + encodeURIComponent(title) + '&EmailType=' + list.value +
        '&FileName=' + encodeURIComponent(fileName), 'Email', 'status=1,resizable=1,width=600,height=500');
    HideObject(id);
}

// E-mail page: nothing to check before sending; after sending, says so and closes the window.
function CheckBeforeSend() {
    return true;
}
function CheckAfterSend(win) {
    alert('The e-mail has been sent.');
    win.close();
}
