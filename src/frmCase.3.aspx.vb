Partial Public Class frmCase
    Inherits CAMSBasePage

#Region "Declarations"

#End Region

End Class
