' Gives pages one application-wide cookie to read values from; when the request lacks it,
' GetJallelioCookie adds a new empty cookie that expires in one year to the response before
' returning it.
Imports System.Web
Public Class CookieManager
	Public Shared Function GetJallelioCookie(ByRef req As HttpRequest, ByRef res As HttpResponse) As HttpCookie
		Dim JallelioCookie As HttpCookie

		JallelioCookie = req.Cookies.Get(Constants.CONST_TYPE_COOKIE)
		If JallelioCookie Is Nothing Then
			JallelioCookie = New HttpCookie(Constants.CONST_TYPE_COOKIE)
			JallelioCookie.Expires = Date.Now.AddYears(1)
			res.Cookies.Add(JallelioCookie)
		End If
		Return JallelioCookie
	End Function

	Public Shared Function GetCookieValue(ByRef req As HttpRequest, ByRef res As HttpResponse, ByVal cookieKey As String) As String
		Dim JallelioCookie As HttpCookie

		JallelioCookie = GetJallelioCookie(req, res)
		If JallelioCookie Is Nothing = False Then
			' Returns Nothing when the key is absent, as on a first visit when the cookie was just
			' created empty.
			Return JallelioCookie.Values.Get(cookieKey)
		Else
			Return Nothing
		End If
	End Function
End Class
