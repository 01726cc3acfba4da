Imports System.Web
Imports AutoprovLibs.v2017.Cloud

Public Class IncomingParamsTests
    ''' <summary>
    ''' Unlike example/Program, the Base64 text here is not URL-encoded, so Poll still has to
    ''' decrypt data read through QueryString.
    ''' </summary>
    Private Shared Function PollRequest(plain As String) As Specialized.NameValueCollection
        ' A phone sends the Base64 text as it is, so its "+" arrive as spaces.
        Return NewRequest("requ=Polling&data=" & Encrypt(plain, AES_Encryption_SDK_INTERN_KEY))
    End Function

    <Fact>
    Public Sub Poll_Encrypted_ReadsTheFieldsAndTheProfile()
        ' The order matters: LoadProfiles must follow the request, because NewRequest clears the
        ' Application state where the profiles are stored.
        NewDatabase()
        AddScheme("s1")
        ' The decrypted text is ";"-separated Name=Value pairs. IsDemo=1 and EncryptResponse=1
        ' become True, the latter as SecureCrypt, and "basic" matches the level Basic ignoring
        ' case.
        Dim query = PollRequest("SchemeGUID=s1;MachineID=00AB12;IsDemo=1;EncryptResponse=1;LicenseLevelOfProduct=basic")
        LoadProfiles()

        Dim poll = New IncomingParams.Poll(query, "")

        Assert.Empty(poll.Exceptions)
        Assert.Equal("00AB12", poll.LICID)
        Assert.Equal("s1", poll.SchemeGUID)
        Assert.True(poll.IsDemo)
        Assert.True(poll.SecureCrypt)
        Assert.Equal(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.Basic, poll.LicenseLevelOfProduct)
        Assert.Equal("s1", poll.Profile.Scheme.GUID)
    End Sub

    <Fact>
    Public Sub Poll_Encrypted_MissingOrUnreadableData_GivesItsCodes()
        ' A text without MachineID gives exactly one code, 3482. Data that is not valid ciphertext
        ' gives 3465 ahead of that same 3482.
        Dim missingMachineID = New IncomingParams.Poll(PollRequest("SchemeGUID=s1"), "")
        Assert.Equal({3482}, missingMachineID.Exceptions.Select(Function(x) x.exCode))

        Dim unreadable = New IncomingParams.Poll(NewRequest("requ=Polling&data=notencrypted"), "")
        Assert.Equal({3465, 3482}, unreadable.Exceptions.Select(Function(x) x.exCode))
    End Sub

    <Fact>
    Public Sub Poll_Encrypted_UndefinedLevel_GivesNotSet()
        ' The value 7 is not a member of LicenseLevelOfProduct, so the level falls back to NotSet
        ' instead of holding an undefined value.
        Dim poll = New IncomingParams.Poll(PollRequest("SchemeGUID=s1;MachineID=00AB12;LicenseLevelOfProduct=7"), "")
        Assert.Equal(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.NotSet, poll.LicenseLevelOfProduct)
    End Sub

    <Fact>
    Public Sub Poll_Plain_UsesTheSchemesSalt()
        NewDatabase()
        AddScheme("s1")
        ' In the plain form, lic and aid are encrypted with the scheme's salt. After decryption, "
        ' 1234-5678 " becomes the LicenseKey "12345678", and LICID_Left takes 8 \ 2 = 4
        ' characters, giving "00AB".
        Dim query = NewRequest("lic=" & Encrypt("00AB12CD", "salt") & "&sch=s1&aid=" & HttpUtility.UrlEncode(Encrypt(" 1234-5678 ", "salt")) & "&sc=1&isdemo=1&lcid=1031")
        ' The salt list has to be stored after NewRequest, which clears Application state, and
        ' before Poll is built. The entry for s1 makes Poll choose "salt" instead of the passed
        ' "license salt".
        HttpContext.Current.Application("AppVarName_BrandParamSalts") = New List(Of AutoprovLibs.v2.Structures.BrandParamSalt) From {
            New AutoprovLibs.v2.Structures.BrandParamSalt With {.SchemeGUID = "s1", .SaltKey = "salt"}}
        LoadProfiles()

        Dim poll = New IncomingParams.Poll(query, "license salt")

        Assert.Equal("salt", poll.SaltKey)
        Assert.Equal("00AB12CD", poll.LICID)
        Assert.Equal("00AB", poll.LICID_Left)
        Assert.Equal("12345678", poll.LicenseKey)
        Assert.Equal(1031, poll.LCID)
        Assert.True(poll.SecureCrypt)
        Assert.True(poll.IsDemo)
        Assert.Equal("s1", poll.Profile.Scheme.GUID)
    End Sub

    <Fact>
    Public Sub Poll_Plain_LicThatStaysNotHex_GivesEmpty()
        ' s9 has no entry in the empty salt list, so SaltKey falls back to the passed key. lic
        ' then decrypts to "not hex", which fails the hex check, leaving LICID and LICID_Left
        ' empty.
        Dim query = NewRequest("lic=" & Encrypt("not hex", "license salt") & "&sch=s9")
        HttpContext.Current.Application("AppVarName_BrandParamSalts") = New List(Of AutoprovLibs.v2.Structures.BrandParamSalt)

        Dim poll = New IncomingParams.Poll(query, "license salt")

        Assert.Equal("license salt", poll.SaltKey)
        Assert.Equal("", poll.LICID)
        Assert.Equal("", poll.LICID_Left)
    End Sub

    <Fact>
    Public Sub AutoConfiguration_Encrypted_FillsTheRequestFields()
        ' The pairs map as follows: SchemeGUID to _reqID, MachineID to _reqLIC, SipUsername to
        ' _reqUSER, and AKTicketID to _reqAKTicketID.
        Dim query = NewRequest("requ=AutoConfiguration&data=" & Encrypt("SchemeGUID=s1;MachineID=00AB12;SipUsername=100;AKTicketID=T7", AES_Encryption_SDK_INTERN_KEY))

        Dim config = New IncomingParams.AutoConfiguration(query)

        Assert.Empty(config.Exceptions)
        Assert.Equal("s1", config._reqID)
        Assert.Equal("00AB12", config._reqLIC)
        Assert.Equal("100", config._reqUSER)
        Assert.Equal("T7", config._reqAKTicketID)
    End Sub

    <Fact>
    Public Sub AutoConfiguration_Plain_KeepsThePlus()
        ' id keeps its "+" even though the query string decodes "+" as a space.
        Dim config = New IncomingParams.AutoConfiguration(NewRequest("id=a+b&lic=00AB12&user=100"))
        Assert.Equal("a+b", config._reqID)
        Assert.Equal("00AB12", config._reqLIC)
        Assert.Equal("100", config._reqUSER)
    End Sub
End Class
