// Date pickers made of day / month / year drop-downs (values 1-31, 1-12, the year; "DD"/"MM" when empty),
// their Today / Next / Previous links, and the date text boxes some screens keep beside them (M/d/yyyy).

function gf_DD(id) { return document.getElementById(id); }
function gf_SetDD(dd, v) { if (!dd) return; for (var i = 0; i < dd.options.length; i++) if (dd.options[i].value == String(v)) { dd.selectedIndex = i; return; } dd.options[dd.options.length] = new Option(v, v); dd.selectedIndex = dd.options.length - 1; }
function gf_DDDate(dayId, monthId, yearId) {
    var d = parseInt(gf_DD(dayId).value, 10), m = parseInt(gf_DD(monthId).value, 10), y = parseInt(gf_DD(yearId).value, 10);
    return isNaN(d) || isNaN(m) || isNaN(y) ? null : new Date(y, m - 1, d);
}
function gf_SetDDDate(dayId, monthId, yearId, dt) { gf_SetDD(gf_DD(yearId), dt.getFullYear()); gf_SetDD(gf_DD(monthId), dt.getMonth() + 1); gf_SetDD(gf_DD(dayId), dt.getDate()); }
function gf_DateText(dt) { return (dt.getMonth() + 1) + '/' + dt.getDate() + '/' + dt.getFullYear(); }

// A day past the month's end becomes the month's last day.
function validateDates2(dayId, monthId, yearId) {
    var d = parseInt(gf_DD(dayId).value, 10), m = parseInt(gf_DD(monthId).value, 10), y = parseInt(gf_DD(yearId).value, 10);
    if (isNaN(d) || isNaN(m) || isNaN(y)) return true;
    var last = new Date(y, m, 0).getDate();
    if (d > last) gf_SetDD(gf_DD(dayId), last);
    return true;
}
function ChangeDate2(dayId, monthId, yearId, how) {
    var dt = how == 'today' ? new Date() : (gf_DDDate(dayId, monthId, yearId) || new Date());
    if (how == 'next') dt.setDate(dt.getDate() + 1);
    if (how == 'previous') dt.setDate(dt.getDate() - 1);
    gf_SetDDDate(dayId, monthId, yearId, dt);
    var dd = gf_DD(dayId); if (dd && dd.onchange) dd.onchange();
}
// Report Center: dd1/dd2 are the first range's From/To drop-downs, dd3/dd4 the second's; each fills its date box.
var gs_ReportDDs = { dd1: ['', 'From', 'Date1a', '1'], dd2: ['', 'To', 'Date1b', '1'], dd3: ['1', 'From', 'Date2a', '2'], dd4: ['1', 'To', 'Date2b', '2'] };
function ChangeDate(dd, how) {
    var s = gs_ReportDDs[dd];
    ChangeDate2('dd' + s[1] + 'Day' + s[0], 'dd' + s[1] + 'Month' + s[0], 'dd' + s[1] + 'Year' + s[0], how);
    FillDate(s[2], s[1], s[3]);
}
function FillDate(txtId, side, set) {
    var sfx = set == '2' ? '1' : '', day = 'dd' + side + 'Day' + sfx, mon = 'dd' + side + 'Month' + sfx, yr = 'dd' + side + 'Year' + sfx;
    validateDates2(day, mon, yr);
    var dt = gf_DDDate(day, mon, yr), t = gf_DD(txtId);
    if (t) t.value = dt ? gf_DateText(dt) : '';
}
function EnableDates(fromId, toId, set) { var a = gf_DD(fromId), b = gf_DD(toId); if (a) a.disabled = false; if (b) b.disabled = false; }
function MakeReadOnly(ddId) { var dd = gf_DD(ddId); if (dd) dd.focus(); }
// A typed date is checked when the box changes.
function AttachDateValidation(txt) {
    if (txt.value == '') return true;
    var dt = new Date(txt.value);
    if (isNaN(dt.getTime())) { alert('Please enter a valid date.'); txt.value = ''; txt.focus(); return false; }
    txt.value = gf_DateText(dt);
    return true;
}
function calDate() { }
