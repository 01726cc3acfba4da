' Stand-in for AutoprovLibs, one of the maker's own assemblies, which can't be had here.
' Only the members that HelpersAutoprov calls. The key strings are stand-ins, not the maker's keys.
Imports System.Security.Cryptography

Namespace AutoprovLibs.v2017

    Public Module Cloud
        Public Const AES_Encryption_SDK_INTERN_KEY As String = "stand-in SDK internal key"
        Public Const AES_Encryption_DATABASE_INTERNAL_KEY As String = "stand-in database internal key"

        ''' <summary>AES, its key the SHA-256 of the key string; Base64 of a random IV and the cipher bytes.</summary>
        Public Class AESCrypto
            Private Shared Function CreateAes(key As String) As Aes
                Dim aes = System.Security.Cryptography.Aes.Create()
                Using sha = SHA256.Create()
                    aes.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(key))
                End Using
                Return aes
            End Function

            Public Class Encryption
                Public Shared Function String2String(plain As String, key As String) As String
                    Using aes = CreateAes(key)
                        aes.GenerateIV()
                        Dim data = Text.Encoding.UTF8.GetBytes(plain)
                        Dim cipher = aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)
                        Dim all(aes.IV.Length + cipher.Length - 1) As Byte
                        aes.IV.CopyTo(all, 0)
                        cipher.CopyTo(all, aes.IV.Length)
                        Return Convert.ToBase64String(all)
                    End Using
                End Function
            End Class

            Public Class Decryption
                ''' <summary>Throws on text that it can't decrypt.</summary>
                Public Shared Function String2String(cipherText As String, key As String) As String
                    Dim all = Convert.FromBase64String(cipherText)
                    Using aes = CreateAes(key)
                        Dim iv(15) As Byte
                        Array.Copy(all, iv, 16)
                        aes.IV = iv
                        Dim plain = aes.CreateDecryptor().TransformFinalBlock(all, 16, all.Length - 16)
                        Return Text.Encoding.UTF8.GetString(plain)
                    End Using
                End Function
            End Class
        End Class

        Public Class Enums
            Public Enum RequestType
                NotSet = 0
                Polling = 1
                AutoConfiguration = 2
            End Enum

            Public Enum LicenseLevelOfProduct
                NotSet = 0
                Basic = 1
            End Enum
        End Class
    End Module

End Namespace

Namespace AutoprovLibs.v2

    Public Class Config
        Public Shared Function GetConfig(isReload As Boolean, configID As Integer) As Structures.Config
            Return New Structures.Config()
        End Function
    End Class

End Namespace

Namespace AutoprovLibs.v2.Structures

    Public Class Config
        Public Class Enums
            Public Enum InteractionType
                ReloadProfiles = 1
            End Enum
        End Class
    End Class

    Public Class BrandParamSalt
        Public Property SchemeGUID As String
        Public Property SaltKey As String
    End Class

    Public Class AutoprovProfile
        Public Property Scheme As DB.Scheme
        Public Property Params As String
        Public Property ParamsGroup As String

        Public Sub New(scheme As DataRow, params As String, paramsGroup As String)
            Me.Scheme = New DB.Scheme With {.GUID = CStr(scheme("GUID"))}
            Me.Params = params
            Me.ParamsGroup = paramsGroup
        End Sub
    End Class

End Namespace

Namespace AutoprovLibs.v2.Structures.DB

    Public Class Scheme
        Public Property GUID As String
    End Class

End Namespace
