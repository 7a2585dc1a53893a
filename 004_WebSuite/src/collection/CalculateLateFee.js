// Collection Invoices: the Billing PtO period, the detail tab and the page-number box.
// A new period posts the page back; its handler (ddPTOPeriod_SelectedIndexChanged) fills the date boxes.
function fs_SetPTO() { document.forms[0].submit(); return true; }
function TogglePanelDetail(n) { var p = document.getElementById('pnlDetails'); if (p) p.style.display = p.style.display == 'none' ? '' : 'none'; }
function fp_ReSizePanelDetail() { }
function validatepage() {
    var b = document.getElementById('pagenumber'), c = document.getElementById('pageCount');
    var max = c ? parseInt(c.innerHTML.replace(/[^0-9]/g, ''), 10) : 0, n = parseInt(b.value, 10);
    if (isNaN(n) || n < 1 || (max > 0 && n > max)) { b.value = 1; return false; }
    return true;
}
function Non_Modal_GoodbyeMessage() { }
