' Stand-in for HelpersNinjaTools, one of the maker's own assemblies, which can't be had here.
' Only the member that HelpersAutoprov calls.
Namespace HelpersNinjaTools

    Public Module Crypto
        ''' <summary>
        ''' Decrypts what AESCrypto.Encryption.String2String(plain, key) made; "" when the text is
        ''' empty or can't be decrypted.
        ''' </summary>
        Public Function DecryptString(text As String, key As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Try
                Return AutoprovLibs.v2017.Cloud.AESCrypto.Decryption.String2String(text, key)
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Module

End Namespace
