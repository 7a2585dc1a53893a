// Type-ahead boxes and pick lists. A type-ahead asks ServerEngines/ActEngine.aspx for the IDs that start with
// what was typed in the table the page left in the session (SnName), and lists them under the box; a pick list
// opens TimeExpense/frmList.aspx, which puts the picked code into the box named by reqtextbxName.
// Needs INC/clientScripts.js (gs_AppRoot, gf_El, gf_Key).

function gf_ListFor(txt, listId) {
    var l = gf_El(listId || 'lstMatch');
    if (!l) { l = document.createElement('select'); l.id = listId || 'lstMatch'; document.body.appendChild(l); }
    if (l.tagName != 'SELECT') return null;
    l.size = 8; l.style.position = 'absolute'; l.style.zIndex = 2500;
    var r = txt.getBoundingClientRect();
    l.style.left = (r.left + window.pageXOffset) + 'px'; l.style.top = (r.bottom + window.pageYOffset) + 'px';
    l.style.minWidth = r.width + 'px'; l.setAttribute('data-box', txt.id);
    l.onmousedown = function () { l.setAttribute('data-picking', '1'); };
    l.onclick = function () { gf_PickFromList(l, txt); };
    l.onkeyup = function (e) { var k = gf_Key(e); if (k == 13) gf_PickFromList(l, txt); else if (k == 27) { l.style.display = 'none'; txt.focus(); } };
    return l;
}
function gf_PickFromList(l, txt) {
    l.removeAttribute('data-picking');
    if (l.selectedIndex < 0) return;
    txt.value = l.options[l.selectedIndex].value;
    l.style.display = 'none'; l.style.visibility = 'hidden';
    var next = gf_El(l.getAttribute('data-next') || '');
    (next || txt).focus();
    gf_Picked(txt);
}
// A code picked from a list: the box's change handler runs; the code box of the expense log, time sheet and timer asks for the
// code's values (gf_TEItems).
function gf_Picked(txt) { if (txt.onchange) txt.onchange(); else if (/^txt(Expense|Activity)$/.test(txt.id) && /GetItemsT/.test(txt.getAttribute('onkeyup'))) txt.onkeyup({ keyCode: 0 }); }
// Purchase-order clone boxes pass the text they last listed for (kept here) and the box that takes the focus after a pick.
var PrevTextPO = '', PrevTextVendor = '', PrevTextCli = '';
// Lists the IDs that start with txt's text from the session table snName.
function GetItems(txt, e, snName, flts, prevText, nextId, listId) {
    var k = gf_Key(e), l = gf_El(listId || 'lstMatch');
    if (k == 40 && l && l.style.display != 'none' && l.options && l.options.length) { l.focus(); l.selectedIndex = 0; return; }
    if (k == 27 && l) { l.style.display = 'none'; return; }
    if (k == 13 || k == 9 || (k >= 16 && k <= 20) || (k >= 33 && k <= 39)) return;
    var v = txt.value.replace(/^\s+/, '');
    if (v == '' || !snName) { if (l) l.style.display = 'none'; return; }
    var req = new XMLHttpRequest();
    req.open('GET', gs_AppRoot + 'ServerEngines/ActEngine.aspx?ids=' + encodeURIComponent(v) + '&SnName=' + encodeURIComponent(snName) + '&flts=' + (flts === false || flts == 'false' ? 'False' : 'True') + '&t=' + new Date().getTime(), true);
    req.onload = function () {
        if (txt.value.replace(/^\s+/, '') != v) return;
        var rows = [];
        try { rows = JSON.parse(req.responseText); } catch (ex) { rows = []; }
        var list = gf_ListFor(txt, listId);
        if (!list) return;
        if (nextId) list.setAttribute('data-next', nextId); else list.removeAttribute('data-next');
        list.options.length = 0;
        for (var i = 0; i < rows.length; i++) {
            var t = String(rows[i].ID);
            list.options[list.options.length] = new Option(t, t.split(' |. ')[0]);
        }
        list.style.display = rows.length ? '' : 'none'; list.style.visibility = rows.length ? 'visible' : 'hidden';
    };
    req.send();
}
// On leaving the box its list goes away, unless the mouse is on it or the next box has shown the list for itself since.
function hideListbox(listId, txtId) {
    var l = gf_El(listId), box = l && l.getAttribute('data-box');
    setTimeout(function () { if (l && l.getAttribute('data-box') == box && !l.getAttribute('data-picking') && document.activeElement != l) l.style.display = 'none'; }, 200);
}
function hideListboxGen(l, t) { hideListbox(l, t); }
function hideListboxClient(l, t) { hideListbox(l, t); }
function hideListboxBR(l, t) { hideListbox(l, t); }
function hideListboxBudg(l, t) { hideListbox(l, t); }
function hideListboxEstimate(l, t) { hideListbox(l, t); }
function hideListboxFS(l, t) { hideListbox(l, t); }
function hideListboxRpts(l, t) { hideListbox(l, t); }
function hideListboxAssign(l, t) { hideListbox(l, t); }
function hideTimerListbox(l, t) { hideListbox(l, t); }
function gf_HideListBox(l, t, page, sep) { hideListbox(l, t); }
function HideListBoxOnClick(el) { var l = gf_El('lstMatch'); if (l) l.style.display = 'none'; }
function SwapListMatch(el) { }

// The session table each page's type-ahead boxes read (set by the page's code-behind).
var gs_TypeAheadTables = {
    txtClientDefaultGroup: 'ClientGroupDataTable', txtClientGroup: 'ClientGroupDataTable', txtClientMgr: 'cEmployeeTableAjax',
    txtcClientID: 'cClientTableAjax', txtcClientConID: 'cClientConTableAjax', txtcClientManager: 'cEmployeeTableAjax', txtcProjectID: 'cProjectTableAjax',
    txtEmployeeDefaultGroup: 'EmployeeGroupDataTable', txtMangr: 'EmpManagerData',
    txtEmp: 'BudgetEmployeeTableAJAX', txtCreatedby: 'BudgetEmployeeTableAJAX', txtact: 'BudgetActTableAJAX', txtExp: 'BudgetExpTableAJAX',
    txtProj: 'InvReviewProjectTableAJAX', txtPM: 'InvReviewEmployeeTableAJAX', txtClient: 'InvReviewClientTableAJAX', txtPG: 'InvReviewProjGrpTableAJAX',
    txtCG: 'InvReviewClientGrpTableAJAX', txtInvNo: 'InvReviewInvoiceTableAJAX'
};
function GetItemsClient(txt, e) { GetItems(txt, e, gs_TypeAheadTables[txt.id], true); }
function GetItemsEmp(txt, e) { GetItems(txt, e, gs_TypeAheadTables[txt.id], true); }
function GetItemsEmpClone(txt, e) { GetItems(txt, e, 'EmpCloneData', true); }
function GetItemsProjClone(txt, e) { GetItems(txt, e, 'ProjCloneData', true); }
function GetItemsBR(txt, viewBy, e) { GetItems(txt, e, 'BRTableAjax', true); }
function GetItemsBudget(txt, listId, e) { GetItems(txt, e, gs_TypeAheadTables[txt.id], true, null, null, listId); }
function GetItemsEstimate(txt, listId, e) { GetItems(txt, e, { txtact: 'EstimateActTableAJAX', txtExp: 'EstimateExpTableAJAX', txtcreatedby: 'EstimateEmployeeTableAJAX' }[txt.id], true, null, null, listId); }
function GetItemsIR(txt, listId, e) { GetItems(txt, e, gs_TypeAheadTables[txt.id], true, null, null, listId); }
function GetItemsFS(txt, kind, e) { GetItems(txt, e, { Emp: 'FeeSchSEmpTable', Exp: 'FeeSchExpTable', Act: 'FeeSchActivityTable' }[kind], true); }
function GetItemsPC(txt, e, snName, flts) { GetItems(txt, e, snName || 'ProjCtrl2Proj', flts); }
function GetItemsExistingTasks(txt, e, snName, flts) { GetItems(txt, e, snName, flts); }
function GetItemsProjAssign(txt, e) { GetItems(txt, e, { txtPG: 'ProjGroupData', txtCG: 'ClientGroupDataTable', txtAssignFS: 'FeeSchActivityTable' }[txt.id], true); }
function GetItemsPayment(txt, viewBy, e) {
    var vb = gf_El(viewBy), t = vb && vb.selectedIndex >= 0 ? vb.options[vb.selectedIndex].text : '';
    GetItems(txt, e, /invoice/i.test(t) ? 'PayInvoices' : (txt.id == 'txtProjectID' ? 'PayProjects' : 'PayClients'), true);
}
// Report filters: the table follows what the row's "other" combo names.
function GetItemsRpts(txt, opt, e) {
    var c = gf_El('cboother' + txt.id.replace(/^txt/, '')) || gf_El('cboother' + txt.id.replace(/^txt(\d).*/, '$1a')), t = c && c.selectedIndex >= 0 ? c.options[c.selectedIndex].text : '';
    var sn = /group/i.test(t) && /activ/i.test(t) ? 'Rpt_AGTable' : /fee/i.test(t) ? 'Rpt_FSTable' : /activ/i.test(t) ? 'Rpt_ActivityTable' : /expen/i.test(t) ? 'Rpt_ExpenseTable' :
        /client/i.test(t) ? 'Rpt_ClientTable' : /employee|manager/i.test(t) ? 'Rpt_EmployeeTable' : 'Rpt_ProjectTable';
    GetItems(txt, e, sn, true);
}
// Time card, expense log and timer: the employee / project boxes follow the view-by combo (employee or project
// first; the timer, which has none, has its project first, txtempProj); before an activity or expense box lists,
// TimeExpense/BRINOMEXAjax.ashx builds its table for the chosen employee and project (it rebuilds only when they changed).
function gf_TEFirstIsProject(viewBy) { var vb = gf_El(viewBy || 'cmbViewBy'); return vb ? vb.selectedIndex >= 0 && /proj/i.test(vb.options[vb.selectedIndex].text) : !!gf_El('txtempProj'); }
function gf_TEIds(viewBy) {
    var a = gf_Val('txtEmpProj') || gf_Val('txtempProj'), b = gf_Val('txtEmpProj2') || gf_Val('txtempproj2'), p = gf_TEFirstIsProject(viewBy);
    return { emp: (p ? b : a).split(' |. ')[0], proj: (p ? a : b).split(' |. ')[0] };
}
function gf_TETable(txt, prefix, viewBy) {
    if (/activ/i.test(txt.id)) return prefix + 'ActivityTableAJAX';
    if (/expense$/i.test(txt.id)) return 'ExpenseTableAJAX';
    if (/classif/i.test(txt.id)) return 'Classification';
    return prefix + ((!/2$/.test(txt.id) != gf_TEFirstIsProject(viewBy)) ? 'EmpVenTableAJAX' : 'ProjectTableAJAX');
}
function gf_TEItems(txt, e, prefix, sender, viewBy, flts) {
    var sn = gf_TETable(txt, prefix, viewBy), k = gf_Key(e);
    if (!/activ|expense$/i.test(txt.id) || k == 40 || k == 27 || k == 13) { GetItems(txt, e, sn, flts); return; }
    var ids = gf_TEIds(viewBy), exp = /expense$/i.test(txt.id), req = new XMLHttpRequest(), code = txt.value, cost = gf_Val('txtForeignCost');
    req.open('GET', gs_AppRoot + 'TimeExpense/BRINOMEXAjax.ashx?operation=' + (exp ? 'REFRESHEXPENSECODELIST' : sender == 'TIMER' ? 'REFRESHTIMERACTIVITYCODELIST' : 'REFRESHACTIVITYCODELIST') +
        '&senderid=' + sender + '&employeeid=' + encodeURIComponent(ids.emp) + '&projectid=' + encodeURIComponent(ids.proj) + '&filteron=' + (flts === false || flts == 'false' ? 'False' : 'True') +
        (exp ? '&expenseid=' : '&activityid=') + encodeURIComponent(txt.value), true);
    req.onload = function () { gf_TECodeValues(txt, code, cost, req.responseText); if (k) GetItems(txt, { keyCode: 0 }, sn, flts); };
    req.send();
}
// The boxes that the fields of each answer are for, by position: the expense log's (ELSV; its cost, at 6, apart), the time sheet's
// (TCSV) and the timer's (TIMER).
var gs_TECodeBoxes = {
    ELSV: { 4: 'txtClassification', 7: 'txtELPurchaseTaxRate', 8: 'txtMU', 9: 'chkReimb', 10: 'txtELTax1', 11: 'txtELTax2', 12: 'txtELTax3', 13: 'txtIncomeAccount', 14: 'txtExpenseAccount' },
    TCSV: { 4: 'txtClassification', 5: 'txtTEBillRate', 6: 'txtTECostRate', 7: 'chkBillable', 8: 'txtTETax1', 9: 'txtTETax2', 10: 'txtTETax3', 11: 'txtIncomeAccount', 12: 'txtExpenseAccount' },
    TIMER: { 4: 'txtBR', 5: 'txtCR', 6: 'chkBillable', 7: 'TxtTax1', 8: 'TxtTax2', 9: 'TxtTax3' }
};
// The answer to the entry's code box (not the weekly card's rows) puts the code's values into the page's boxes that the save reads,
// the cost in the entry's currency, and the amount shown follows: for a code other than the one the page came with, still in the code
// box, while the cost box is as it was when asked.
function gf_TECodeValues(txt, code, cost, answer) {
    var p = answer.split(' |. '), boxes = gs_TECodeBoxes[p[0]], box = gf_El('txtForeignCost');
    if (!boxes || !/^txt(Expense|Activity)$/.test(txt.id) || txt.value != code || code == txt.defaultValue || (box && (box.value != cost || document.activeElement == box))) return;
    for (var i in boxes) { var b = gf_El(boxes[i]); if (b && b.type == 'checkbox') b.checked = gf_Num(p[i]) != 0; else if (b) { b.value = p[i]; fp_SaveActualValues(b); } }
    if (p[0] == 'ELSV' && box) { gf_SetNum(box, gf_Num(p[6]) * (gf_Num(gf_Val('txtCurrencyMultiplier')) || 1)); fp_SaveActualValues(box); calcAmount(); }
}
function GetItemsTE(txt, viewBy, e, flts) { var el = !!gf_El('txtExpense'); gf_TEItems(txt, e, el ? 'Exp' : 'TcSV', el ? 'EXPENSELOG' : 'SHEETVIEW', viewBy, flts); }
function GetItemsTimer(txt, e) { gf_TEItems(txt, e, 'Timer', 'TIMER', 'cmbViewBy', true); }
function GetDropdownItemsTEEL(txt, e, op) { GetItems(txt, e, gf_El('txtExpense') ? 'ELIncomeExpenseAccountTableAJAX' : 'TcSVIncomeExpenseAccountTableAJAX', true); }

// Pick lists: frmList.aspx with the caller's query string.
function GetFullList(query, divId, txtId) {
    var w = window.open(gs_AppRoot + 'TimeExpense/frmList.aspx?' + query, 'List_Form', 'status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');
    if (w) w.focus();
}
// A list button beside a box: the list's kind follows the box's name (or the view-by combo for ID ranges).
function SetList(txtId, viewBy, skip) {
    var code = '1&ReqObj=0', vb = gf_El(viewBy);
    if (vb && vb.tagName == 'SELECT') {
        var t = vb.options[vb.selectedIndex].text;
        code = /group/i.test(t) ? (/client/i.test(t) ? '7&ReqObj=0' : '6&ReqObj=0') : /manager|employee/i.test(t) ? '1&ReqObj=0' : /client/i.test(t) ? '5&ReqObj=0' : '1&ReqObj=1';
    } else if (/exp/i.test(txtId)) code = '4&ReqObj=0';
    else if (/act/i.test(txtId)) code = '3&ReqObj=0';
    else if (/cli/i.test(txtId)) code = '5&ReqObj=0';
    else if (/proj/i.test(txtId)) code = '1&ReqObj=1';
    GetFullList('txtBx=' + code + '&reqtextbxName=' + txtId + '&flts=True' + (skip ? '&SkipEmployeeControl=' + skip : ''), 'divFullList', txtId);
}
function selectOptionBox(n) { var o = gf_El('opt' + n) || gf_El('rdo' + n); if (o) o.checked = true; }
function ListBoxSelect(listId, txtId) { var l = gf_El(listId), t = gf_El(txtId); if (l && t && l.selectedIndex >= 0) t.value = l.options[l.selectedIndex].text; }
