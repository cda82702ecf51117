Partial Public Class frmCase
    Inherits CAMSBasePage

    ''' <summary>
    ''' ASP.NET creates the page through a public parameterless constructor. It must stay that way,
    ''' and it runs the base page constructor first.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "   Web Form Designer Generated Code   "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region

    'Methods, Properties and Variables
    'See base class: CAMSBasePage 


#Region "Declarations"

    'Declare DateTimeFormatInfo 
    Private myDTFI As New System.Globalization.DateTimeFormatInfo()

    ''' <summary>
    ''' In .NET custom date formats "MM" means month and "mm" means minutes, so keep the case as
    ''' written. Day comes first, then month, then four-digit year: day 5 of month 3 gives "05/03/"
    ''' followed by the year. When parsing exactly against this pattern, day and month must have two
    ''' digits. The "/" is replaced by the date separator of whatever format provider is supplied,
    ''' not always a literal slash.
    ''' </summary>
    Private strDateFormat As String = "dd/MM/yyyy"

#End Region


End Class
