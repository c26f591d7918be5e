// The tabular lab-result page's own functions, which the server's startup scripts call.

// No result in the period: says so in place of the table.
function DataExist() {
    $('#DivTable').text('No lab result exists for the selected period.');
}

// Date pickers on From and To, writing dd/mm/yyyy, the format the server parses; a picked date
// raises the change event that the page's own handlers listen to.
function DrawDatePicker() {
    $('#TxtFromDate, #TxttoDate').datepicker({
        dateFormat: 'dd/mm/yy',
        onSelect: function () { this.dispatchEvent(new Event('change')); }
    });
}

// The date-wise table scrolls within the view instead of being clipped by its 100px div.
function SetDatatable() {
    $('#DivTables').css({ height: 'auto', overflow: 'visible' });
    $('#tblLabResult').dataTable({
        scrollY: '300px',
        scrollX: true,
        scrollCollapse: true,
        paging: false,
        ordering: false,
        searching: false,
        info: false
    });
}
