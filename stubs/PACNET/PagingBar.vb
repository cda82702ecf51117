' Stand-in for PACNET.WebControls.PagingBar, a paging control that cannot be had here: renders
' First/Previous, the page numbers and Next/Last as postback links and raises ChangePage.
Imports System.Web.UI

Namespace PACNET.WebControls

    Public Class ChangePageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal page As Integer)
            SelectedPage = page
        End Sub

        Public ReadOnly Property SelectedPage As Integer
    End Class

    Public Class PagingBar
        Inherits Control
        Implements IPostBackEventHandler

        Public Event ChangePage(ByVal sender As Object, ByVal e As ChangePageEventArgs)

        Public Property TotalNPages As Integer
            Get
                Return If(ViewState("TotalNPages"), 1)
            End Get
            Set(ByVal value As Integer)
                ViewState("TotalNPages") = value
            End Set
        End Property

        Public Property CurrentPage As Integer
            Get
                Return If(ViewState("CurrentPage"), 1)
            End Get
            Set(ByVal value As Integer)
                ViewState("CurrentPage") = value
            End Set
        End Property

        ''' <summary>The number of page links shown at once (never more than TotalNPages).</summary>
        Public Property PagesDisplayed As Integer
            Get
                Return If(ViewState("PagesDisplayed"), 10)
            End Get
            Set(ByVal value As Integer)
                ViewState("PagesDisplayed") = value
            End Set
        End Property

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim page As Integer = Convert.ToInt32(eventArgument)
            If page >= 1 AndAlso page <= TotalNPages Then RaiseEvent ChangePage(Me, New ChangePageEventArgs(page))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim shown As Integer = Math.Max(1, Math.Min(PagesDisplayed, TotalNPages))
            Dim first As Integer = Math.Max(1, Math.Min(CurrentPage - shown \ 2, TotalNPages - shown + 1))
            writer.Write("<span id=""" & ClientID & """>")
            RenderLink(writer, 1, "&lt;&lt;")
            RenderLink(writer, CurrentPage - 1, "&lt;")
            For p As Integer = first To first + shown - 1
                RenderLink(writer, p, p.ToString)
            Next
            RenderLink(writer, CurrentPage + 1, "&gt;")
            RenderLink(writer, TotalNPages, "&gt;&gt;")
            writer.Write("</span>")
        End Sub

        Private Sub RenderLink(ByVal writer As HtmlTextWriter, ByVal page As Integer, ByVal text As String)
            If page = CurrentPage OrElse page < 1 OrElse page > TotalNPages Then
                writer.Write(" <span>" & text & "</span>")
            Else
                writer.Write(" <a href=""" & Me.Page.ClientScript.GetPostBackClientHyperlink(Me, page.ToString) & """>" & text & "</a>")
            End If
        End Sub
    End Class

End Namespace
