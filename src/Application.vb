''' <summary>
''' The back end's shared data in HttpContext.Current.Application.
''' </summary>
Public Class Application
    ''' <summary>
    ''' Reads the current request's Application state; a name that was never stored gives Nothing.
    ''' </summary>
    Public Shared Function GetApplicationGlobalVariable(name As String) As Object
        Return System.Web.HttpContext.Current.Application(name)
    End Function

    Public Class v2
        ''' <summary>
        ''' ReloadProfiles reads the schemes and params tables and stores the profiles built from
        ''' them as "AppVarName_Profiles".
        ''' </summary>
        Public Shared Sub SetApplicationGlobalVariable(config As AutoprovLibs.v2.Structures.Config, interactionType As AutoprovLibs.v2.Structures.Config.Enums.InteractionType, lockApplication As Boolean)
            ' Any other interaction type leaves Application state untouched.
            If interactionType = AutoprovLibs.v2.Structures.Config.Enums.InteractionType.ReloadProfiles Then
                Dim dtSchemes = HelpersObnorelPublic.SQL2.GetDataTable("SELECT * FROM ninja_schemes")
                Dim dtParams = HelpersObnorelPublic.SQL2.GetDataTable("SELECT * FROM ninja_params")
                ' Both tables are read in full before the lock is taken, so the lock is held only
                ' for the assignment.
                Dim profiles = HelpersAutoprov.Profiles.GetAllProfiles(dtSchemes, dtParams)
                Dim context As System.Web.HttpApplicationState = System.Web.HttpContext.Current.Application
                ' Lock and UnLock bracket the store, so a concurrent request sees either the whole
                ' old list or the whole new one, never a partly changed list.
                If lockApplication Then
                    context.Lock()
                End If
                context("AppVarName_Profiles") = profiles
                If lockApplication Then
                    context.UnLock()
                End If
            End If
        End Sub
    End Class
End Class
