Imports System.Web
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the web back end's part: a request in HttpContext.Current with empty Application state,
''' and a SQLite database made from src/Schema.sql.
''' </summary>
Friend Module Backend
    ''' <summary>
    ''' Tests run one at a time because HttpContext.Current and SQL2.ConnectionString are shared
    ''' static state. Clearing Application state stops profiles or salts stored by an earlier test
    ''' from being seen.
    ''' </summary>
    Public Function NewRequest(query As String) As Specialized.NameValueCollection
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", query), New HttpResponse(New IO.StringWriter()))
        HttpContext.Current.Application.Clear()
        Return HttpContext.Current.Request.QueryString
    End Function

    ''' <summary>
    ''' Each call creates a new empty temp file and points SQL2 at it. Tests that skip this call
    ''' keep using whatever database the previous test set.
    ''' </summary>
    Public Sub NewDatabase()
        Dim file = IO.Path.GetTempFileName()
        HelpersObnorelPublic.SQL2.ConnectionString = "Data Source=" & file
        Execute(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
    End Sub

    Public Function Execute(sql As String, ParamArray values() As Object) As Object
        Using conn As New SqliteConnection(HelpersObnorelPublic.SQL2.ConnectionString)
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub AddScheme(schemeGUID As String)
        Execute("INSERT INTO ninja_schemes (GUID) VALUES (@p0)", schemeGUID)
    End Sub

    ''' <summary>
    ''' Arguments map in order onto the columns GUID, SchemeGUID, ParamsType, Active, params and
    ''' params_enc.
    ''' </summary>
    Public Sub AddParams(guid As String, schemeGUID As String, paramsType As Integer, active As Integer, params As String, Optional paramsEnc As String = "")
        Execute("INSERT INTO ninja_params (GUID, SchemeGUID, ParamsType, Active, params, params_enc) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", guid, schemeGUID, paramsType, active, params, paramsEnc)
    End Sub

    Public Function ReadParamsEnc(guid As String) As String
        Return CStr(Execute("SELECT params_enc FROM ninja_params WHERE GUID=@p0", guid))
    End Function

    ''' <summary>
    ''' Runs the same reload as the back end. It needs a context from NewRequest, because the
    ''' profiles are stored in HttpContext.Current.Application.
    ''' </summary>
    Public Sub LoadProfiles()
        Application.v2.SetApplicationGlobalVariable(AutoprovLibs.v2.Config.GetConfig(False, 0), AutoprovLibs.v2.Structures.Config.Enums.InteractionType.ReloadProfiles, True)
    End Sub

    ''' <summary>
    ''' The stub puts a random IV in front of the cipher bytes, so two calls with the same arguments
    ''' give different text.
    ''' </summary>
    Public Function Encrypt(plain As String, key As String) As String
        Return AutoprovLibs.v2017.Cloud.AESCrypto.Encryption.String2String(plain, key)
    End Function
End Module
