Public Class PatientBLL
    ' Patient numbers are stored as 10 characters; an entry of digits only is padded with leading zeros.
    Public Function PatientNumberConvert(text As String) As String
        Dim number As String = text.Trim().ToUpperInvariant()
        If number <> "" AndAlso number.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then Return number.PadLeft(10, "0"c)
        Return number
    End Function
End Class
