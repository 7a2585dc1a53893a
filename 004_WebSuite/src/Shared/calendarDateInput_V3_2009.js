// Date boxes of the custom fields: the date typed is checked when the box changes (AttachDateValidation).
function gf_AttachJQueryCalendar(sel) {
    var t = jQuery(sel);
    if (!t.attr('data-datecheck')) t.attr('data-datecheck', '1').bind('change', function () { AttachDateValidation(this); });
}
