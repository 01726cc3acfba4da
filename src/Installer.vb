Imports System.DirectoryServices
Imports System.Web.HttpContext
Imports System.Web

Public Class Installer
  Public Shared Sub CreateApplicationPool(strMetabasePath As String, strAppPoolName As String)
    'CreateApplicationPool
    'This subroutine accepts two parameters:
    'strMetabasePath - the ADSI path to the location of the Application Pools container
    'strAppPoolName - the name of the application Pool
    'The subroutine will throw an exception back to the
    'calling method if the logic fails.
    '
    'Make sure that the Application Pool doesn't already exist.
    'If it does, then don't do anything
    'Here's an example of a potential strMetabasePath parameter:
    'IIS://LocalHost/W3SVC/AppPools
    Try
      ' Only paths ending exactly in "/W3SVC/AppPools" are accepted, and this check is
      ' case-sensitive.
      If strMetabasePath.EndsWith("/W3SVC/AppPools") Then
        Dim bExists As Boolean
        bExists = AppPoolExists(strMetabasePath, strAppPoolName)
        ' A pool that already exists is left as it is, and no error is raised.
        If bExists = False Then
          Dim objAppPools As DirectoryEntry
          objAppPools = New DirectoryEntry(strMetabasePath)
          Dim objNewAppPool As DirectoryEntry
          objNewAppPool = _
          objAppPools.Children.Add(strAppPoolName, "IIsApplicationPool")
          objNewAppPool.CommitChanges()
          objNewAppPool.Dispose()
          objAppPools.Dispose()
        End If
      Else
        Throw New Exception("Application pools can only be created in the */W3SVC/AppPools node.")
      End If
    Catch Ex As Exception
      Throw New Exception("Failed in CreateAppPool with the following exception: " & Ex.Message)
    End Try
  End Sub


  Public Shared Sub AssignVDirToAppPool(strMetabasePath As String, strAppPoolName As String)
    'AssignVDirToAppPool
    'This method accepts two parameters:
    'strMetabasePath - the ADSI path to the virtual directory
    'strAppPoolName - the name of the Application Pool
    'The method will throw an exception back to the calling
    'method if the logic fails.
    'An example of strMetabasePath would be:
    'IIS://LOCALHOST/W3SVC/1/Root/MyVDir
    Try
      Using objVDir As New DirectoryEntry(strMetabasePath)
        Dim strClass As String
        strClass = objVDir.SchemaClassName.ToString
        ' Only ADSI objects whose schema class name ends in "VirtualDir" are accepted.
        If strClass.EndsWith("VirtualDir") Then
          Dim oParams(2) As Object
          oParams(0) = 0
          oParams(1) = strAppPoolName
          oParams(2) = True
          '0 out of process, 1 ASP.Net inside of IIS 4/5 - in process, 2 high isolation, own process
          objVDir.Invoke("AppCreate3", oParams)
          objVDir.Properties("AppIsolated")(0) = "2"
          objVDir.CommitChanges()
        Else
          Throw New Exception("Only virtual directories can be assigned to application pools")
        End If
      End Using
    Catch Ex As Exception
      Throw New Exception("Failed in AssignVDirToAppPool with the following exception: " & Ex.Message)
    End Try
  End Sub

  Private Shared Function AppPoolExists(strMetabasePath As String, strAppPoolName As String) As Boolean
    strMetabasePath = strMetabasePath & "/" & strAppPoolName
    Dim retVal As Boolean = False
    If DirectoryEntry.Exists(strMetabasePath) Then
      retVal = True
    End If
    Return retVal
  End Function

End Class
