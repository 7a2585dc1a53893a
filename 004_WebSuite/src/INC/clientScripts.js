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
function fp_SaveActualValues(el) { el.setAttribute('data-actual', el.value); }
function fp_SaveActualChargeAmount(el) { fp_SaveActualValues(el); }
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
function getDescription(name) { window.status = decodeURIComponent(String(name).replace(/\+/g, ' ')); }

// ---- messages and confirmations ----
// 'MID' (a saved or done message) shows in the page without stopping it; any other message is an alert.
function gf_DisplayUpdateAddMessage(msg, kind) {
    if (kind != 'MID' || !document.body) { alert(msg); return; }
    var d = gf_El('divUpdateAddMessage');
    if (!d) { d = document.createElement('div'); d.id = 'divUpdateAddMessage'; d.style.cssText = 'position:fixed;top:0;left:40%;padding:4px 12px;background:#ffffc0;border:1px solid #999;z-index:3000'; document.body.appendChild(d); }
    d.innerHTML = ''; d.appendChild(document.createTextNode(msg)); d.style.display = '';
    setTimeout(function () { d.style.display = 'none'; }, 5000);
}
function gf_displayMessageAlert(no, id, outside) { gf_Open(gs_AppRoot + 'Message/MessageView.aspx?MsgID=' + encodeURIComponent(id), 'MessageAlert', 700, 500, 1); }
// Closing a screen: a pop-up closes, a screen in the main frame goes back to Home.
function LogoutNavigator() {
    if (window.opener && !window.opener.closed) { window.close(); return; }
    location.href = gs_AppRoot + 'Home.aspx';
}
function showSecurityAlert(name) { alert('You do not have the security rights to access ' + name + '. Please contact your System Administrator.'); }
function OpenCustomizedPage(url, name, features) { var w = window.open(url, name, features); if (w) w.focus(); }
function OpenWindow(url, name, features) { var w = window.open(url, name, features); if (w) w.focus(); }
function RefreshOpener() { document.forms[0].submit(); }
function PrintMe() { window.print(); }
function PrintReport() { window.print(); }
function ff_PrintLog(id) { var d = gf_El(id), w = window.open('', 'PrintLog'); w.document.write(d ? d.innerHTML : ''); w.document.close(); w.print(); }
function CheckAfterSend(w) { }
function chkEmptyTxt(id) { if (gf_Val(id).replace(/\s/g, '') == '') { alert('Please enter an ID.'); gf_El(id).focus(); return false; } return true; }
function chkBlankInvMsg(msg) { var h = gf_El('hdnConfirm'); var ok = confirm(msg); if (h) h.value = ok ? '1' : '0'; return ok; }
function PTORejectMessageConfirm() { return confirm('Are you sure you want to reject the selected PTO Request(s)?'); }
function MsgInCaseChangedToInactivePO(label) { var c = gf_El('ChkIsActive'); if (c && !c.checked) alert('This ' + label + ' will be marked inactive.'); }
function displayPCMessage() { }
function GiveConfirmation(v) { var h = gf_El('hdnConfirmStatus'); if (h) h.value = v; }
function chkTEAutoConfirmation(kind) { var c = (window.event || {}).target; return !c || !c.checked || confirm('Entries will be approved automatically when saved. Do you want to continue?'); }
function chkHrs() { var a = gf_El('ichkShowAHrs'), b = gf_El('ichkShowBHrs'); if (a && b && !a.checked && !b.checked) { alert('At least one of the hours columns must be shown.'); return false; } return true; }
function gf_ValidateTimeSelection(id) { return true; }
function VacVal() { return true; }
function SickVal() { return true; }
function HoliVal() { return true; }
function CompVal() { return true; }
function chkWebUser(id) { }
function StoreState(id) { }
function chkclientContactIsMain() { }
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
function ShowBudgetScreenOnSave() { }
function ShowEstimateScreenOnSave() { }
function PrintTEReport(view, kind) { return true; }
function PrintELReport(kind) { return true; }
function returnValue(id) { return encodeURIComponent(gf_Val(id)); }
function returnPCVal() { var h = gf_El('hdnPC') || gf_El('HiddenPC'); return h ? h.value : 'True'; }
