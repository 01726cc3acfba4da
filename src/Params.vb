Public Class Params
    ''' <summary>
    ''' Params kept one a line parse like "|"-separated ones: each line break becomes "|".
    ''' isGroupParams changes nothing.
    ''' </summary>
    Public Shared Function GetCleanParams(strParams As String, isGroupParams As Boolean) As String
        If strParams Is Nothing Then
            Return ""
        End If
        Return strParams.Replace(vbCrLf, "|").Replace(vbLf, "|").Replace(vbCr, "|")
    End Function
End Class
