// Help: the screens name their help page ('/client_list.htm'); the help pages live under WebSuiteHelp/ at the
// application's root (they are not part of the repository).
function DisplayHelp(page, modal, el) {
    var root = '/';
    var s = document.getElementsByTagName('script');
    for (var i = 0; i < s.length; i++) if (/includes\/help\.js/i.test(s[i].src)) root = s[i].src.replace(/includes\/help\.js.*$/i, '');
    var w = window.open(root + 'WebSuiteHelp' + (page.charAt(0) == '/' ? '' : '/') + page, 'WebSuiteHelp', 'status=0,top=20,left=70,toolbar=0,width=800,height=600,scrollbars=1,resizable=1');
    if (w) w.focus();
    return false;
}
