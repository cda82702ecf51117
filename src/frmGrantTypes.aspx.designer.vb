Partial Public Class frmGrantTypes

    '''<summary>
    '''txtGrantType control.
    '''</summary>
    Protected WithEvents txtGrantType As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAbbreviation control.
    '''</summary>
    Protected WithEvents txtAbbreviation As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtThreshold control.
    '''</summary>
    Protected WithEvents txtThreshold As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dgResults control.
    '''</summary>
    Protected WithEvents dgResults As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lblTotalRecords control.
    '''</summary>
    Protected WithEvents lblTotalRecords As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalPages control.
    '''</summary>
    Protected WithEvents lblTotalPages As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtRecordsPerPage control.
    '''</summary>
    Protected WithEvents txtRecordsPerPage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgBtnRefresh control.
    '''</summary>
    Protected WithEvents imgBtnRefresh As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''pnlResults control.
    '''</summary>
    Protected WithEvents pnlResults As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblMsgNoResults control.
    '''</summary>
    Protected WithEvents lblMsgNoResults As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlNoResults control.
    '''</summary>
    Protected WithEvents pnlNoResults As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hdEvent control.
    '''</summary>
    Protected WithEvents hdEvent As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdAction control.
    '''</summary>
    Protected WithEvents hdAction As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdRowId control.
    '''</summary>
    Protected WithEvents hdRowId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lblValAbbrev control.
    '''</summary>
    Protected WithEvents lblValAbbrev As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PagingBar1 control.
    '''</summary>
    Protected WithEvents PagingBar1 As Global.PACNET.WebControls.PagingBar

    '''<summary>
    '''mnuCams control.
    '''</summary>
    Protected WithEvents mnuCams As Global.CAMS.Menu
End Class
