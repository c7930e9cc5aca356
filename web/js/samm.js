// Client functions that the module's controls call.

// Opens the form page of the table (e.g. ter_contacto -> forms/ter/ter_contacto.aspx) in a new
// window; p_str_consulta is the query, e.g. '&id=5' or '&ter=3&suc=7'.
function popup_ventanaNuevo(p_str_tabla, p_a, p_b, p_c, p_str_consulta) {
    var str_modulo = p_str_tabla.split('_')[0];
    window.open('../' + str_modulo + '/' + p_str_tabla + '.aspx?' + (p_str_consulta || '').replace(/^&/, ''), '_blank', 'scrollbars=1,resizable=1,width=900,height=700');
}

// Hides the tooltip balloon of the toolbar, if one is shown.
function ocultar_bocadillo() {
    var div = document.getElementById('bocadillo');
    if (div) div.style.display = 'none';
}

// Tree with checkboxes: checking a node checks or unchecks the nodes below it.
function HandleCheckbox(evt) {
    var src = evt.target || evt.srcElement;
    if (!src || src.type !== 'checkbox') return;
    var tabla = src.closest('table');
    var hijos = tabla ? tabla.nextElementSibling : null;
    if (hijos && (hijos.tagName === 'DIV' || hijos.tagName === 'SPAN')) {
        var chks = hijos.querySelectorAll('input[type=checkbox]');
        for (var i = 0; i < chks.length; i++) chks[i].checked = src.checked;
    }
}

// The same for a contact's branches tree.
function HandleCheckboxContacto(evt, p_tree) {
    HandleCheckbox(evt);
}

// Header checkbox of a grid: checks or unchecks the rows' checkboxes (p_int_filas rows).
function s_checkTodo(p_chk, p_int_filas) {
    var grilla = p_chk.closest('table');
    var chks = grilla.querySelectorAll('input[type=checkbox]');
    for (var i = 0; i < chks.length && i <= p_int_filas; i++) chks[i].checked = p_chk.checked;
}
