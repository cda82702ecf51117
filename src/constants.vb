''' <summary>
''' Holds the application's shared constant values: session and cookie key names, integer error
''' codes, string result codes for insert, update and delete, case status and stage codes, access
''' group codes, notification templates and menu item IDs. They are compile-time constants, so
''' callers compare against them or fill copies of the templates rather than changing them.
''' </summary>
Public Class Constants
	''' <summary>
	''' Session key under which the logged-in user is stored.
	''' </summary>
	Public Const CONST_TYPE_SESSION_NAME As String = "CAMS_USER"
	Public Const CONST_TYPE_COOKIE As String = "CAMS"
	Public Const CONST_TYPE_COOKIE_LOGIN_USER As String = "LOGIN_USER"

	'Error Code
	Public Const CONST_ERROR_ACCESSDENIED_TOPAGE As Int32 = 11
	Public Const CONST_ERROR_ACCESSDENIED_TOCASE As Int32 = 12
	Public Const CONST_ERROR_ACCESSDENIED_TOAPP As Int32 = 13
	''' <summary>
	''' The tens digit groups the integer error codes: 11 to 13 are denied access to a page, a case
	''' or the application, 21 is an expired session, and 31 to 34 concern a user.
	''' </summary>
	Public Const CONST_ERROR_SESSION_EXPIRED As Int32 = 21
	Public Const CONST_ERROR_USER_IN_CASE_HA As Int32 = 31
	Public Const CONST_ERROR_USER_IN_CASE_TA As Int32 = 32
	Public Const CONST_ERROR_USER_IN_GRANTOFFICE As Int32 = 33
	Public Const CONST_ERROR_USER_NOTDELETED As Int32 = 34

	' Insert, Update, Delete messages
	Public Const CONST_MSG_INSERT_SUCCES As String = "INS_SUCCESS"
	Public Const CONST_MSG_INSERT_NOSUCCES As String = "INS_NOSUCCESS"
	Public Const CONST_MSG_INSERT_CLIENT_INFOEXISTS As String = "INFO_EXISTS"
	Public Const CONST_MSG_INSERT_CLIENT_IDEXISTS As String = "ID_EXISTS"

	Public Const CONST_MSG_UPDATE_SUCCES As String = "UPD_SUCCESS"
	Public Const CONST_MSG_UPDATE_NOSUCCES As String = "UPD_NOSUCCESS"
	''' <summary>
	''' Update has two separate codes, one for the old ID and one for the new ID, while delete has a
	''' single NOEXISTS code.
	''' </summary>
	Public Const CONST_MSG_UPDATE_OLDNOEXISTS As String = "OLDID_NOEXISTS"
	Public Const CONST_MSG_UPDATE_NEWEXISTS As String = "NEWID_EXISTS"

	Public Const CONST_MSG_DELETE_SUCCES As String = "DEL_SUCCESS"
	Public Const CONST_MSG_DELETE_NOSUCCES As String = "DEL_NOSUCCESS"
	Public Const CONST_MSG_DELETE_NOEXISTS As String = "NOEXISTS"

	''' <summary>
	''' Unlike the error codes above, this one is a String, so it matches the insert, update and
	''' delete result codes rather than the Int32 codes.
	''' </summary>
	Public Const CONST_ERROR_UNEXPECTED As String = "ERROR_UNEXPECTED"

	' Constants
	Public Const CONST_CASESTATUS_NORMAL As String = "N"
	Public Const CONST_CASESTATUS_ATTENTION As String = "A"
	''' <summary>
	''' Status codes are one or two letters, and "A" is contained in "IA", so tests must compare the
	''' whole value, because a substring check for "A" would also match "IA".
	''' </summary>
	Public Const CONST_CASESTATUS_IMMATTENTION As String = "IA"
	Public Const CONST_CASESTATUS_CLOSED As String = "CL"
	Public Const CONST_CASESTATUS_CANCELLED As String = "CA"
	Public Const CONST_CASESTAGE_PRELIM As String = "PRELIM"
	Public Const CONST_CASESTAGE_OG As String = "OG"
	Public Const CONST_CASESTAGE_APP As String = "APP"
	Public Const CONST_CASESTAGE_APQ As String = "APQ"
	Public Const CONST_CASESTAGE_SL21 As String = "SL21"
	Public Const CONST_CASESTAGE_OS As String = "OS"
	Public Const CONST_CASESTAGE_COS As String = "COS"
	Public Const CONST_CASESTAGE_COMP As String = "COMP"

	''' <summary>
	''' On the home page only HA and TA get per-user counts.
	''' </summary>
	Public Const CONST_ACCESSGROUP_HA As String = "HA"
	Public Const CONST_ACCESSGROUP_TA As String = "TA"
	Public Const CONST_ACCESSGROUP_MA As String = "MA"
	Public Const CONST_ACCESSGROUP_AO As String = "AO"

	''' <summary>
	''' Tokens in angle brackets such as &lt;CASEID&gt; mark where case fields go. The bodies
	''' contain &lt;br&gt;, so they are HTML.
	''' </summary>
	Public Const CONST_NOTIF_FORMAT_SL21ISSUED_SUBJECT As String = "SL21 Issued: <CASEID> - <APPLNIN>"
	Public Const CONST_NOTIF_FORMAT_SL21ISSUED_BODY As String = "Client's Surname: <SURNAME> <br>Client's Name: <NAME>"
	Public Const CONST_NOTIF_FORMAT_CASEUNLOCKED_SUBJECT As String = "Case unlocked: <CASEID> - <APPLNIN>"
	''' <summary>
	''' Both notification bodies are the same text and use the same SURNAME and NAME tokens, so only
	''' the subject prefix tells an SL21 issue from a case unlock.
	''' </summary>
	Public Const CONST_NOTIF_FORMAT_CASEUNLOCKED_BODY As String = "Client's Surname: <SURNAME> <br>Client's Name: <NAME>"

	' Menu Group Options
	Public Const MENU_HOME_ID As Int32 = 10
	''' <summary>
	''' Top-level menu IDs are multiples of 10, and their items take the next values within that
	''' ten, for example 21 and 22 under 20.
	''' </summary>
	Public Const MENU_NEW_ID As Int32 = 20
	Public Const MENU_NEW_CASE_ID As Int32 = 21
	Public Const MENU_NEW_CLIENT_ID As Int32 = 22
	Public Const MENU_SEARCH_ID As Int32 = 30
	Public Const MENU_SEARCH_ALLCASES_ID As Int32 = 31
	Public Const MENU_SEARCH_CASEBYID_ID As Int32 = 32
	Public Const MENU_SEARCH_MYCASES_ID As Int32 = 33
	Public Const MENU_SEARCH_MYCASES_NORMAL_ID As Int32 = 331
	Public Const MENU_SEARCH_MYCASES_ATTENTION_ID As Int32 = 332
	Public Const MENU_SEARCH_MYCASES_IMMEDIATE_ID As Int32 = 333
	Public Const MENU_SEARCH_CLIENT_ID As Int32 = 34

	Public Const MENU_SPREADSHEET_ID As Int32 = 40
	Public Const MENU_SPREADSHEET_IMPORT_ID As Int32 = 41
	Public Const MENU_SPREADSHEET_EXPORT_ID As Int32 = 42
	Public Const MENU_SPREADSHEET_WOFFLINE_ID As Int32 = 43

	Public Const MENU_MAINTENANCE_ID As Int32 = 50
	Public Const MENU_MAINTENANCE_CONTRACTOR_ID As Int32 = 51
	Public Const MENU_MAINTENANCE_GRANTOFFICE_ID As Int32 = 52
	Public Const MENU_MAINTENANCE_PROFESSIONAL_ID As Int32 = 53
	Public Const MENU_MAINTENANCE_GRANTTYPE_ID As Int32 = 54

	Public Const MENU_REPORTS_ID As Int32 = 60
	Public Const MENU_REPORTS_TARGETSMET_ID As Int32 = 61
	Public Const MENU_REPORTS_QSUMM_ID As Int32 = 62
	Public Const MENU_REPORTS_WORKINDAREAS_ID As Int32 = 63
	Public Const MENU_REPORTS_GRANTTYPEINDAREAS_ID As Int32 = 64
	Public Const MENU_REPORTS_CONTRACTOR_ID As Int32 = 65
	''' <summary>
	''' Third-level IDs append a digit to their parent, so 651 and 652 sit under 65 just as 331 to
	''' 333 sit under 33. Integer division by 10 gives the parent, for example 652 \ 10 = 65.
	''' </summary>
	Public Const MENU_REPORTS_CONTRACTOR_WORKLOAD_ID As Int32 = 651
	Public Const MENU_REPORTS_CONTRACTOR_STAGEANALYSIS_ID As Int32 = 652

	Public Const MENU_SETTINGS_ID As Int32 = 70
	Public Const MENU_SETTINGS_USERS_ID As Int32 = 71
	Public Const MENU_SETTINGS_THRESHOLD_ID As Int32 = 72

End Class
