// The pages' shared client script: key filters, list-screen selection, panels, messages, pop-ups and
// the small calculators that 004's code-behind writes into its pages (Attributes.Add, OnClientClick,
// registered script blocks).

// The application's root URL, taken from this file's own address (pages sit at the root or one folder down).
var gs_AppRoot = (function () {
    var s = document.getElementsByTagName('script');
    for (var i = s.length - 1; i >= 0; i--) {
        if (/INC\/clientScripts\.js/i.test(s[i].src)) return s[i].src.replace(/INC\/clientScripts\.js.*$/i, '');
    }
    return '/';
})();

function gf_El(id) { return typeof id == 'string' ? document.getElementById(id) : id; }
function gf_Val(id) { var e = gf_El(id); return e ? e.value : ''; }
function gf_Num(v) { var n = parseFloat(String(v == null ? '' : v).replace(/[^0-9.\-]/g, '')); return isNaN(n) ? 0 : n; }
function gf_Key(e) { e = e || window.event; return e.which || e.keyCode || e.charCode; }
function gf_IsControlKey(k) { return k < 32; }
function gf_Decimals() { var d = gf_El('txtDecPlaces'); return d && d.value != '' && !isNaN(d.value) ? parseInt(d.value, 10) : 2; }
function gf_Open(url, name, w, h, scroll) {
    var win = window.open(url, name || '_blank', 'status=0,top=20,left=70,toolbar=0,width=' + (w || 800) + ',height=' + (h || 600) + ',scrollbars=' + (scroll == 0 ? 0 : 1) + ',resizable=1');
    if (win) win.focus();
    return win;
}

// ---- key filters (onkeypress: return false drops the key) ----
function gf_KeyAllowed(e, re) { var k = gf_Key(e); return gf_IsControlKey(k) || re.test(String.fromCharCode(k)); }
function NumericOnly(e) { return gf_KeyAllowed(e, /[0-9.\-]/); }
function NumericPhoneOnly(e) { return gf_KeyAllowed(e, /[0-9]/); }
function NoOnly(el) { el.value = el.value.replace(/[^0-9]/g, ''); }
function AphabetsOnly(e) { return gf_KeyAllowed(e, /[A-Za-z ]/); }
function AlphaNumericOnly(e) { return gf_KeyAllowed(e, /[^'"<>\\|`~^]/); }
function myAlphaNumericOnly(e) { return AlphaNumericOnly(e); }
function AlphaNumericMemoOnly(e) { return gf_KeyAllowed(e, /[^<>]/); }
function AlphaNumericPhoneOnly(e) { return gf_KeyAllowed(e, /[A-Za-z0-9 ()+\-.]/); }
function checkPhoneFax(e) { return gf_KeyAllowed(e, /[0-9 ()+\-.xX]/); }
function MinTimeFormat(e) { return gf_KeyAllowed(e, /[0-9:.]/); }
function GetItemsCL(e) { return true; }
function MaskItems(e) { return true; }
function catchTab(e) { return true; }
function FocusOnTabOut(id, e) { if (gf_Key(e) == 9 && gf_El(id)) { gf_El(id).focus(); if (e.preventDefault) e.preventDefault(); return false; } return true; }

// ---- text clean-up on blur ----
function CleanString(el) { if (el && el.value != null) el.value = el.value.replace(/['"<>\\|`~^]/g, '').replace(/^\s+|\s+$/g, ''); }
function CleanStringMemoNotes(el) { if (el && el.value != null) el.value = el.value.replace(/[<>]/g, ''); }
function BQOnBlur(el) { CleanString(el); }
function checklength(el, max) { if (el.value.length > parseInt(max, 10)) { alert('Only ' + max + ' characters are allowed.'); el.value = el.value.substring(0, parseInt(max, 10)); } }
function textLimit(el, max) { if (el.value.length > max) el.value = el.value.substring(0, max); }
function changeColor(el) { if (el.style.color.toLowerCase() == 'lightgray' || /^Search/.test(el.value)) { el.value = ''; el.style.color = 'black'; } }
function insertTimeStamp(id, pattern) {
    var el = gf_El(id); if (!el || el.readOnly || el.disabled) return;
    var d = new Date(), h = d.getHours(), p = pattern || 'M/d/yyyy h:mm tt';
    var map = { yyyy: d.getFullYear(), MM: ('0' + (d.getMonth() + 1)).slice(-2), M: d.getMonth() + 1, dd: ('0' + d.getDate()).slice(-2), d: d.getDate(),
        HH: ('0' + h).slice(-2), H: h, hh: ('0' + ((h + 11) % 12 + 1)).slice(-2), h: (h + 11) % 12 + 1, mm: ('0' + d.getMinutes()).slice(-2), ss: ('0' + d.getSeconds()).slice(-2), tt: h < 12 ? 'AM' : 'PM' };
    var stamp = p.replace(/yyyy|MM|M|dd|d|HH|H|hh|h|mm|ss|tt/g, function (t) { return map[t]; });
    el.value = stamp + ' ' + el.value; el.focus();
}

// ---- numbers and rates ----
function Focused(el) { el.setAttribute('data-prev', el.value); if (el.select) el.select(); }
function FocusedTEandEL(el) { Focused(el); }
function RestorePreviousTax(el) { if (el.value == '' || isNaN(el.value)) el.value = el.getAttribute('data-prev') || '0'; }
// The value as typed goes into the box's hdnActual… field: the expense log's save reads that field before the box, which is then rounded.
function fp_SaveActualValues(el) { var h = gf_El(el.id.replace(/^txt/, 'hdnActual')); if (h) h.value = el.value; }
function fp_SaveActualChargeAmount(el) { var h = gf_El('hdnActualChargeAmt'); if (h) h.value = el.value; }
function gf_Actual(id) { var h = gf_El(id.replace(/^txt/, 'hdnActual')); return gf_Num(h && h.value !== '' ? h.value : gf_Val(id)); }
function RatesEdited(id, dec) { var el = gf_El(id); if (!el) return; var n = dec == null || dec === '' ? gf_Decimals() : parseInt(dec, 10); el.value = gf_Num(el.value).toFixed(n); }
function EnforceNumberOfGlobalDecimals(el, kind) { if (el && el.type == 'text') el.value = gf_Num(el.value).toFixed(gf_Decimals()); }
function CheckDecimalChar(id, kind, dec) { RatesEdited(id, kind == 'BRMULT' ? 2 : dec); }
function validateNumbers(el) { if (el.value != '' && isNaN(el.value)) { alert('Please enter a valid number.'); el.value = el.getAttribute('data-prev') || '0'; } }
function CheckNumeric(el) { validateNumbers(el); }
function CheckOverFlow(el) { if (gf_Num(el.value) > 999999999) { alert('The value is too large.'); el.value = '0'; } }
function ValidateForNumerical(id) { var el = gf_El(id); if (el && /[^0-9.\-]/.test(el.value)) el.value = el.value.replace(/[^0-9.\-]/g, ''); return true; }
function IsNumeric2(el) { if (/[^0-9.]/.test(el.value)) el.value = el.value.replace(/[^0-9.]/g, ''); return true; }
function IsValidNo(el) { if (el.value == '' || isNaN(el.value) || parseInt(el.value, 10) < 1) { alert('Please enter a number greater than 0.'); el.value = '1'; } }
function currencyValidate(v) { return String(v).replace(/[^0-9.\-]/g, ''); }
function PercentageValidation(el) { IsNumeric2(el); if (gf_Num(el.value) > 100) el.value = '100'; }
function textPercentComplete(el) { PercentageValidation(el); }
function markupValid(el) { if (el.value != '' && isNaN(el.value)) { alert('Please enter a valid markup.'); el.value = '0'; } }
function validate(id) { markupValid(gf_El(id)); }
function chkOverHeadMult(id) { RatesEdited(id, 2); }
function ValidRetainer(el) { el.value = gf_Num(el.value).toFixed(gf_Decimals()); }
function FillEmpOTRates(fromId, toId) { var t = gf_El(toId); if (t && gf_Num(t.value) == 0) t.value = (gf_Num(gf_Val(fromId)) * 1.5).toFixed(gf_Decimals()); }
function SetDefaltValue(v) { var el = gf_El('txtMinTIncVal'); if (el && (v == '' || isNaN(v))) el.value = '0'; }

// ---- email and web addresses ----
function validateEmail(el, open) {
    var v = el.value.replace(/^\s+|\s+$/g, '');
    if (v == '') return true;
    if (!/^[^@\s]+@[^@\s]+\.[^@\s]+$/.test(v)) { alert('Please enter a valid e-mail address.'); return false; }
    if (open === true) window.location.href = 'mailto:' + v;
    return true;
}
function OpenDefaultEmailClient(el, e) { if (gf_Key(e) == 13) { validateEmail(el, true); return false; } return true; }
function ValidateUrlOnly(el) { var v = el.value; if (v != '' && !/^(https?:\/\/)?[^\s.]+\.[^\s]+$/i.test(v)) { alert('Please enter a valid web address.'); return false; } return true; }
function ValidateUrl(el, open) { if (!ValidateUrlOnly(el)) return false; if (open === true && el.value != '') window.open(/^https?:/i.test(el.value) ? el.value : 'http://' + el.value); return true; }
function OpenURL(el, e) { if (gf_Key(e) == 13) { ValidateUrl(el, true); return false; } return true; }

// ---- button images ----
function btn_onmouseover(img, src) { img.src = src; }
function btn_onmouseout(img, src) { img.src = src; }

// ---- grids: ticks and list screens ----
function gf_GridBoxes(gridId, name) {
    var g = gf_El(gridId), out = [];
    if (!g) return out;
    var ins = g.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (ins[i].type == 'checkbox' && (ins[i].id.slice(-name.length) == name || ins[i].name.slice(-name.length) == name)) out.push(ins[i]);
    return out;
}
function selectAllChk(headerId, name, gridId) { var h = gf_El(headerId), b = gf_GridBoxes(gridId, name); for (var i = 0; i < b.length; i++) if (!b[i].disabled) b[i].checked = h.checked; }
function fp_setRowHdnApprovalStatus_OnSelectAll(headerId, name, gridId, col, hdnName) {
    var b = gf_GridBoxes(gridId, name);
    for (var i = 0; i < b.length; i++) fp_setRowHdnApprovalStatus_OnCheckChange(b[i]);
}
function fp_setRowHdnApprovalStatus_OnCheckChange(chk) {
    var row = chk; while (row && row.tagName != 'TR') row = row.parentNode;
    if (!row) return true;
    var ins = row.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (ins[i].type == 'hidden' && /HdnApprovalS/i.test(ins[i].id)) ins[i].value = chk.checked ? '2' : '1';
    return true;
}
function gfConfirm(chkId) { return confirm('Are you sure you want to delete the selected record(s)?'); }
function getRow(el, id) { return confirm('Are you sure you want to delete this record?'); }
// A click on a list row ticks or unticks its ID in hidSelectedRow ("_ID1_ID2"); a hover with CTRL held ticks it too.
function SaveSelectedIds(imgId, id, e, hover) {
    e = e || window.event;
    var src = e.target || e.srcElement;
    if (hover && !e.ctrlKey) return;
    if (!hover && src && (src.id == imgId || (src.tagName == 'A' && src.href.indexOf('javascript:') < 0) || src.tagName == 'INPUT')) return;
    var h = gf_El('hidSelectedRow'), ids = h.value == '' ? [] : h.value.substring(1).split('_'), at = -1;
    for (var i = 0; i < ids.length; i++) if (ids[i] == id) at = i;
    if (at >= 0 && !hover) ids.splice(at, 1); else if (at < 0) ids.push(id);
    h.value = ids.length ? '_' + ids.join('_') : '';
    var row = e.currentTarget || src; while (row && row.tagName != 'TR') row = row.parentNode;
    if (row) row.style.backgroundColor = (at >= 0 && !hover) ? '' : '#c8dcf0';
}
function OpenBatchScreen(url, name, w, h, scroll) {
    if (gf_Val('hidSelectedRow') == '') { alert('Please select at least one record.'); return false; }
    gf_Open(url, name, w, h, scroll);
    return false;
}

// ---- panels and tabs ----
function gf_ShowOnly(show, all) {
    for (var i = 0; i < all.length; i++) { var p = gf_El(all[i]); if (p) p.style.display = all[i] == show ? '' : 'none'; }
}
function showPanel(panelId, tabId) {
    var tabs = document.querySelectorAll('[onclick*="showPanel("]'), all = [];
    for (var i = 0; i < tabs.length; i++) {
        var m = /showPanel\(\s*'([^']+)'\s*,\s*'([^']+)'/.exec(tabs[i].getAttribute('onclick'));
        if (m) { all.push(m[1]); tabs[i].className = m[2] == tabId ? 'TabbedPanelsTabSelected' : 'TabbedPanelsTab'; }
    }
    gf_ShowOnly(panelId, all);
}
function setTextValue(v) { var h = gf_El('HiddenTETab') || gf_El('HiddenField1'); if (h) h.value = v; }
// Employee, Vendor and Client screens: <Screen>General, Rate, Detail(s), Tax, Allowance, Performance, Account(s), Billing.
function gf_ShowScreenPanel(kind) {
    var names = ['General', 'Rate', 'Detail', 'Details', 'Tax', 'Allowance', 'Performance', 'Account', 'Accounts', 'Billing'], pre = ['Employee', 'Vendor', 'Client'];
    for (var p = 0; p < pre.length; p++) for (var n = 0; n < names.length; n++) {
        var el = gf_El(pre[p] + names[n]);
        if (el) el.style.display = (names[n] == kind || names[n] == kind + 's') ? '' : 'none';
    }
}
function showGeneralPanel() { gf_ShowScreenPanel('General'); }
function showRateAllowancePanel() { gf_ShowScreenPanel('Rate'); }
function showDetailPanel() { gf_ShowScreenPanel('Detail'); }
function showTaxPanel() { gf_ShowScreenPanel('Tax'); }
function showAllowancePanel() { gf_ShowScreenPanel('Allowance'); }
function showPerformancePanel() { gf_ShowScreenPanel('Performance'); }
function showAccountPanel() { gf_ShowScreenPanel('Account'); }
function showBillingPanel() { gf_ShowScreenPanel('Billing'); }
function showOtherPanel() { gf_ShowScreenPanel('Details'); }
function gf_showHidePannel(id, left, top) { var p = gf_El(id); if (p) p.style.display = p.style.display == 'none' ? '' : 'none'; }
function openProjectcenter(url, tabId) {
    var f = gf_El('ifProjectHistory'); if (f) f.src = url; else location.href = url;
    var t = gf_El(tabId); if (t) t.className = 'TabbedPanelsTabSelected';
}
function openClientHistory(url) { gf_Open(url, 'History', 800, 600, 1); }
function openProjectHistory(url) { gf_Open(url, 'History', 800, 600, 1); }
function openVendorHistory(url) { gf_Open(url, 'History', 800, 600, 1); }
function ShowObject(id) { var o = gf_El(id); if (o) { o.style.display = ''; o.style.visibility = 'visible'; if (o.focus) o.focus(); } }
function HideObject(id) { var o = gf_El(id); if (o) o.style.display = 'none'; }
function ShowToolTip(id, e) { var el = gf_El(id); if (el) el.title = el.value; }
function HideToolTip() { }
function ShowTooltipOnJOINTINV(ids, e) { var src = (e || window.event); src = src.target || src.srcElement; if (src) src.title = ids; }
function gf_SetDDLToolTip(ddl) { if (ddl.selectedIndex >= 0) ddl.title = ddl.options[ddl.selectedIndex].text; }

// ---- messages and confirmations ----
// 'MID' (a saved or done message) shows in the page without stopping it or catching clicks; any other message is an alert.
function gf_DisplayUpdateAddMessage(msg, kind) {
    if (kind != 'MID' || !document.body) { alert(msg); return; }
    var d = gf_El('divUpdateAddMessage');
    if (!d) { d = document.createElement('div'); d.id = 'divUpdateAddMessage'; d.style.cssText = 'position:fixed;top:0;left:40%;padding:4px 12px;background:#ffffc0;border:1px solid #999;z-index:3000;pointer-events:none'; document.body.appendChild(d); }
    d.innerHTML = ''; d.appendChild(document.createTextNode(msg)); d.style.display = '';
    setTimeout(function () { d.style.display = 'none'; }, 5000);
}
// New messages: the newest unread one opens when the user wants it.
function gf_displayMessageAlert(no, id, outside) { if (id && confirm('You have ' + no + ' new message(s). Do you want to read the latest one?')) gf_Open(gs_AppRoot + 'Message/MessageView.aspx?MessageID=' + encodeURIComponent(id), 'MessageView', 700, 500, 1); }
// Closing a screen: a pop-up closes, a screen in the main frame goes back to Home.
function LogoutNavigator() {
    if (window.opener && !window.opener.closed) { window.close(); return; }
    location.href = gs_AppRoot + 'Home.aspx';
}
function showSecurityAlert(name) { alert('You do not have the security rights to access ' + name + '. Please contact your System Administrator.'); }
function OpenCustomizedPage(url, name, features) { var w = window.open(url, name, features); if (w) w.focus(); }
function OpenWindow(url, name, features) { var w = window.open(url, name, features); if (w) w.focus(); }
// A screen shown over the main page in the frame ifrOverlay (the collections screen's Journal link: url under the
// application's root, show 'true'); that screen hides it again with ('', 'false'). False: the link posts nothing back.
function showHideoverlay(url, show) {
    var f = gf_El('ifrOverlay');
    if (!f) { f = document.createElement('iframe'); f.id = 'ifrOverlay'; f.style.cssText = 'position:fixed;left:5%;top:5%;width:90%;height:90%;background:#fff;z-index:100'; document.body.appendChild(f); }
    if (show == 'true') f.src = gs_AppRoot + url;
    f.style.display = show == 'true' ? '' : 'none';
    return false;
}
// A pop-up (a new budget or estimate, a change, a clone) calls this on its opener when it saved: the screen posts back, where its code picks up
// what the pop-up left. A screen that reads its data on its first load only defines its own, which loads it again.
function RefreshOpener() { document.forms[0].submit(); }
function PrintMe() { window.print(); }
function PrintReport() { window.print(); }
function ff_PrintLog(id) { var d = gf_El(id), w = window.open('', 'PrintLog'); w.document.write(d ? d.innerHTML : ''); w.document.close(); w.print(); }
function CheckAfterSend(w) { alert('The e-mail has been sent.'); if (w.opener) w.close(); }
function chkEmptyTxt(id) { if (gf_Val(id).replace(/\s/g, '') == '') { alert('Please enter an ID.'); gf_El(id).focus(); return false; } return true; }
function chkBlankInvMsg(msg) { var h = gf_El('hdnConfirm'); var ok = confirm(msg); if (h) h.value = ok ? '1' : '0'; return ok; }
// PTO review: after the reject is confirmed, "1" in HiddenMessage opens Message Compose for the employees rejected.
function PTORejectMessageConfirm() { if (!confirm('Are you sure you want to reject the selected PTO Request(s)?')) return false; gf_AskInto('HiddenMessage', 'Do you want to send a message to the employee(s) whose PTO request(s) are rejected?'); return true; }
function MsgInCaseChangedToInactivePO(label) { var c = gf_El('ChkIsActive'); if (c && !c.checked) alert('This ' + label + ' will be marked inactive.'); }
// A question whose answer the page's code reads from a hidden field: "1" for yes, "0" for no.
function gf_AskInto(id, msg) { gf_El(id).value = confirm(msg) ? '1' : '0'; }
// Billing review's lock confirm, OK: the progress page (ResetBrID) releases the entries held by other reviews and manual
// invoices while the page says it is working; then billing review loads again and can list them.
function UnlockTEELWithWait() {
    document.body.insertAdjacentHTML('beforeend', "<div id='divProcessing'><b>Processing, please wait...</b></div>");
    var req = new XMLHttpRequest();
    req.open('GET', gs_AppRoot + 'Billing/Progress.aspx?ResetBrID=1', true);
    req.onload = function () { location.replace(location.href); };
    req.send(null);
}
// Project clone: "1" in ProjectControlMesgStatus copies the project's project control rows to the new project.
function displayPCMessage() { gf_AskInto('ProjectControlMesgStatus', 'Do you want to copy the project control of this project to the new project?'); }
function GiveConfirmation(v) { var h = gf_El('hdnConfirmStatus'); if (h) h.value = v; }
function chkTEAutoConfirmation(kind) { var c = (window.event || {}).target; return !c || !c.checked || confirm('Entries will be approved automatically when saved. Do you want to continue?'); }
function chkHrs() { var a = gf_El('ichkShowAHrs'), b = gf_El('ichkShowBHrs'); if (a && b && !a.checked && !b.checked) { alert('At least one of the hours columns must be shown.'); return false; } return true; }
function VacVal() { return true; }
function SickVal() { return true; }
function HoliVal() { return true; }
function CompVal() { return true; }
function chkWebUser(id) { }
// E-mail: the attachment boxes unticked are listed in DynamicCheckBoxState ("chk0*chk2"), and their files are not sent.
function StoreState(id) { var h = gf_El('DynamicCheckBoxState'), l = h.value ? h.value.split('*') : [], i = l.indexOf(id); if (i >= 0) l.splice(i, 1); if (!gf_El(id).checked) l.push(id); h.value = l.join('*'); }
// Client contact: "1" in Hidden1 makes the ticked contact the client's only main contact, whose details the client takes.
function chkclientContactIsMain() { gf_El('Hidden1').value = gf_El('chkCliMainContact').checked ? '1' : '0'; }
function CheckMe() { }
function CheckMe_ddl() { }
function resetbuttons() { }
function UnchkXtraForNonBillablItms(isService) { var b = gf_El('chkBillable'), x = gf_El('chkXtra') || gf_El('chkExtra'); if (b && x && !b.checked) x.checked = false; }

// ---- pop-ups ----
function openInvoiceTemplate(id) { gf_Open(gs_AppRoot + 'folderlist.aspx?frm=GlobalSettings&txtBox=' + id + '&RootFolder=Invoices&FileType=rpt&SelMode=File&IsAbsolutePath=False', 'List_Form', 530, 620, 1); }
function openFileAttachment(kind) { gf_Open(gs_AppRoot + 'FileAttach/FileAttach.aspx?EntryType=' + kind, 'FileAttach', 800, 600, 1); }
function openWorkflow(kind) { gf_Open(gs_AppRoot + 'Workflow/frmWorkflow.aspx?EntryType=' + kind, 'Workflow', 800, 600, 1); }
function OpenTEELDetailsScreen(url) { gf_Open(url, 'TEELDetails', 900, 600, 1); }
function OpenPageFrmBudget(url, name) { location.href = url; }
function OpenPageFrmEstimate(url, name) { location.href = url; }
function FindScreen() { gf_Open(gs_AppRoot + 'Wbfrm_Find.aspx', 'Find', 800, 600, 1); }
// Convert pop-ups' OK: "1" in HiddenShowBudget / HiddenShowEstimate has the screen that opened the pop-up open the new budget / estimate.
function ShowBudgetScreenOnSave() { gf_AskInto('HiddenShowBudget', 'Do you want to open the new budget when it is saved?'); }
function ShowEstimateScreenOnSave() { gf_AskInto('HiddenShowEstimate', 'Do you want to open the new estimate when it is saved?'); }
function PrintTEReport(view, kind) { window.print(); return false; }
function PrintELReport(kind) { window.print(); return false; }
function returnValue(id) { return encodeURIComponent(gf_Val(id)); }
function returnPCVal() { var h = gf_El('hdnPC') || gf_El('HiddenPC'); return h ? h.value : 'True'; }

// ---- small requests to MultiPurposeAJAXFunctions.aspx ----
function gf_Ajax(query, form, done) {
    var req = new XMLHttpRequest();
    req.open(form ? 'POST' : 'GET', gs_AppRoot + 'MultiPurposeAJAXFunctions.aspx?' + query, true);
    if (form) req.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    req.onload = function () { if (done) done(req.responseText); };
    req.send(form || null);
}
function gf_DDParts(d, m, y) { return gf_Val(d) + '$' + gf_Val(m) + '$' + gf_Val(y); }
// PTO request: the hours of the time-off period's working days (the employee's standard day).
function getTOPHours(txtId) {
    gf_Ajax('operation=GETPTOHOURS&employeeID=' + encodeURIComponent(gf_Val('txtEmpFrom')) + '&dateFrom=' + gf_DDParts('ddTimeOffDayFrom', 'ddTimeOffMonthFrom', 'ddTimeOffYearFrom') +
        '&dateTo=' + gf_DDParts('ddTimeOffDayTo', 'ddTimeOffMonthTo', 'ddTimeOffYearTo'), null, function (t) { var el = gf_El(txtId); if (el) el.value = t; });
}
// Employee cost rate: whether the employee has fee-schedule rows with a direct multiplier (hdnFSDirectMulti).
function getFeeScheduleDetail() { gf_Ajax('operation=GETFEESCHEDULEDETAIL&employeeID=' + encodeURIComponent(gf_Val('txtEmpID')), null, function (t) { var h = gf_El('hdnFSDirectMulti'); if (h) h.value = t; }); }
function getDescription(name) { gf_Ajax('operation=GETREPORTDESCRIPTION&reportName=' + name, null, function (t) { var d = gf_El('txtReportDescription'); if (d) d.value = t.replace(/&amp;/g, '&').replace(/&lt;/g, '<').replace(/&gt;/g, '>'); }); }
// Security: after a save, whether the change goes to every employee with the same security profile.
function UpdateEmployeeSecurity(op, id) {
    var yes = confirm('Do you want to apply these security settings to all employees with the same security profile?');
    gf_Ajax('operation=UPDATEEMPLOYEESECURITY', 'pOperation=' + encodeURIComponent(op) + '&yesNo=' + (yes ? 'YES' : 'NO'));
}
// Control hours / units: with "show control hours (units)" ticked, lblSummary shows what is assigned, used and left
// for the entry's project and activity (expense) in the week shown.
function gf_RowVal(el, re, fallback) {
    var row = el; while (row && row.tagName != 'TR') row = row.parentNode;
    var ins = row ? row.getElementsByTagName('input') : [];
    for (var i = 0; i < ins.length; i++) if (re.test(ins[i].id)) return ins[i].value.split(' |. ')[0];
    return gf_Val(fallback).split(' |. ')[0];
}
function gf_ControlSummary(el, chk, op, code, qty, codeBox) {
    var c = gf_El(chk); if (!c || !c.checked) return;
    var ids = typeof gf_TEIds == 'function' ? gf_TEIds('cmbViewBy') : { emp: '', proj: '' };
    var q = 'operation=' + op + '&pProjectID=' + encodeURIComponent(gf_RowVal(el, /ProjectID$/i, '') || ids.proj) + '&pEmployeeID=' + encodeURIComponent(ids.emp || gf_Val('txtEmpProj').split(' |. ')[0]) +
        '&' + code + '=' + encodeURIComponent(gf_RowVal(el, /(Activity|Expense)ID$/i, codeBox)) + '&pCurrentWeekDate=' + gf_Val('ddDay') + '/' + gf_Val('ddMonth') + '/' + gf_Val('ddYear') +
        '&' + qty + '=' + encodeURIComponent(el.value) + '&pTEID=&pELID=';
    gf_Ajax(q, null, function (t) { var l = gf_El('lblSummary'); if (l) { l.innerHTML = ''; l.appendChild(document.createTextNode(t)); } });
}
function getControlHoursSummary(el) { gf_ControlSummary(el, 'chkShowControlHours', 'GETCONTROLHOURSSUMMARY', 'pActivityID', 'paHours', 'txtActivity'); }
function getControlUnitsSummary(el) { gf_ControlSummary(el, 'chkShowControlUnits', 'GETCONTROLUNITSSUMMARY', 'pExpenseID', 'pELUnits', 'txtExpense'); }

// ---- amounts and rates on edit screens ----
function gf_SetNum(id, v) { var el = gf_El(id); if (el) el.value = Number(v).toFixed(gf_Decimals()); }
function gf_FormatIds() { for (var i = 0; i < arguments.length; i++) if (gf_El(arguments[i]) && gf_Val(arguments[i]) != '') gf_SetNum(arguments[i], gf_Num(gf_Val(arguments[i]))); }
function amount() { gf_FormatIds('txtHrs', 'txtRate', 'TxtCostRate'); }
function totalcost() { gf_FormatIds('txtUnit', 'txtCost', 'txtMU', 'txtTax1', 'txtTax2', 'txtTax3'); }
function contractAmt() { gf_FormatIds('txtContractAmt'); }
function fp_contractAmt() { contractAmt(); }
function laborAmt() { gf_FormatIds('txtLaborAmt'); }
function expenseAmt() { gf_FormatIds('txtExpAmt'); }
function SettelementAmt() { gf_FormatIds('txtProjectSettelementAmt'); }
// Opening balance: BBF = billed amounts and taxes less payments, discounts and retainer received (as fp_RecalcBBF).
function CalculateBBF() {
    var v = function (id) { return gf_Num(gf_Val(id)); };
    gf_SetNum('txtBBF', v('txtservicebilled') + v('txtexpensebilled') + v('txtservicetaxbilled') + v('txtexpensetaxbilled') + v('txtmetbilled') + v('txtmstbilled') -
        v('txtpaid') - v('txtdiscountsapplied') - v('txtretainerreceived'));
}
// Units x rate plus the markup (a percentage) gives the amount on purchase orders, vendor bills and expense entries; the
// expense log's rate is the typed cost over the currency multiplier, and its values are read as its save reads them.
function gf_ELCost() { return gf_Actual('txtForeignCost') / (gf_Num(gf_Val('txtCurrencyMultiplier')) || 1); }
// The expense log's save also takes its purchase tax out of the cost and adds its taxes 1-3 (pages without those boxes: 1).
function gf_ELTaxes() { return (1 + (gf_Num(gf_Val('txtELTax1')) + gf_Num(gf_Val('txtELTax2')) + gf_Num(gf_Val('txtELTax3'))) / 100) / (1 + gf_Num(gf_Val('txtELPurchaseTaxRate')) / 100); }
function calcAmount() {
    var units = gf_Actual('txtUnits'), rate = gf_El('txtrate') ? gf_Num(gf_Val('txtrate')) : gf_ELCost(), mu = gf_El('txtMarkUp') ? gf_Num(gf_Val('txtMarkUp')) : gf_Actual('txtMU');
    var amt = units * rate * (1 + mu / 100) * gf_ELTaxes();
    if (gf_El('txtAmount')) gf_SetNum('txtAmount', amt); else if (gf_El('txtchgAmt')) gf_SetNum('txtchgAmt', amt);
}
// Leaving the expense log's charge box: the markup (a percentage) that gives the typed charge.
function calculateMU() { var cost = gf_Actual('txtUnits') * gf_ELCost() * gf_ELTaxes(), mu = gf_El('txtMU'); if (cost && mu) { mu.value = ((gf_Num(gf_Val('txtchgAmt')) / cost - 1) * 100).toFixed(4); fp_SaveActualValues(mu); } }
function CalculateELForeignAmount(flag) { var m = gf_Num(gf_Val('txtCurrencyMultiplier')); if (m && gf_El('txtForeignAmount')) gf_SetNum('txtForeignAmount', gf_Num(gf_Val('txtchgAmt')) * m); }
// Expense log: the paid date goes with the paid tick; an entry not reimbursable is not paid.
function isPaid() { var c = gf_El('chkPaid'), ids = ['ddMonthPaid', 'ddDayPaid', 'ddYearPaid']; for (var i = 0; i < ids.length; i++) if (gf_El(ids[i])) gf_El(ids[i]).disabled = !(c && c.checked); }
function isReimb() { var r = gf_El('chkReimb'), p = gf_El('chkPaid'); if (r && p && !r.checked) p.checked = false; isPaid(); }
// Manual invoice: a new line's amount is its units times its rate (row boxes start with the row's id).
function gf_RowBox(uid, name) { var ins = document.getElementsByTagName('input'); for (var i = 0; i < ins.length; i++) if (ins[i].id.indexOf(uid + '_' + name) == 0) return ins[i]; return null; }
function chkAmountOnChange(uid, kind, other) {
    var u = gf_RowBox(uid, 'txtNewUnits'), r = gf_RowBox(uid, 'txtNewRate'), a = gf_RowBox(uid, 'txtNewAmount');
    if (u && r && a) a.value = (gf_Num(u.value) * gf_Num(r.value)).toFixed(gf_Decimals());
}
function OnReceivedUnits_Changed(el) { IsNumeric2(el); }
function OnAmount_Change(el) { el.value = gf_Num(el.value).toFixed(gf_Decimals()); }
// Billing schedule: amount and percent of the contract follow each other.
function calculateValues(kind) {
    var contract = gf_Num(gf_Val('txtContractAmt') || gf_Val('lblContractAmt'));
    if (!contract) return;
    if (kind == 'BSDAMOUNT') gf_El('txtPerCntAmtEdtble').value = (gf_Num(gf_Val('txtAmtEdtble')) * 100 / contract).toFixed(2);
    if (kind == 'BSDPERCENT') gf_SetNum('txtAmtEdtble', gf_Num(gf_Val('txtPerCntAmtEdtble')) * contract / 100);
}
function fillRemainder() {
    var applied = 0, ins = document.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (/txtAmntApp/.test(ins[i].id)) applied += gf_Num(ins[i].value);
    if (gf_El('txtrem')) gf_SetNum('txtrem', gf_Num(gf_Val('txtAmount')) - applied);
}
function calculate() { fillRemainder(); }
// Payment: a ticked invoice takes what is left of the payment, up to its balance.
function CheckApplyPayment(chkId, balance, rem, txtId, imgId) {
    var c = gf_El(chkId), t = gf_El(txtId);
    if (t) t.value = c.checked ? Math.min(gf_Num(balance), gf_Num(gf_Val('txtrem'))).toFixed(gf_Decimals()) : Number(0).toFixed(gf_Decimals());
    fillRemainder();
}
function ShowConfirmation(txt, inv) { var t = gf_El(txt); if (typeof txt == 'string' && t) t.value = Number(0).toFixed(gf_Decimals()); fillRemainder(); }
function ShowDetailsIcon() {
    var ins = document.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (/chkSelInv/.test(ins[i].id)) { var img = gf_El(ins[i].id.replace('chkSelInv', 'imgDetails')); if (img) img.style.visibility = ins[i].checked ? 'visible' : 'hidden'; }
}
function AutoApply() {
    var a = gf_El('chkAutoApply'), ins = document.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (/chkSelInv/.test(ins[i].id) && !ins[i].disabled) {
        if (a.checked && gf_Num(gf_Val('txtrem')) <= 0) break;
        ins[i].checked = a.checked;
        var m = /CheckApplyPayment\(([^)]*)\)/.exec(ins[i].getAttribute('onclick') || ''), p = m ? m[1].split(',') : [];
        if (p.length >= 4) CheckApplyPayment(ins[i].id, p[1].replace(/'/g, ''), 0, p[3].replace(/['\s]/g, ''));
    }
}
function UseRetainer() { fillRemainder(); }
function AllowPaymentDisbursement() { }
function onclicklist2() { hideListbox('lstMatch'); }
function SavePayment() { if (gf_Num(gf_Val('txtAmount')) == 0 && !(gf_El('chkApplyRet') || {}).checked) { alert('Please enter the payment amount.'); return false; } return true; }
function DeletePayment(isDelete) { return confirm('Are you sure you want to ' + (isDelete ? 'delete' : 'void') + ' this payment?'); }
function DeletePaymentCM(isDelete) { return confirm('Are you sure you want to ' + (isDelete ? 'delete' : 'void') + ' this credit memo?'); }
// Payment disbursement: a ticked row is applied its balance; an applied amount may not pass it.
function AutoApplyPaymentDisbursement(txtId, balId, chkId) { var t = gf_El(txtId), c = gf_El(chkId || ''); if (t) t.value = (c && !c.checked) ? '0' : gf_Num((gf_El(balId) || {}).innerHTML).toFixed(gf_Decimals()); }
function Validate(txt, balId, chkId) { var b = gf_Num((gf_El(balId) || {}).innerHTML); if (gf_Num(txt.value) > b) { alert('The amount applied is more than the balance.'); txt.value = b.toFixed(gf_Decimals()); } var c = gf_El(chkId); if (c) c.checked = gf_Num(txt.value) > 0; }
function AutoApplyServicesAndExpenses(services) {
    var ins = document.getElementsByTagName('input');
    for (var i = 0; i < ins.length; i++) if (/chkApply/.test(ins[i].id) && !ins[i].disabled) { ins[i].checked = true; if (ins[i].onclick) ins[i].onclick(); }
}

// ---- project edit ----
function fp_getPrvPrjPhaseStatus(el) { el.setAttribute('data-prev', el.value); }
// Project edit with phases: a changed status, invoice numbering or contract amount is passed on to the phases
// when the user agrees (hdnPrjPhasesStatusChange, hdnPrjPhasesCustomInvoicenoChange, hdnContAmtChangeForPhases "True").
function gf_YesNo(id, msg) { var h = gf_El(id); if (h) h.value = confirm(msg) ? 'True' : 'False'; }
function fillProPhaseStatus(el) {
    if (el.id == 'cmbStatus') { if (el.value != el.getAttribute('data-prev')) gf_YesNo('hdnPrjPhasesStatusChange', 'Would you like the status to be applied to all the phases of this project?'); }
    else if (el.id == 'txtContractAmt') { var c = gf_El('hdnContractAmountChanged'); if (c) c.value = 'True'; gf_YesNo('hdnContAmtChangeForPhases', 'Would you like the contract amount to be spread over the phases of this project?'); }
    else gf_YesNo('hdnPrjPhasesCustomInvoicenoChange', 'Would you like the invoice numbering to be applied to all the phases of this project?');
}
function chkProPhaseStatus() { }
// Address lines (0-5) go to the phases through hdnMainProjAddress, the other settings through hiddenProjPhase.
function chkProAddrsss(el, n, msg) {
    if (el.value == el.defaultValue) return true;
    var h = gf_El(n <= 5 ? 'hdnMainProjAddress' : 'hiddenProjPhase');
    if (h && h.value != 'True') h.value = confirm(msg) ? 'True' : 'False';
    return true;
}
// A custom template file named in the box ticks its "custom" box (ddMIType, ddStatType, ...); an empty box unticks it.
function chkAutoChk(el, chk) { chk = gf_El(chk); if (chk && chk.type == 'checkbox') chk.checked = el.value.replace(/\s/g, '') != ''; }
// Saving a phase (chkId ticked, a percentage, not hourly) whose contract amount changed: hdnContractAmountPhaseChanged "True" saves it
// and recalculates its parent's contract amount and the phases' percentages; "False" saves nothing.
function DoConfirm(chkId, pctId, typeId) {
    gf_El('hdnContractAmountPhaseChanged').value = '';
    if (gf_El(chkId).checked && gf_Num(gf_Val(pctId)) != 0 && !/^Hourly/.test(gf_Val(typeId)) && gf_Num(gf_Val('txtContractAmt')) != gf_Num(gf_Val('ContractAmountValue')))
        gf_YesNo('hdnContractAmountPhaseChanged', 'The contract amount of this phase has changed: the contract amount of its parent and the percentages of the phases will be recalculated. Do you want to continue?');
}
// Project clone: the new ID shown is code:phase (as the save builds it).
function getValue() { var id = gf_El('txtCloneID'); if (id) id.value = gf_Val('txtCloneCode') + ':' + gf_Val('txtClonePhase'); }
function getValue2() { getValue(); }
function CheckCtrlBillable(ctrlId, billId, ctrlBillId) { var c = gf_El(ctrlId), cb = gf_El(ctrlBillId); if (cb) { cb.disabled = !c.checked; if (!c.checked) cb.checked = false; } }
function formValidation() { return true; }

// ---- time card, expense log, timer ----
// Simple time card / expense log: the row of the box in focus is the one the list buttons fill (currentProjectCell,
// currentActivityCell / currentExpenseCell, and currentProjectValue for the activity list).
var currentProjectCell = '', currentProjectValue = '', currentActivityCell = '', currentExpenseCell = '';
function gf_RowBoxId(el, re) { var row = el; while (row && row.tagName != 'TR') row = row.parentNode; var ins = row ? row.getElementsByTagName('input') : []; for (var i = 0; i < ins.length; i++) if (re.test(ins[i].id)) return ins[i].id; return ''; }
function SimpleTEOnFocus(el) {
    Focused(el);
    currentProjectCell = gf_RowBoxId(el, /txtProjectID/); currentProjectValue = currentProjectCell ? gf_Val(currentProjectCell).split(' |. ')[0] : '';
    currentActivityCell = gf_RowBoxId(el, /txtActivityID/); currentExpenseCell = gf_RowBoxId(el, /txtExpID/);
    if (/_[HA]\d(_\d+)?$/.test(el.id)) { currentHoursCell = el.id; gf_LoadCellOptions(); }
}
// A day cell keeps its memo (TEMemo<n> / ELMemo<n>) and more options (hdnSTCMoreOptions<n>: billable|OT|extra|bill status|hours;
// hdnELMoreOptions<n>: reimbursable|paid|extra|approval|billable|billed|tax flag|tax rate) beside it; the floating memo box and
// the option ticks edit the cell in focus.
var currentHoursCell = '';
var gs_TEOptionBoxes = { chkBillable: 0, chkOT: 1, chkXtra: 2 }, gs_ELOptionBoxes = { chkReimb: 0, chkPaid: 1, chkELXtra: 2, chkApproved: 3, chkBillable: 4, chkCostIncludesPurchaseTax: 6 };
function gf_CellBox(re) { var c = gf_El(currentHoursCell); while (c && c.tagName != 'TD') c = c.parentNode; var ins = c ? c.getElementsByTagName('input') : []; for (var i = 0; i < ins.length; i++) if (re.test(ins[i].id)) return ins[i]; return null; }
function gf_OptionBoxes() { return gf_CellBox(/hdnELMoreOptions/) ? gs_ELOptionBoxes : gs_TEOptionBoxes; }
function gf_LoadCellOptions() {
    var m = gf_CellBox(/(TE|EL)Memo\d/), o = gf_CellBox(/hdn(STC|EL)MoreOptions/), t = gf_El('txtMemo');
    if (t && m) t.value = m.value;
    if (!o) return;
    var p = o.value.split('|'), map = gf_OptionBoxes();
    for (var k in map) if (gf_El(k)) gf_El(k).checked = p[map[k]] == '-1' || p[map[k]] == '1' || (k == 'chkApproved' && p[map[k]] == '2');
}
function gf_SaveCellMemo(el) { var m = gf_CellBox(/(TE|EL)Memo\d/); if (m) m.value = el.value; }
function gf_SaveCellOptions() {
    var o = gf_CellBox(/hdn(STC|EL)MoreOptions/); if (!o) return;
    var p = o.value.split('|'), map = gf_OptionBoxes();
    for (var k in map) if (gf_El(k)) p[map[k]] = gf_El(k).checked ? (k == 'chkApproved' ? '2' : '-1') : '0';
    o.value = p.join('|');
}
function SimpleELOnFocus(el) { SimpleTEOnFocus(el); }
function SimpleTEOnBlur(el) { if (el.value != '' && isNaN(el.value)) el.value = el.getAttribute('data-prev') || ''; }
function SimpleELOnBlur(el) { SimpleTEOnBlur(el); }
function SimpleTEHrsOnKeyUp(el, e) { }
function SimpleELUnitsOnKeyUp(el, e) { }
function SimpleTEOnFocus22(el) { alert(el.title || el.getAttribute('data-memo') || 'No memo.'); return false; }
// Arrow keys move between the grid's boxes of the same column.
function keyGridPressed(gridId, id, e) {
    var k = gf_Key(e); if (k != 38 && k != 40) return;
    var boxes = gf_El(gridId).getElementsByTagName('input'), col = id.replace(/.*_/, ''), list = [];
    for (var i = 0; i < boxes.length; i++) if (boxes[i].type == 'text' && boxes[i].id.replace(/.*_/, '') == col) list.push(boxes[i]);
    for (var j = 0; j < list.length; j++) if (list[j].id == id) { var n = list[j + (k == 40 ? 1 : -1)]; if (n) n.focus(); break; }
}
// Saving a week: no day's total may pass the limit of hours.
function CalcColumnTotals(gridId, max) {
    var g = gf_El(gridId); if (!g) return true;
    var boxes = g.getElementsByTagName('input'), tot = {};
    for (var i = 0; i < boxes.length; i++) { var m = /_H(\d)$/.exec(boxes[i].id) || /H(\d)_\d+$/.exec(boxes[i].id); if (m) tot[m[1]] = (tot[m[1]] || 0) + gf_Num(boxes[i].value); }
    for (var d in tot) if (max > 0 && tot[d] > max) { alert('The total hours of a day may not be more than ' + max + '.'); return false; }
    return DisableSave();
}
function DisableSave() { if (window.gb_Saving) return false; window.gb_Saving = true; setTimeout(function () { window.gb_Saving = false; }, 3000); return true; }
function chkOnClickSTCMoreOptions() { gf_SaveCellOptions(); }
function chkMoreOptionsOnChangeEL(el) { gf_SaveCellOptions(); }
function txtMemoOnFocus(el) { gf_LoadCellOptions(); }
function txtMemoOnBlur(el) { gf_SaveCellMemo(el); }
function txtMemoOnChange(el) { gf_SaveCellMemo(el); }
function txtMemoOnChangeEL(el) { gf_SaveCellMemo(el); }
function CloseFloatingMemoBoxKeyUp(el, e) { if (gf_Key(e) == 27) el.blur(); }
function ShowHideUnitCost(kind) { var u = gf_El('txtUnitCost') || gf_El('txtCost'); if (u) u.disabled = kind == 'amount'; return true; }
// Start and stop times give the hours.
function calculatetime() {
    var a = gf_El('ddStartTime'), b = gf_El('ddStopTime'), t = function (s) { var m = /(\d+):(\d+)\s*(AM|PM)?/i.exec(s); if (!m) return null; var h = parseInt(m[1], 10) % 12 + (/PM/i.test(m[3] || '') ? 12 : (m[3] ? 0 : parseInt(m[1], 10) - parseInt(m[1], 10) % 12)); return h + parseInt(m[2], 10) / 60; };
    var s = t(a.options[a.selectedIndex].text), e = t(b.options[b.selectedIndex].text);
    if (s != null && e != null && gf_El('txtTEHours')) gf_El('txtTEHours').value = (e >= s ? e - s : e + 24 - s).toFixed(2);
}
function ChangeAHrs() { validateNumbers(gf_El('txtaHours')); }
function ChangeBHrs() { validateNumbers(gf_El('txtTEHours')); var a = gf_El('txtaHours'); if (a && a.value == '') a.value = gf_Val('txtTEHours'); }
function onClickBhrs() { var c = gf_El('chkBhrs'), t = gf_El('txtBhrs'); if (c && t) t.disabled = !c.checked; }
function CatchShowFiltersClick(el) { return true; }
function CustomSubmitalValidate(id) { var d = gf_El(id); if (d && d.offsetParent && d.selectedIndex <= 0) { alert('Please select a value.'); return false; } return true; }
function PTOvalidate() { if (gf_Num(gf_Val('txtTOPHours')) <= 0) { alert('Please enter the time-off hours.'); return false; } return true; }

// ---- settings screens ----
// The page disables Update / Reset on the server until a field is picked, and the host raises a disabled picture
// button's click only when its own name is posted: the button pressed is named in the post.
function chkIsGlobal(kind) {
    if (!confirm(kind == 'reset' ? 'Do you want to reset this custom label?' : 'Do you want to update this custom label?')) return false;
    var b = window.event && window.event.target, f = document.forms[0];
    if (b && b.type == 'image' && f) { var h = document.createElement('input'); h.type = 'hidden'; h.name = b.name; h.value = '1'; f.appendChild(h); }
    return true;
}
// Custom labels: a field picked in the tree names the table and field the update / reset posts (lblTableName,
// lblFieldName, hidoprstatus); a table picked names its own label, "(Label)".
function gf_SetCL(table, field, status) { var t = gf_El('lblTableName'), f = gf_El('lblFieldName'), h = gf_El('hidoprstatus'); if (t) t.value = table; if (f) f.value = field; if (h) h.value = status; }
// The edit controls the page disables until a field is picked, filled from the field's stored status
// (caption||mask||type||size||UI type||list ID), or emptied and disabled again.
function gf_CLControls(on, v) {
    var ids = ['txtcaption', 'txtMask', 'cmbDataType', 'txtSize', 'cmbUIType', 'cmbCustomList'], defs = ['', '', 'Text', '50', 'TextBox', ''];
    for (var i = 0; i < ids.length; i++) { var c = gf_El(ids[i]); if (!c) continue; c.disabled = !on; if (v[i] || defs[i] || c.tagName == 'INPUT') c.value = v[i] || defs[i]; }
    var enableOnlyIds = ['cmbMask', 'cmdUpdate', 'cmdDelete']; for (var j = 0; j < enableOnlyIds.length; j++) if (gf_El(enableOnlyIds[j])) gf_El(enableOnlyIds[j]).disabled = !on;
}
function clearControls(name, el) { gf_SetCL(name, '(Label)', ''); gf_CLControls(false, []); }
function fillCustomLabels(status, node, tree) { var p = decodeURIComponent(node).split('||'); gf_SetCL(p[0], p[1] || '', '0'); gf_CLControls(true, decodeURIComponent(status).split('||')); }
function GetTreeVwNodeId(e) { return true; }
function FillMask() { var c = gf_El('cmbMask'), t = gf_El('txtMask'); if (c && t && c.selectedIndex >= 0) t.value = c.options[c.selectedIndex].text; }
function checkStatus(id) { var h = gf_El(id); if (h) h.value = 'True'; }
function Clear(id) { var el = gf_El(id); if (!el) return; if (el.tagName == 'SELECT') el.selectedIndex = 0; else el.value = ''; }
function Change(el, id) { }
// Disable(..ids..): the named boxes are turned off; on fee schedules (first argument a number) only while the changed box has a value.
function Disable() {
    var e = window.event, src = e ? (e.target || e.srcElement) : null, on = true;
    if (typeof arguments[0] == 'number' && src) on = src.value != '';
    for (var i = 0; i < arguments.length; i++) { var el = typeof arguments[i] == 'string' ? gf_El(arguments[i]) : null; if (el && el != src && !/^opt/i.test(el.id)) el.disabled = on; }
}
function Enable() { for (var i = 0; i < arguments.length; i++) { var el = gf_El(arguments[i]); if (el && !/^opt/i.test(el.id)) el.disabled = false; } }
// A writable combo: the text box holds the value that is saved; the combo (shown by its link) copies its pick into it.
function setWritableComboAttributes(ddl, txt, lnk) {
    var d = gf_El(ddl), t = gf_El(txt); if (!d || !t || d.selectedIndex < 0) return;
    var v = d.options[d.selectedIndex].text;
    if (/^Add New/i.test(v)) { t.value = ''; t.focus(); } else t.value = v;
}
function BindToWritableCombo(ddl, txt, lnk) { var d = gf_El(ddl); if (d) { d.style.display = d.style.display == 'none' ? '' : 'none'; if (d.style.display == '') d.focus(); } }
function JSfunc_HandleCustomComboAttributes(txtId, ddlId, imgId) { var d = gf_El(ddlId), t = gf_El(txtId); if (d && t && d.selectedIndex >= 0) t.value = d.options[d.selectedIndex].text; }
function JSfunc_HandleCustomComboImageAttributes(txtId, ddlId, imgId) { var d = gf_El(ddlId); if (d) d.style.display = d.style.display == 'none' ? '' : 'none'; }
// A masked box (custom fields): what was typed is laid into the mask's 9 (digit), ? (letter) and & (either) places.
function dFilter(e, el, mask, type) {
    var raw = el.value.replace(type == '9' ? /[^0-9]/g : type == '?' ? /[^A-Za-z]/g : /[^A-Za-z0-9]/g, ''), out = '', k = 0;
    if (raw == '' || !mask) return true;
    for (var i = 0; i < mask.length && k < raw.length; i++) out += /[9?&]/.test(mask.charAt(i)) ? raw.charAt(k++) : mask.charAt(i);
    el.value = out;
    return true;
}
function CheckBeforeSend() { if (gf_Val('txtTo') == '' && gf_Val('txtCC') == '') alert('Please enter at least one recipient.'); }
function Load(txt, pnl) { var p = gf_El(pnl); if (p) p.style.display = ''; }
// Invoice Review's Mark Printed: "true" in Hdn_ConvertToPdfFlag saves a PDF copy of each invoice posted.
function JS_showMsgToConvertToPdf(el) { gf_El('Hdn_ConvertToPdfFlag').value = String(confirm('Do you want to save a PDF copy of the invoice?')); }
function txtBoxFocused(id) { Focused(gf_El(id)); }
function txtIsValidInvNo(id) { var el = gf_El(id); if (el && el.value.replace(/\s/g, '') == '') { alert('Please enter an invoice number.'); el.value = el.getAttribute('data-prev') || ''; } }
// Invoice Review: a template picked in the pop-up (which sets Hdn_CheckTemplateChange) is saved for the row's project.
function js_TrapTemplateChange(id) { var t = gf_El(id); if (t) t.setAttribute('data-prev', t.value); }
function js_CheckTemplateChange(el, proj, kind) {
    gf_El('Hdn_CheckTemplateChange').value = 'false';
    if (el.value == el.getAttribute('data-prev')) return;
    gf_Ajax('operation=UPDATEINVOICETEMPLATE&pProjectID=' + encodeURIComponent(proj) + '&pNewInvTemplate=' + encodeURIComponent(el.value) + '&pIsInvStandardJointOrManual=' + encodeURIComponent(kind));
    el.setAttribute('data-prev', el.value);
}

// ---- e-mail of a report: GlobalEmail.aspx exports the report kept in the session (RptInEmail) as PDF (0), Excel (1) or Word (2) ----
function gf_OpenEmail(type, name) { gf_Open(gs_AppRoot + 'GlobalEmail.aspx?EmailType=' + type + '&FileName=' + encodeURIComponent(name), 'GlobalEmail', 800, 650, 1); }
function OpenEmail(listId, display, rptName, fileName) {
    var l = gf_El(listId); if (!l || l.selectedIndex < 0) return;
    gf_OpenEmail(l.options[l.selectedIndex].value, rptName || display);
    l.selectedIndex = -1; HideObject(listId);
}
function OpenEmail_Estimate(listId, display, fileName, type) { gf_OpenEmail(type, fileName); }
// Invoice Review: the selected invoice's memo (IRMemo.aspx reads the invoice from the session).
function ShowMemo() { gf_Open('IRMemo.aspx', 'IRMemo', 600, 450, 1); }

// ---- vendor bills: the PO-receipt and unbilled-entry imports ----
function gf_Ticked(gridId) { var b = gf_GridBoxes(gridId, 'chkSel'); for (var i = 0; i < b.length; i++) if (b[i].checked) return true; return false; }
// Ticked receipts are imported (HiddenFieldUnReceivedPOs "True"); with none ticked the prompt is closed ("False").
function chkUnbilledRI(label) {
    if (gf_Ticked('gridPORecv')) { gf_El('HiddenFieldUnReceivedPOs').value = 'True'; return true; }
    if (!confirm('No ' + (label || 'item') + ' receipt is selected. Close without importing?')) return false;
    gf_El('HiddenFieldUnReceivedPOs').value = 'False'; return true;
}
function chkUnbilledTE() {
    if (gf_Ticked('grdFrmTE')) { gf_El('HiddenFieldUnbilledTE').value = 'True'; return true; }
    if (!confirm('No entry is selected. Close without importing?')) return false;
    gf_El('HiddenFieldUnbilledTE').value = 'False'; return true;
}

// On load a tabbed screen shows the panel its hidden field names (PanelToShow, or the settings tab in HiddenTETab), else the first.
function gf_RestorePanel() {
    var p = gf_El('PanelToShow'), n = p ? parseInt(p.value, 10) || 1 : 0;
    if (gf_El('EmployeeGeneral')) gf_ShowScreenPanel({ 2: 'Rate', 3: 'Detail', 4: 'Tax', 5: 'Allowance', 7: 'Performance' }[n] || 'General');
    else if (gf_El('VendorGeneral')) gf_ShowScreenPanel({ 2: 'Rate', 3: 'Detail', 4: 'Account' }[n] || 'General');
    else if (gf_El('ClientGeneral') && gf_El('ClientBilling')) gf_ShowScreenPanel({ 2: 'Billing', 3: 'Details', 4: 'Account' }[n] || 'General');
    var tabs = document.querySelectorAll('[onclick*="showPanel("]');
    if (tabs.length) {
        var t = parseInt(gf_Val('HiddenTETab'), 10) || 1, m = /showPanel\(\s*'([^']+)'\s*,\s*'([^']+)'/.exec(tabs[Math.min(t, tabs.length) - 1].getAttribute('onclick'));
        if (m) showPanel(m[1], m[2]);
    }
}
if (window.addEventListener) window.addEventListener('load', gf_RestorePanel);

// Timer: Start counts from the hours already in txtTime (and notes the start time), Stop holds it; txtTime keeps decimal hours.
var stopWatch = {
    timer: null, t0: 0, base: 0,
    tick: function () {
        var ms = stopWatch.base + (stopWatch.timer ? new Date().getTime() - stopWatch.t0 : 0), sec = Math.floor(ms / 1000);
        var put = function (id, v) { var e = gf_El(id); if (e) e.innerHTML = v; };
        put('lblHrs', Math.floor(sec / 3600)); put('lblMins', ('0' + Math.floor(sec / 60) % 60).slice(-2)); put('lblSecs', ('0' + sec % 60).slice(-2));
        if (gf_El('txtTime')) gf_El('txtTime').value = (ms / 3600000).toFixed(2);
    },
    start: function () {
        if (stopWatch.timer) return false;
        stopWatch.base = gf_Num(gf_Val('txtTime')) * 3600000; stopWatch.t0 = new Date().getTime();
        var st = gf_El('txtStartTime'), d = new Date();
        if (st && st.value == '') st.value = ((d.getHours() + 11) % 12 + 1) + ':' + ('0' + d.getMinutes()).slice(-2) + ' ' + (d.getHours() < 12 ? 'AM' : 'PM');
        stopWatch.timer = setInterval(stopWatch.tick, 1000);
        return false;
    },
    stop: function () {
        if (!stopWatch.timer) return false;
        stopWatch.base += new Date().getTime() - stopWatch.t0; clearInterval(stopWatch.timer); stopWatch.timer = null; stopWatch.tick();
        return false;
    }
};
