''' <summary>
''' Formats dates as 'yyyy-MM-ddTHH-mm-ss'; an unset date becomes 1899-12-31T00-00-00.
''' </summary>
Public Class Formatting
  Public Shared Function AprDate(inDate As Date) As String
    If inDate = Nothing Then
      inDate = New DateTime(1899, 12, 31)
    End If
    AprDate = Format(inDate, "yyyy-MM-ddTHH-mm-ss")
  End Function

End Class
