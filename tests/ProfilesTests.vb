Imports AutoprovLibs.v2017.Cloud

Public Class ProfilesTests
    ''' <summary>
    ''' Reads both tables whole, as ReloadProfiles does, but returns the list without storing it in
    ''' Application state.
    ''' </summary>
    Private Shared Function AllProfiles() As List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
        Return Profiles.GetAllProfiles(HelpersObnorelPublic.SQL2.GetDataTable("SELECT * FROM ninja_schemes"), HelpersObnorelPublic.SQL2.GetDataTable("SELECT * FROM ninja_params"))
    End Function

    <Fact>
    Public Sub GetAllProfiles_EncryptsPlainParams_AndReadsTheGroup()
        NewDatabase()
        AddScheme("s1")
        ' Rows with ParamsType 9 supply the scheme's own Params and rows with type 0 supply
        ' ParamsGroup; rows with Active 0 are left out of both.
        AddParams("p0", "s1", 9, 0, "A=inactive")
        ' params_enc starts as NULL here. After loading, it holds the params encrypted with the
        ' database key, while the inactive row p0 keeps "".
        AddParams("p1", "s1", 9, 1, "A=1", Nothing)
        AddParams("g0", "s1", 0, 0, "G=inactive")
        AddParams("g1", "s1", 0, 1, "G=1")

        Dim profile = AllProfiles().Single()

        Assert.Equal("s1", profile.Scheme.GUID)
        Assert.Equal("A=1", profile.Params)
        Assert.Equal("G=1", profile.ParamsGroup)
        Assert.Equal("A=1", AESCrypto.Decryption.String2String(ReadParamsEnc("p1"), AES_Encryption_DATABASE_INTERNAL_KEY))
        Assert.Equal("", ReadParamsEnc("p0"))
    End Sub

    <Fact>
    Public Sub GetAllProfiles_StoredEncryptedParamsWin_ListedSchemesStayPlain()
        NewDatabase()
        AddScheme("s1")
        ' When params_enc is already filled, its decrypted text wins over the plain params column.
        AddParams("p1", "s1", 9, 1, "A=plain", Encrypt("A=stored", AES_Encryption_DATABASE_INTERNAL_KEY))
        ' This scheme's params stay plain: params_enc is not filled in for it.
        AddScheme("b322dfe869b24ebda9ec81f9d7f716fb")
        AddParams("p2", "b322dfe869b24ebda9ec81f9d7f716fb", 9, 1, "B=plain")

        Dim loaded = AllProfiles()

        ' The indexes assume the profiles come back in the same order as the scheme rows.
        Assert.Equal("A=stored", loaded(0).Params)
        Assert.Equal("B=plain", loaded(1).Params)
        Assert.Equal("", ReadParamsEnc("p2"))
    End Sub

    <Fact>
    Public Sub GetProfile_FindsLoaded_AndReloadsOnceOnAMiss()
        NewRequest("")
        NewDatabase()
        AddScheme("s1")
        ' s2 is added after loading, so the first lookup for it misses and triggers a reload. s3
        ' is still missing after that one reload and gives Nothing.
        LoadProfiles()
        AddScheme("s2")

        Assert.Equal("s1", Profiles.GetProfile("s1").Scheme.GUID)
        Assert.Equal("s2", Profiles.GetProfile("s2").Scheme.GUID)
        Assert.Null(Profiles.GetProfile("s3"))
    End Sub

    <Fact>
    Public Sub GetProfile_NothingLoaded_GivesNothing()
        NewRequest("")
        NewDatabase()
        AddScheme("s1")
        ' No profiles were ever loaded, so the lookup gives Nothing even though s1 is in the
        ' database.
        Assert.Null(Profiles.GetProfile("s1"))
    End Sub

    <Fact>
    Public Sub GetSchemes_ListsTheLoadedSchemes()
        NewRequest("")
        ' With nothing loaded, GetSchemes gives an empty list rather than Nothing, which
        ' Assert.Empty requires.
        Assert.Empty(Profiles.GetSchemes())
        NewDatabase()
        AddScheme("s1")
        AddScheme("s2")
        LoadProfiles()
        Assert.Equal({"s1", "s2"}, Profiles.GetSchemes().Select(Function(x) x.GUID))
    End Sub
End Class
