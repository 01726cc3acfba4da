' Builds AutoprovProfile objects from a scheme table and a parameter table, and reads profiles
' back from application-wide state. GetAllProfiles pairs each scheme with its first active type-9
' and type-0 parameter rows. It decrypts the params_enc copy when one is present. After all
' profiles are built, it stores encrypted copies for rows that lacked one. GetProfile and
' GetSchemes read the list kept under 'AppVarName_Profiles', and only GetProfile asks for a reload
' when a scheme is missing.
Imports AutoprovLibs.v2.Structures.DB
Imports HelpersObnorelPublic

''' <summary>
''' Profiles
''' </summary>
Public Class Profiles
    Public Shared Function GetAllProfiles(dtSchemes As DataTable, dtParams As DataTable) As List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
        Dim autoprovProfiles = New List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
        Dim updateProfiles = New List(Of UpdateRecord)
        Dim isEncryptedParamsSet = False
        Dim fieldname = String.Empty
        Dim fieldnameEnc = String.Empty
        ' fieldname and fieldnameEnc are set only when those columns exist, matched through
        ' Common.StringsEqual; isEncryptedParamsSet decides whether any encryption handling runs.
        For Each dcParamsColumn As DataColumn In dtParams.Columns
            Dim dcName = dcParamsColumn.ColumnName
            If Common.StringsEqual(dcName, "params") Then
                fieldname = dcName
            End If
            If Common.StringsEqual(dcName, "params_enc") Then
                isEncryptedParamsSet = True
                fieldnameEnc = dcName
            End If
        Next

        ' Schemes whose GUID is listed here keep using the plain params column, with no decryption
        ' and no encrypted copy written.
        Dim guidList = New List(Of String) From {"b322dfe869b24ebda9ec81f9d7f716fb", "99fc8b4d1ae04fee884767fd8e309c85", "0fa832d112ac419c948bfb9d17b201b3", "b75d35768dc24336b11471279352f819", "b930c6888f6146d38a02f6527aecc94b", "6e094e211d3249329c60c69ca51283d6", "8cdf328076e648b7a86f9ac2ec9d240b", "d9b7a10cad084396b91e1987447377b9", "afe134ce7aeb422fae7d1befa9b9eb13", "e9a06be042034f458c57b45e3be4ec9d", "973d69c961174d7796d2042fb6ada20c", "52d6b4a076e845b8b87154542a5de815"}

        For Each drSchemes As DataRow In dtSchemes.Rows
            Dim schemeGUID = CStr(drSchemes("GUID"))

            Dim paramsStr = ""
            Dim paramsGroupStr = ""
            ' When several active rows match, only the first returned row of each type is used.
            Dim drParams = dtParams.Select($"Active=1 AND SchemeGUID='{schemeGUID}' AND ParamsType=9")
            Dim drParamsGroup = dtParams.Select($"Active=1 AND SchemeGUID='{schemeGUID}' AND ParamsType=0")

            Dim params As DataRow = Nothing
            Dim paramsGroup As DataRow = Nothing

            If drParams.Length > 0 Then
                params = drParams(0)
            End If

            If drParamsGroup.Length > 0 Then
                paramsGroup = drParamsGroup(0)
            End If

            If params IsNot Nothing Then
                paramsStr = CStr(params(fieldname))
                Dim isEncryptionTime = (guidList.Find(Function(x) Common.StringsEqual(x, schemeGUID)) Is Nothing)
                If isEncryptedParamsSet Then
                    If isEncryptionTime Then
                        Dim paramsEncrypted As String = Convert.ToString(params(fieldnameEnc))
                        If Not String.IsNullOrEmpty(paramsEncrypted) Then
                            paramsStr = AutoprovLibs.v2017.Cloud.AESCrypto.Decryption.String2String(paramsEncrypted, AutoprovLibs.v2017.Cloud.AES_Encryption_DATABASE_INTERNAL_KEY)
                        ElseIf Not String.IsNullOrEmpty(paramsStr) Then
                            ' This run still uses the plain text; the encrypted copy is only
                            ' queued here and written after the loop.
                            updateProfiles.Add(New UpdateRecord With {
                                .GUID = CStr(params("GUID")),
                                .Params_Enc = AutoprovLibs.v2017.Cloud.AESCrypto.Encryption.String2String(paramsStr, AutoprovLibs.v2017.Cloud.AES_Encryption_DATABASE_INTERNAL_KEY)
                            })
                        End If
                    End If
                End If
            End If

            If paramsGroup IsNot Nothing Then
                ' Group parameters are always read from the plain column, never decrypted.
                If Not String.IsNullOrEmpty(CStr(paramsGroup(fieldname))) Then
                    paramsGroupStr = CStr(paramsGroup(fieldname))
                End If
            End If
            Dim newProfile = New AutoprovLibs.v2.Structures.AutoprovProfile(drSchemes, paramsStr, paramsGroupStr)
            autoprovProfiles.Add(newProfile)
        Next

        For Each record In updateProfiles
            Dim sb = New System.Text.StringBuilder()
            ' Single quotes are doubled inside both literals, and one UPDATE is executed per
            ' queued record.
            sb.AppendFormat("UPDATE ninja_params SET params_enc='{0}' WHERE GUID='{1}';", Replace(record.Params_Enc, "'", "''"), Replace(record.GUID, "'", "''"))
            sb.AppendLine()
            HelpersObnorelPublic.SQL2.ExecuteCommand(sb)
        Next

        Return autoprovProfiles
    End Function

    Private Class UpdateRecord
        Friend Property GUID As String
        Friend Property Params_Enc As String
    End Class

    ''' <summary>
    ''' Searches at most twice: if the first search fails while a list is cached, it asks for a
    ''' profile reload and searches once more, then returns Nothing if the scheme is still absent.
    ''' </summary>
    Public Shared Function GetProfile(schemeGUID As String) As AutoprovLibs.v2.Structures.AutoprovProfile
        Dim isReloaded As Boolean = False
        Dim profile As AutoprovLibs.v2.Structures.AutoprovProfile
        Do
            profile = Nothing
            Dim _myProfiles As List(Of AutoprovLibs.v2.Structures.AutoprovProfile) = CType( _
                Application.GetApplicationGlobalVariable("AppVarName_Profiles"), _
                List(Of AutoprovLibs.v2.Structures.AutoprovProfile) _
                )

            ' With no cached list it returns Nothing at once, without asking for a reload.
            If _myProfiles Is Nothing Then
                Exit Do
            End If
            profile = _myProfiles.Find(Function(x) (x.Scheme.GUID = schemeGUID))
            If profile IsNot Nothing Then
                Exit Do
            End If
            If isReloaded Then
                Exit Do
            End If
            Dim config As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(False, 0)
            Application.v2.SetApplicationGlobalVariable(config, AutoprovLibs.v2.Structures.Config.Enums.InteractionType.ReloadProfiles, True)
            isReloaded = True
        Loop
        Return profile
    End Function

    ''' <summary>
    ''' Reads the cached list directly from HttpContext.Current, so it needs a current request;
    ''' without a cached list it returns an empty list and, unlike GetProfile, never reloads.
    ''' </summary>
    Public Shared Function GetSchemes() As List(Of AutoprovLibs.v2.Structures.DB.Scheme)
        Dim context As System.Web.HttpApplicationState = System.Web.HttpContext.Current.Application
        Dim _myProfiles As List(Of AutoprovLibs.v2.Structures.AutoprovProfile) = context("AppVarName_Profiles")
        Dim _mySchemes = New List(Of AutoprovLibs.v2.Structures.DB.Scheme)

        If _myProfiles IsNot Nothing Then
            For Each _myProfile As AutoprovLibs.v2.Structures.AutoprovProfile In _myProfiles
                _mySchemes.Add(_myProfile.Scheme)
            Next
        End If
        Return _mySchemes
    End Function
End Class
