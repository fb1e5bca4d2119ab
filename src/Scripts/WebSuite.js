// Client script of the site's pages: frame and tab navigation, pick lists, printing.

// The site's root, taken from where this script was loaded (root/Scripts/WebSuite.js).
var gs_Root = (function () {
    var scripts = document.getElementsByTagName('script');
    var src = scripts[scripts.length - 1].src;
    return src.substring(0, src.lastIndexOf('/Scripts/') + 1);
})();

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

// A navigator opens its explorer page on a tab: the explorer loads the tab's page itself. Called
// from a button's or link's click, it cancels the control's own postback, which would replace
// this navigation.
function OpenTabbedPage(url, tab, panel) {
    if (window.event && window.event.type == 'click') window.event.preventDefault();
    window.location.href = gs_Root + url + '?tabname=' + encodeURIComponent(panel);
}

// An explorer shows a tab's page in its work area. Returning false keeps the link from posting back.
function showPage(link, url) {
    document.getElementById('objiframe').src = url;
    return false;
}
var showTEPages = showPage, showListExplorerPages = showPage, showBillingPages = showPage,
    showManagementExpPages = showPage, showAccExplorerPages = showPage;

// Pop-up windows.
function OpenPage(url, name) {
    window.open(url, name, 'status=1,resizable=1,scrollbars=1,width=800,height=600');
}
function OpenPageFixed(url, name, width, height, scroll) {
    window.open(url, name, 'status=1,resizable=0,scrollbars=' + scroll + ',width=' + width + ',height=' + height);
}
function OpenCustomizedPage(url, name, features) {
    window.open(url, name, features);
}

// Close buttons return to the main page; Logout ends the session.
function LogoutNavigator() {
    if (window.opener && top === window) window.close();  // a pop-up window closes
    else top.location.href = gs_Root + 'wbFrmMain.aspx';
}
function Logout() {
    if (window.event && window.event.type == 'click') window.event.preventDefault();  // as OpenTabbedPage
    top.location.href = gs_Root + 'Mobile/Default.aspx?Action=Logout';
}

// Pick list: puts the chosen ID into the opener's box (which posts back on change) and closes.
function updateWin(value, txtBox, viewBy, boxName, link) {
    var doc = window.opener.document;
    var box = doc.getElementById(boxName) || doc.getElementById(txtBox);
    box.value = value;
    if (box.onchange) box.onchange();
    window.close();
}

// A pop-up that changed the opener's data asks it to show it again, with a plain request (a
// reload would post the opener's last form again).
function RefreshOpener() {
    window.location.replace(window.location.href);
}

// Printouts: the time card prints itself; the expense log opens its printout.
function PrintTEReport(view, source) {
    window.print();
    return false;
}
function PrintELReport(source) {
    var query = '?Source=' + encodeURIComponent(source);
    // The printout's own "Show Memos" shows it again with the memos.
    if (/wbfrmPrintEL\.aspx$/i.test(window.location.pathname)) window.location.href = 'wbfrmPrintEL2.aspx' + query;
    else window.open('wbfrmPrintEL.aspx' + query, 'PrintEL', 'status=1,resizable=1,scrollbars=1,width=900,height=700');
    return false;
}

// Time card: choosing the employee, project or vendor posts the box back.
function cmbEmpProj_onchange() {
    __doPostBack('txtEmpProj', '');
}

// Time card and expense log: Find opens the search page.
function FindScreen() {
    OpenCustomizedPage(gs_Root + 'Wbfrm_Find.aspx', 'FindScreen', 'status=1,top=20,left=70,toolbar=0,width=589,height=500,scrollbars=1,resizable=1');
}

// Date links: set a day, month and year list to today, or one day on or back. The server reads
// the lists with the next postback.
function ChangeDate2(day, month, year, action) {
    var d = document.getElementById(day), m = document.getElementById(month), y = document.getElementById(year);
    var date = action == 'today' ? new Date() : new Date(y.value, m.value - 1, d.value);
    if (action == 'next') date.setDate(date.getDate() + 1);
    if (action == 'previous') date.setDate(date.getDate() - 1);
    d.value = date.getDate();
    m.value = date.getMonth() + 1;
    y.value = date.getFullYear();
}

// Typing an ID hides the match list of the autocomplete when the box is left.
function hideListbox(list) {
    var box = document.getElementById(list);
    if (box) box.style.display = 'none';
}
var hideListboxGen = hideListbox;

// Expense log: a paid expense is reimbursable (the server stores it so), and an expense that is
// not reimbursable is not paid (Paid is unticked by a click, which posts it back).
function isPaid() {
    if (document.getElementById('chkPaid').checked) document.getElementById('chkReimb').checked = true;
}
function isReimb() {
    var paid = document.getElementById('chkPaid');
    if (!document.getElementById('chkReimb').checked && paid.checked) paid.click();
}

// Bill review: a changed discount or retainer lowers the net bill by the change, a changed tax
// raises it; the server saves the net bill as posted.
function BillEdited(id) {
    var box = document.getElementById(id), sign = { txtDiscount: -1, txtRetainer: -1, txtMST: 1, txtMET: 1 }[id];
    var before = parseFloat(box.getAttribute('data-before') || box.defaultValue) || 0;
    box.setAttribute('data-before', box.value);
    if (!sign) return;
    var net = document.getElementById('txtNetBill');
    net.value = Math.round(((parseFloat(net.value) || 0) + sign * ((parseFloat(box.value) || 0) - before)) * 100) / 100;
}

// Submit page: the person list applies only to "submit to".
function EnableRB() {
    document.getElementById('cmbEmp').disabled = !document.getElementById('rbSubmitTo').checked;
}

// Simple time card and expense log: a changed cell marks the grid dirty; a button then posts
// back asking the page to save the changes first ("Save").
function SimpleTEOnChange(box) {
    document.getElementById('txtHiddenIsDirty').value = '1';
}
function BeforePostBack(button) {
    var dirty = document.getElementById('txtHiddenIsDirty');
    __doPostBack(button.name || button.id, dirty && dirty.value == '1' ? 'Save' : '');
    return false;
}
function DisableSave() {
    return true;
}

// Expense log: the server's answer to the expense code check (RaiseCallbackEvent) says whether
// the expense code carries a memo.
function ReceiveServerData(result, context) {
    if (result == 'true') alert('This expense code has a memo.');
}

// Billing schedule: an amount or percentage box recalculates the other boxes on the server.
function calculateValues(field) {
    __doPostBack('calTotalAmt', field);
}

// Vendor bills: OK on the unbilled time and expense list, or on the purchase orders received
// without a bill, tells the page in its hidden field whether any row is ticked.
function chkUnbilledTE() {
    return markChecked('grdFrmTE', 'HiddenFieldUnbilledTE');
}
function chkUnbilledRI() {
    return markChecked('gridPORecv', 'HiddenFieldUnReceivedPOs');
}
function markChecked(grid, field) {
    var boxes = document.getElementsByTagName('input'), any = false;
    for (var i = 0; i < boxes.length; i++) {
        if (boxes[i].type == 'checkbox' && boxes[i].id.indexOf(grid + '_') == 0 && boxes[i].checked) any = true;
    }
    document.getElementById(field).value = any ? 'True' : 'False';
    return true;
}
