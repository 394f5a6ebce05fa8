// Client side of the admin pages: the message box, date pickers, the status column and the
// Print, Close and key wiring. The wiring sits on the document, so it survives each
// UpdatePanel round trip that re-renders the buttons.

function ShowError(title, text) {
    var box = document.getElementById('divmessg');
    box.textContent = title + ': ' + text;
    box.style.display = 'block';
}

// Opens the browser's own date picker from a text field and writes the picked day back as
// dd/MM/yyyy. A field that already has its picker gets no second one.
function addDatePicker(id) {
    var field = document.getElementById(id);
    if (!field || field.datePicker) return;
    var picker = field.datePicker = document.createElement('input');
    picker.type = 'date';
    picker.className = 'datePicker';
    picker.tabIndex = -1;
    picker.addEventListener('change', function () {
        if (picker.value) field.value = picker.value.split('-').reverse().join('/');
    });
    field.addEventListener('click', function () {
        picker.value = field.value.split('/').reverse().join('-');
        picker.showPicker();
    });
    field.parentNode.insertBefore(picker, field.nextSibling);
}

function FrDate() { addDatePicker('txtFromDate'); }

function ToDate() { addDatePicker('txtToDate'); }

// The list holds one status only, so its column says the same on every row: hide it.
function status() {
    var cells = document.querySelectorAll('.TDSTATUS1');
    for (var i = 0; i < cells.length; i++) cells[i].style.display = 'none';
}

document.addEventListener('click', function (e) {
    var id = e.target.id;
    if (id === 'btnPrint') window.print();
    else if (id === 'btnClose' || id === 'btnDialogClose') window.close();
});

document.addEventListener('keydown', function (e) {
    var id = e.altKey && { KeyR: 'btnSearch', KeyP: 'btnPrint', KeyO: 'btnClose' }[e.code];
    if (!id) return;
    e.preventDefault();
    document.getElementById(id).click();
});
