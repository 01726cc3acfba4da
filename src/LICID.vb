Public Class LICID
    ''' <summary>
    ''' Sets LICID_Left to the left half of LICID; LICID stays as it is.
    ''' </summary>
    Public Shared Sub ParseLICID(ByRef LICID As String, ByRef LICID_Left As String)
        LICID_Left = Left(LICID, Len(LICID) \ 2)
    End Sub
End Class
