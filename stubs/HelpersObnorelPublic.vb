' Stand-in for HelpersObnorelPublic, one of the maker's own assemblies, which can't be had here.
' Only the members that HelpersAutoprov calls; the database is a SQLite file (Mono.Data.Sqlite).
Imports Mono.Data.Sqlite

Namespace HelpersObnorelPublic

    Public Class Enums
        Public Enum CheckInputType
            HEX = 1
        End Enum
    End Class

    Public Class Common
        ''' <summary>True when the text is not empty and holds only characters of the given type.</summary>
        Public Shared Function CheckInput(text As String, inputType As Enums.CheckInputType) As Boolean
            If String.IsNullOrEmpty(text) Then Return False
            For Each c As Char In text
                If Not Uri.IsHexDigit(c) Then Return False
            Next
            Return True
        End Function

        Public Shared Function StringsEqual(a As String, b As String) As Boolean
            Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class Data
        ''' <summary>
        ''' A new T whose public properties are set from the text's "Name=Value" entries, split on
        ''' separator. Names ignore case; entries that name no property are skipped.
        ''' </summary>
        Public Shared Function QueryStringToObject(Of T As New)(text As String, separator As String) As T
            Dim result As New T()
            If String.IsNullOrEmpty(text) Then Return result
            For Each entry As String In Split(text, separator)
                Dim pos = entry.IndexOf("=")
                If pos > 0 Then
                    Dim prop = GetType(T).GetProperty(entry.Substring(0, pos), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                    If prop IsNot Nothing AndAlso prop.CanWrite Then
                        prop.SetValue(result, entry.Substring(pos + 1))
                    End If
                End If
            Next
            Return result
        End Function
    End Class

    Public Class SQL2
        ''' <summary>Set by the caller, e.g. "Data Source=autoprov.db".</summary>
        Public Shared Property ConnectionString As String

        Public Shared Sub ExecuteCommand(sql As System.Text.StringBuilder)
            Using conn As New SqliteConnection(ConnectionString)
                conn.Open()
                Using cmd As New SqliteCommand(sql.ToString(), conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Public Shared Function GetDataTable(sql As String) As DataTable
            Dim dt As New DataTable()
            Using adapter As New SqliteDataAdapter(sql, ConnectionString)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Class

End Namespace
