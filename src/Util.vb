''' <summary>
''' Shared helpers that bind and select values in list controls through late-bound Object
''' parameters, and that XOR text against a repeatable pseudo-random sequence.
''' </summary>
Public Class Util

    ''' <summary>
    ''' The optional listItem is inserted at index 0 after DataBind, so binding does not remove it.
    ''' This happens only when hasOptionalValue is True and listItem is set.
    ''' </summary>
    Public Shared Sub FillDropDownList(ByRef oSource As Object, ByRef oControl As Object, ByVal prmValue As String, ByVal prmDisplay As String, Optional ByVal hasOptionalValue As Boolean = False, Optional ByVal listItem As Object = Nothing)

        oControl.DataTextField = prmDisplay
        oControl.DataValueField = prmValue
        oControl.DataSource = oSource
        oControl.DataBind()
        If hasOptionalValue And Not listItem Is Nothing Then
            oControl.Items.Insert(0, listItem)
        End If

    End Sub
    ''' <summary>
    ''' A missing value makes IndexOf return -1. The catch selects index 0 if setting the index
    ''' throws.
    ''' </summary>
    Public Shared Sub SelectValueFromDropDown(ByRef oControl As Object, ByVal strValue As String)
        Try
            oControl.SelectedIndex = oControl.Items.IndexOf(oControl.Items.FindByValue(strValue))
        Catch
            oControl.SelectedIndex = 0
        End Try
    End Sub
    Public Shared Function Encrypt(ByVal text)
        Dim key As Object
        Dim i As Object
        Dim a As Object
        Dim k As Object
        Dim b As Object
        key = 64
        b = ""
        ' Rnd(-1) followed by Randomize with a fixed number restarts the same sequence on every
        ' call, so each position always gets the same k. Passing the output through Encrypt again
        ' restores the input.
        Rnd(-1)
        'Generates an initial seed for the number generator...
        Randomize(key)
        For i = 1 To Len(text)
            k = CInt(key * Rnd)
            a = Asc(Mid(text, i, 1))
            b = b & Chr(a Xor k)
        Next
        Return (b)
    End Function
End Class
