''' <summary>
''' Builds the application's navigation tree as an array of seven top-level MenuItem entries, each
''' with its own sub-option array, with two sub-options (My Cases and the Contractor report)
''' carrying a third level. Every URL is the AppPath setting, forced to end in one slash, followed
''' by a page path. Second-level arrays are attached to their parents first and third-level arrays
''' afterwards. Because arrays hold references to the same MenuItem objects, the later attachments
''' still appear in the returned tree. A new tree is built on every call.
''' </summary>
Public Class ApplicationMenu
	Public Shared Function createMenuOptions() As MenuItem()
		' An upper bound of 6 gives seven slots, indices 0 to 6, and all seven are filled below;
		' the same rule sizes every array here, so subSearch(3) holds four items and subSpr(2)
		' three.
		Dim menu(6) As MenuItem
		Dim subOpt() As MenuItem
		Dim strPath As String
		' AppPath must be present in configuration: a missing key leaves strPath Nothing and the
		' EndsWith call below throws.
		strPath = System.Configuration.ConfigurationSettings.AppSettings("AppPath")
		' Ensures exactly one trailing slash so page paths can be appended directly, e.g. "/app"
		' becomes "/app/" and Home resolves to "/app/frmHome.aspx"; a value already ending in "/"
		' is left as is.
		If strPath.EndsWith("/") = False Then
			strPath = strPath & "/"
		End If

		' Each top-level entry links to the same page as its first sub-option; the last
		' constructor argument is True for every top-level entry and for the two sub-options given
		' children below, and False for the rest.
		menu(0) = New MenuItem(Constants.MENU_HOME_ID, "Home", strPath & "frmHome.aspx", True)
		menu(0).IsHome = True ' Home option must always be enabled.

		menu(1) = New MenuItem(Constants.MENU_NEW_ID, "New", strPath & "New/frmClients.aspx", True)
		Dim subNew(1) As MenuItem
		subNew(0) = New MenuItem(Constants.MENU_NEW_CLIENT_ID, "Client", strPath & "New/frmClients.aspx", False)
		subNew(1) = New MenuItem(Constants.MENU_NEW_CASE_ID, "Case", strPath & "New/frmCase.aspx", False)
		menu(1).SubOptions = subNew

		menu(2) = New MenuItem(Constants.MENU_SEARCH_ID, "Search", strPath & "Search/frmByCaseId.aspx", True)
		Dim subSearch(3) As MenuItem
		subSearch(0) = New MenuItem(Constants.MENU_SEARCH_CASEBYID_ID, "Case by ID", strPath & "Search/frmByCaseId.aspx", False)
		subSearch(1) = New MenuItem(Constants.MENU_SEARCH_ALLCASES_ID, "All Cases", strPath & "Search/frmAllCases.aspx", False)
		subSearch(2) = New MenuItem(Constants.MENU_SEARCH_MYCASES_ID, "My Cases", strPath & "Search/frmMyCases.aspx?status=" & Constants.CONST_CASESTATUS_NORMAL, True)
		subSearch(3) = New MenuItem(Constants.MENU_SEARCH_CLIENT_ID, "Client", strPath & "Search/frmSClient.aspx", False)
		menu(2).SubOptions = subSearch

		menu(3) = New MenuItem(Constants.MENU_SPREADSHEET_ID, "Spreadsheet", strPath & "Spreadsheet/frmImport.aspx", True)
		Dim subSpr(2) As MenuItem
		subSpr(0) = New MenuItem(Constants.MENU_SPREADSHEET_IMPORT_ID, "Import", strPath & "Spreadsheet/frmImport.aspx", False)
		subSpr(1) = New MenuItem(Constants.MENU_SPREADSHEET_EXPORT_ID, "Export", strPath & "Spreadsheet/frmExportCases.aspx", False)
		subSpr(2) = New MenuItem(Constants.MENU_SPREADSHEET_WOFFLINE_ID, "Work Offline", strPath & "Spreadsheet/frmWorkOffline.aspx", False)
		menu(3).SubOptions = subSpr

		menu(4) = New MenuItem(Constants.MENU_MAINTENANCE_ID, "Maintenance", strPath & "Maintenance/frmProfessionals.aspx", True)
		Dim subMaintenance(3) As MenuItem
		subMaintenance(0) = New MenuItem(Constants.MENU_MAINTENANCE_PROFESSIONAL_ID, "Professional", strPath & "Maintenance/frmProfessionals.aspx", False)
		subMaintenance(1) = New MenuItem(Constants.MENU_MAINTENANCE_CONTRACTOR_ID, "Contractor", strPath & "Maintenance/frmContractors.aspx", False)
		subMaintenance(2) = New MenuItem(Constants.MENU_MAINTENANCE_GRANTOFFICE_ID, "Grant Office", strPath & "Maintenance/frmGrantOffices.aspx", False)
		subMaintenance(3) = New MenuItem(Constants.MENU_MAINTENANCE_GRANTTYPE_ID, "Grant Type", strPath & "Maintenance/frmGrantTypes.aspx", False)
		menu(4).SubOptions = subMaintenance

		menu(5) = New MenuItem(Constants.MENU_REPORTS_ID, "Reports", strPath & "Reports/frmTargetsMet.aspx", True)
		Dim subReports(4) As MenuItem
		subReports(0) = New MenuItem(Constants.MENU_REPORTS_TARGETSMET_ID, "Targets Met/Not Met", strPath & "Reports/frmTargetsMet.aspx", False)
		subReports(1) = New MenuItem(Constants.MENU_REPORTS_QSUMM_ID, "Quarterly Summary", strPath & "Reports/frmQSummary.aspx", False)
		subReports(2) = New MenuItem(Constants.MENU_REPORTS_WORKINDAREAS_ID, "Work by Ind. Areas", strPath & "Reports/frmWorkByAreas.aspx", False)
		subReports(3) = New MenuItem(Constants.MENU_REPORTS_GRANTTYPEINDAREAS_ID, "Grant Type by Ind. Areas", strPath & "Reports/frmGTByAreas.aspx", False)
		subReports(4) = New MenuItem(Constants.MENU_REPORTS_CONTRACTOR_ID, "Contractor", strPath & "Reports/frmContractorWorkload.aspx", True)
		menu(5).SubOptions = subReports

		menu(6) = New MenuItem(Constants.MENU_SETTINGS_ID, "Settings", strPath & "Settings/frmUsers.aspx", True)
		Dim submenuSet(1) As MenuItem
		submenuSet(0) = New MenuItem(Constants.MENU_SETTINGS_USERS_ID, "Users", strPath & "Settings/frmUsers.aspx", False)
		submenuSet(1) = New MenuItem(Constants.MENU_SETTINGS_THRESHOLD_ID, "Thresholds Reminders", strPath & "Settings/frmReminders.aspx", False)
		menu(6).SubOptions = submenuSet

		subOpt = New MenuItem(2) {}
		subOpt(0) = New MenuItem(Constants.MENU_SEARCH_MYCASES_NORMAL_ID, "Normal", strPath & "Search/frmMyCases.aspx?status=" & Constants.CONST_CASESTATUS_NORMAL, False)
		subOpt(1) = New MenuItem(Constants.MENU_SEARCH_MYCASES_ATTENTION_ID, "Attention", strPath & "Search/frmMyCases.aspx?status=" & Constants.CONST_CASESTATUS_ATTENTION, False)
		subOpt(2) = New MenuItem(Constants.MENU_SEARCH_MYCASES_IMMEDIATE_ID, "Immediate", strPath & "Search/frmMyCases.aspx?status=" & Constants.CONST_CASESTATUS_IMMATTENTION, False)
		' subSearch(2) is the same object already held in menu(2).SubOptions, so attaching the
		' status options here changes the tree that is returned.
		subSearch(2).SubOptions = subOpt

		' A new array is created rather than the old one refilled, so the three My Cases options
		' attached above are not overwritten by the Contractor children.
		subOpt = New MenuItem(1) {}
		subOpt(0) = New MenuItem(Constants.MENU_REPORTS_CONTRACTOR_WORKLOAD_ID, "Workload", strPath & "Reports/frmContractorWorkload.aspx", False)
		subOpt(1) = New MenuItem(Constants.MENU_REPORTS_CONTRACTOR_STAGEANALYSIS_ID, "Stage Analysis", strPath & "Reports/frmContractorStage.aspx", False)
		subReports(4).SubOptions = subOpt

		Return menu
	End Function
End Class
