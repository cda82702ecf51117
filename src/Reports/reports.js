// The report pages' client script: year checks and the Export buttons that open the download pages.
// One alert for each mistake: the blurs caused by the alert and by the focus moving back raise no
// further alert until the user types or clicks again.
var yearAlerted = false;
document.addEventListener('keydown', function () { yearAlerted = false; }, true);
document.addEventListener('mousedown', function () { yearAlerted = false; }, true);
function ValidateYear(id) {
  var box = document.getElementById(id);
  if (!/^\d{4}$/.test(box.value)) {
    if (!yearAlerted) {
      yearAlerted = true;
      alert('Please enter a year of four digits.');
      box.focus();
    }
    return false;
  }
  return true;
}
function fnExport(page) {
  if (!ValidateYear('txtYearIni') || !ValidateYear('txtYearEnd')) return;
  var ddl = document.getElementById('ddlQuarter');
  window.location = page + '?yearini=' + document.getElementById('txtYearIni').value +
    '&yearend=' + document.getElementById('txtYearEnd').value + '&quarter=' + ddl.options[ddl.selectedIndex].value;
}
function fnExportContractor() {
  var ddl = document.getElementById('ddlContractor');
  var id = ddl.options[ddl.selectedIndex].value;
  if (id == '') {
    alert('Please select a contractor.');
    return;
  }
  window.location = 'frmPrintContractorWork.aspx?id=' + id;
}
