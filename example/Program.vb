Imports System.Web
Imports HelpersAutoprov

''' <summary>
''' Plays the web back end's part for one phone poll: Example.exe database.db "SchemeGUID=s1;MachineID=00AB12"
''' </summary>
Module Program
    Sub Main(args As String())
        ' SQL2 opens its connection from this string on every query, so it must be set before the
        ' profile reload below reads the tables.
        HelpersObnorelPublic.SQL2.ConnectionString = "Data Source=" & args(0)

        ' The phone encrypts its poll text and sends it as the request's data.
        Dim data = AutoprovLibs.v2017.Cloud.AESCrypto.Encryption.String2String(args(1), AutoprovLibs.v2017.Cloud.AES_Encryption_SDK_INTERN_KEY)
        ' UrlEncode keeps the Base64 characters "+", "/" and "=" intact through QueryString's
        ' decoding, which would otherwise turn "+" into a space.
        Dim query = "requ=Polling&data=" & HttpUtility.UrlEncode(data)
        ' Poll and the Application class both read HttpContext.Current, so this fake request must
        ' be installed before either runs; its response writes to the console.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", query), New HttpResponse(Console.Out))

        ' Loads every profile from the database into Application state, where Poll then looks up
        ' the profile for its scheme.
        Application.v2.SetApplicationGlobalVariable(AutoprovLibs.v2.Config.GetConfig(False, 0), AutoprovLibs.v2.Structures.Config.Enums.InteractionType.ReloadProfiles, True)

        Dim poll = New IncomingParams.Poll(HttpContext.Current.Request.QueryString, "")
        ' Exceptions are checked first, so when any code is present the profile is never printed.
        If poll.Exceptions.Count > 0 Then
            For Each ex In poll.Exceptions
                Console.WriteLine("exception " & ex.exCode)
            Next
        ElseIf poll.Profile Is Nothing Then
            Console.WriteLine("LICID " & poll.LICID & ", scheme " & poll.SchemeGUID & ": no profile")
        Else
            Console.WriteLine("LICID " & poll.LICID & ", scheme " & poll.SchemeGUID)
            ' In the merge the scheme's own params override its group params, and the empty third
            ' layer changes nothing.
            Console.WriteLine(PhoneParams.SerializeAprParams(PhoneParams.MergeParams(poll.Profile.ParamsGroup, poll.Profile.Params, "")))
        End If
    End Sub
End Module
