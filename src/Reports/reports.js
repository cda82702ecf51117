// The report pages' client script: year checks and the Export buttons that open the download pages.
function ValidateYear(id) {
  var box = document.getElementById(id);
  if (!/^\d{4}$/.test(box.value)) {
    alert('Please enter a year of four digits.');
    box.focus();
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
