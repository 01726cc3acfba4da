Imports HelpersObnorelPublic
Imports HelpersNinjaTools
Imports System.Web
Imports AutoprovLibs.v2017.Cloud

Public Class IncomingParams

    ''' <summary>
    ''' Built once per polling request. The constructor fills the public fields below, and leaves
    ''' them at their defaults (Nothing, False, 0) when the encrypted payload fails its checks.
    ''' </summary>
    Public Class Poll

        ''' <summary>
        ''' Key used to decrypt request values: the internal AES key on the encrypted path,
        ''' otherwise the caller's LicenseSaltKey or a per-scheme salt that replaces it.
        ''' </summary>
        Public SaltKey As String
        Public LICID As String
        ''' <summary>
        ''' Set to "" on a successful encrypted parse; on the plain path the constructor passes it
        ''' to ParseLICID along with LICID.
        ''' </summary>
        Public LICID_Left As String
        Public PrevMachineID As String
        ''' <summary>
        ''' Defaults to 1033; only the plain path can change it, from a numeric "lcid" key.
        ''' </summary>
        Public LCID As Integer
        Public SchemeGUID As String
        Public AccountGUID As String
        Public LicenseKey As String
        Public SecureCrypt As Boolean
        Public IsDemo As Boolean
        Public ACSUsername As String
        Public ACSPassword As String
        Public SoftwareVersion As String
        Public BuildNumber As String
        Public Profile As AutoprovLibs.v2.Structures.AutoprovProfile
        Public IsMIAEngine As Boolean
        ''' <summary>
        ''' Starts at NotSet and is only changed on a successful encrypted parse.
        ''' </summary>
        Public LicenseLevelOfProduct As AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct = AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.NotSet

        Public Enum ExceptionCode
            empty_scheme_guid = 2013
            profile_not_found = 2021
            profile_has_no_brand_id_defined = 2211
            profile_defined_brand_id_is_0 = 2213
            profile_has_no_param_salt_defined = 2231
            scheme_guid_not_defined_in_encrypted_data = 3465
            brand_id_not_defined_in_encrypted_data = 3471
            phone_id_not_defined_in_encrypted_data = 3482
            scheme_guid_in_qs_does_not_match_with_encrypted_data = 3581
            brand_id_in_qs_does_not_match_with_encrypted_data = 3581
        End Enum

        ''' <summary>
        ''' Entry in Exceptions; the constructor sets only exCode, from an ExceptionCode value, so
        ''' ex and exMessage stay at their defaults.
        ''' </summary>
        Public Class qsException
            Public Property ex As ExceptionCode
            Public Property exCode As Integer
            Public Property exMessage As String
        End Class

        ''' <summary>
        ''' Target of QueryStringToObject for the decrypted polling payload; every value arrives as
        ''' a string and the constructor converts those it needs.
        ''' </summary>
        Public Class qsParams
            Public Property SchemeGUID As String
            Public Property MachineID As String
            Public Property PrevMachineID As String
            Public Property LangCode As String
            Public Property AccountGUID As String
            Public Property LicenseKey As String
            Public Property ACSUsername As String
            Public Property ACSPassword As String
            Public Property SoftwareVersion As String
            Public Property BuildNumber As String
            Public Property EncryptResponse As String 'INTEGER (1 OR 0)
            Public Property IsDemo As String 'INTEGER (1 OR 0)
            Public Property LicenseLevelOfProduct As String
        End Class

        ''' <summary>
        ''' Codes gathered by the constructor; empty means the encrypted payload passed its checks,
        ''' and the plain path never adds to it.
        ''' </summary>
        Public Property Exceptions As New List(Of qsException)

        ''' <summary>
        ''' Chooses the path from "requ" and fills the fields. LicenseSaltKey is used only on the
        ''' plain path, which also needs HttpContext.Current with the salt list in application
        ''' state.
        ''' </summary>
        Public Sub New(ByVal queryString As System.Collections.Specialized.NameValueCollection, ByVal LicenseSaltKey As String)

            Dim RequestType As AutoprovLibs.v2017.Cloud.Enums.RequestType = AutoprovLibs.v2017.Cloud.Enums.RequestType.NotSet
            ' A missing or unparsable value leaves the enum's zero value, and anything other than
            ' Polling takes the plain path; the parse is case-sensitive and also accepts numeric
            ' text.
            [Enum].TryParse(queryString("requ"), RequestType)

            If RequestType = AutoprovLibs.v2017.Cloud.Enums.RequestType.Polling Then

                Dim tmp As String = queryString("data")

                Dim params As qsParams

                Try
                    ' URL decoding turns '+' in the ciphertext into spaces, so they are put back
                    ' before decrypting, e.g. "ab+c" arrives as "ab c" and is restored to "ab+c".
                    tmp = Replace(tmp, " ", "+")
                    tmp = AESCrypto.Decryption.String2String(tmp, AES_Encryption_SDK_INTERN_KEY)
                Catch ex As Exception
                    ' Any decryption failure becomes empty input, so the checks below see missing
                    ' fields instead of an exception escaping the constructor.
                    tmp = String.Empty
                End Try

                params = HelpersObnorelPublic.Data.QueryStringToObject(Of qsParams)(tmp, ";")

                ' Both required fields are checked independently, so one bad payload can record
                ' two codes.
                If String.IsNullOrEmpty(params.SchemeGUID) Then
                    Exceptions.Add(New qsException() With {.exCode = ExceptionCode.scheme_guid_not_defined_in_encrypted_data})
                End If

                If String.IsNullOrEmpty(params.MachineID) Then
                    Exceptions.Add(New qsException() With {.exCode = ExceptionCode.phone_id_not_defined_in_encrypted_data})
                End If

                ' Profile is looked up only after both required fields were found.
                If Exceptions.Count = 0 Then
                    Profile = Profiles.GetProfile(params.SchemeGUID)
                End If

                If Exceptions.Count = 0 Then
                    SaltKey = AES_Encryption_SDK_INTERN_KEY
                    Me.LICID = params.MachineID
                    Me.LICID_Left = ""
                    Me.PrevMachineID = params.PrevMachineID
                    ' The payload's LangCode is not read; this path always uses 1033.
                    LCID = 1033
                    Me.SchemeGUID = params.SchemeGUID
                    AccountGUID = params.AccountGUID
                    Me.LicenseKey = params.LicenseKey
                    ' Only the exact string "1" turns these flags on; "0", "true" or an empty
                    ' value give False.
                    SecureCrypt = (params.EncryptResponse = "1")
                    IsDemo = (params.IsDemo = "1")
                    ACSUsername = params.ACSUsername
                    ACSPassword = params.ACSPassword
                    SoftwareVersion = params.SoftwareVersion
                    BuildNumber = params.BuildNumber

                    IsMIAEngine = True
                    ' Parsed case-insensitively. Numeric text such as "999" parses even when no
                    ' member has that value, so IsDefined sends it back to NotSet. If parsing
                    ' fails, TryParse writes the enum's zero value into the field.
                    If [Enum].TryParse(Of AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct)(params.LicenseLevelOfProduct, True, Me.LicenseLevelOfProduct) Then
                        If Not System.Enum.IsDefined(GetType(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct), Me.LicenseLevelOfProduct) Then
                            Me.LicenseLevelOfProduct = AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.NotSet
                        End If
                    End If
                End If

            Else

                ' Plain path: start with the caller's salt; a scheme-specific salt found below
                ' replaces it.
                SaltKey = LicenseSaltKey
                Me.LICID = queryString("lic")
                SchemeGUID = queryString("sch")
                AccountGUID = queryString("acc")
                LicenseKey = queryString("aid")
                LCID = 1033
                ' As on the encrypted path, only "1" gives True.
                SecureCrypt = (queryString("sc") = "1")
                IsDemo = (queryString("isdemo") = "1")

                ACSUsername = queryString("acs_username")
                ACSPassword = queryString("acs_password")

                ' lcid replaces 1033 only when numeric; the string is converted to Integer by the
                ' implicit assignment.
                If IsNumeric(queryString("lcid")) Then
                    LCID = queryString("lcid")
                End If

                ' Finds the salt entry whose SchemeGUID equals the "sch" value in the
                ' application-wide list. The entry must hold a List(Of BrandParamSalt), since
                ' DirectCast fails on another type and Find cannot run on Nothing.
                Dim tmp As AutoprovLibs.v2.Structures.BrandParamSalt = DirectCast(HttpContext.Current.Application("AppVarName_BrandParamSalts"), List(Of AutoprovLibs.v2.Structures.BrandParamSalt)).Find(Function(ByVal x As AutoprovLibs.v2.Structures.BrandParamSalt)
                                                                                                                                                                                                         Return x.SchemeGUID = SchemeGUID
                                                                                                                                                                                                     End Function)
                If tmp IsNot Nothing Then
                    SaltKey = tmp.SaltKey
                End If

                ' Runs only for a non-empty LICID; VB string comparison treats Nothing as "", so a
                ' missing "lic" skips this block.
                If Me.LICID > "" Then
                    If HelpersObnorelPublic.Common.CheckInput(Me.LICID, HelpersObnorelPublic.Enums.CheckInputType.HEX) = False Then 'ak je decrypted tak to musi ostat hex viac klientov ma rovnake is./sim id
                        ' A non-hex LICID is taken as ciphertext under SaltKey, which is why the
                        ' salt lookup must come first; decrypted output that still isn't hex is
                        ' cleared.
                        Me.LICID = DecryptString(Replace(Me.LICID, " ", "+"), SaltKey)
                        If HelpersObnorelPublic.Common.CheckInput(Me.LICID, HelpersObnorelPublic.Enums.CheckInputType.HEX) = False Then Me.LICID = ""
                    End If
                    ' Called even when LICID was cleared above.
                    HelpersAutoprov.LICID.ParseLICID(Me.LICID, Me.LICID_Left)
                End If

                ' Unlike the encrypted path, the profile is looked up unconditionally and no codes
                ' are recorded.
                Profile = Profiles.GetProfile(Me.SchemeGUID)
                ' Decrypted with the resolved salt, then dashes and surrounding spaces are
                ' removed, e.g. a decrypted " AB12-CD34 " becomes "AB12CD34".
                LicenseKey = DecryptString(LicenseKey, SaltKey)
                LicenseKey = Replace(LicenseKey, "-", "")
                LicenseKey = Trim(LicenseKey)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds auto-configuration values as raw strings. Unlike Poll, its plain path resolves no salt
    ''' and decrypts nothing, so the _req fields hold what the request sent.
    ''' </summary>
    Public Class AutoConfiguration

        Public _reqID As String
        Public _reqLIC As String
        Public _reqPreviousLIC As String
        Public _reqLCID As String
        Public _reqUSER As String
        Public _reqAUTH As String
        Public _reqDISPLAY As String
        Public _reqPASSWORD As String
        Public _reqINTUSERNAME As String
        Public _reqINTPASSWORD As String
        Public _reqWINUSER As String
        Public _reqWORKGROUP As String
        Public _reqDOMAIN As String
        Public _reqCOMNAME As String
        Public _reqPCIP As String
        Public _reqACSUsername As String
        Public _reqACSPassword As String
        ''' <summary>
        ''' Declared without a type, so it is Object.
        ''' </summary>
        Public _reqAKTicketID
        ''' <summary>
        ''' True only after a valid encrypted payload.
        ''' </summary>
        Public IsMiaEngine As Boolean

        Public Enum ExceptionCode
            empty_scheme_guid = 2013
            profile_not_found = 2021
            profile_has_no_brand_id_defined = 2211
            profile_defined_brand_id_is_0 = 2213
            profile_has_no_param_salt_defined = 2231
            scheme_guid_not_defined_in_encrypted_data = 3465
            brand_id_not_defined_in_encrypted_data = 3471
            phone_id_not_defined_in_encrypted_data = 3482
            scheme_guid_in_qs_does_not_match_with_encrypted_data = 3581
            brand_id_in_qs_does_not_match_with_encrypted_data = 3581
        End Enum

        Public Class qsException
            Public Property ex As ExceptionCode
            Public Property exCode As Integer
            Public Property exMessage As String
        End Class

        ''' <summary>
        ''' Target of QueryStringToObject for the decrypted auto-configuration payload; each
        ''' property is copied to the matching _req field.
        ''' </summary>
        Public Class qsParams
            Public Property SchemeGUID As String
            Public Property MachineID As String
            Public Property PrevMachineID As String
            Public Property LangCode As String
            Public Property SipUsername As String
            Public Property SipAuthUser As String
            Public Property SipDisplayName As String
            Public Property SipPassword As String
            Public Property InternalUsername As String
            Public Property InternalPassword As String
            Public Property LocalPCUsername As String
            Public Property WorkGroup As String
            Public Property DomainName As String
            Public Property IPAddress As String
            Public Property ComputerName As String
            Public Property ACSUsername As String
            Public Property ACSPassword As String
            Public Property AKTicketID As String
        End Class

        Public Property Exceptions As New List(Of qsException)

        ''' <summary>
        ''' Same structure as Poll's constructor, but it takes no salt key and does no profile
        ''' lookup.
        ''' </summary>
        Public Sub New(ByVal queryString As System.Collections.Specialized.NameValueCollection)
            Dim RequestType As AutoprovLibs.v2017.Cloud.Enums.RequestType = AutoprovLibs.v2017.Cloud.Enums.RequestType.NotSet
            ' Only AutoConfiguration selects the encrypted path; anything else, including a
            ' missing "requ", reads plain keys.
            [Enum].TryParse(queryString("requ"), RequestType)

            If RequestType = AutoprovLibs.v2017.Cloud.Enums.RequestType.AutoConfiguration Then

                Dim tmp As String = queryString("data")

                Dim params As qsParams

                Try
                    tmp = Replace(tmp, " ", "+")
                    ' Same '+' restoration and internal-key decryption as Poll; a failure yields
                    ' empty text, and the checks below then record the missing fields.
                    tmp = AESCrypto.Decryption.String2String(tmp, AES_Encryption_SDK_INTERN_KEY)
                Catch ex As Exception
                    tmp = String.Empty
                End Try

                params = HelpersObnorelPublic.Data.QueryStringToObject(Of qsParams)(tmp, ";")

                If String.IsNullOrEmpty(params.SchemeGUID) Then
                    Exceptions.Add(New qsException() With {.exCode = ExceptionCode.scheme_guid_not_defined_in_encrypted_data})
                End If

                If String.IsNullOrEmpty(params.MachineID) Then
                    Exceptions.Add(New qsException() With {.exCode = ExceptionCode.phone_id_not_defined_in_encrypted_data})
                End If

                ' Fields are copied only when both checks passed; on failure they stay Nothing and
                ' IsMiaEngine stays False.
                If Exceptions.Count = 0 Then
                    IsMiaEngine = True
                    _reqID = params.SchemeGUID
                    _reqLIC = params.MachineID
                    _reqPreviousLIC = params.PrevMachineID
                    _reqLCID = params.LangCode
                    _reqUSER = params.SipUsername
                    _reqAUTH = params.SipAuthUser
                    _reqDISPLAY = params.SipDisplayName
                    _reqPASSWORD = params.SipPassword
                    _reqINTUSERNAME = params.InternalUsername
                    _reqINTPASSWORD = params.InternalPassword
                    _reqWINUSER = params.LocalPCUsername
                    _reqWORKGROUP = params.WorkGroup
                    _reqDOMAIN = params.DomainName
                    _reqCOMNAME = params.ComputerName
                    _reqPCIP = params.IPAddress
                    _reqACSUsername = params.ACSUsername
                    _reqACSPassword = params.ACSPassword
                    _reqAKTicketID = params.AKTicketID
                End If
            Else

                ' Each plain key gets the same space-to-'+' restoration, so encoded values survive
                ' URL decoding. A value that really contains a space, such as a display name,
                ' arrives with '+' in its place.
                _reqID = Replace(queryString("id"), " ", "+")

                _reqLIC = Replace(queryString("lic"), " ", "+")

                _reqPreviousLIC = Replace(queryString("prevlicid"), " ", "+")


                _reqLCID = Replace(queryString("lcid"), " ", "+")

                _reqUSER = Replace(queryString("user"), " ", "+")

                _reqAUTH = Replace(queryString("auth"), " ", "+")

                _reqDISPLAY = Replace(queryString("display"), " ", "+")

                _reqPASSWORD = Replace(queryString("password"), " ", "+")

                _reqINTUSERNAME = Replace(queryString("intusername"), " ", "+")

                _reqINTPASSWORD = Replace(queryString("intpassword"), " ", "+")

                _reqWINUSER = Replace(queryString("winuser"), " ", "+")

                _reqWORKGROUP = Replace(queryString("workgroup"), " ", "+")

                _reqDOMAIN = Replace(queryString("domain"), " ", "+")

                _reqCOMNAME = Replace(queryString("ComName"), " ", "+")

                _reqPCIP = Replace(queryString("PCIP"), " ", "+")

                ' These keys have no underscore, unlike the acs_username and acs_password keys
                ' that Poll reads.
                _reqACSUsername = Replace(queryString("acsusername"), " ", "+")

                _reqACSPassword = Replace(queryString("acspassword"), " ", "+")

                _reqAKTicketID = Replace(queryString("akticketid"), " ", "+")
            End If
        End Sub

    End Class

End Class
