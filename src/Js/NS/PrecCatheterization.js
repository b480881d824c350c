// Yes and No of "Anaesthologist to be informed" (ChkAnaesY_n, ChkAnaesN_n): ticking one unticks the other.
function mutex(el) {
    if (!el.checked) return;
    var other = el.id.indexOf('ChkAnaesY_') == 0 ? el.id.replace('ChkAnaesY_', 'ChkAnaesN_') : el.id.replace('ChkAnaesN_', 'ChkAnaesY_');
    document.getElementById(other).checked = false;
}
