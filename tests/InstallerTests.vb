''' <summary>
''' Checks that Installer's IIS helpers wrap failures in an Exception whose message begins "Failed
''' in" followed by the method name. A pool path outside W3SVC/AppPools gets a fixed message, and an
''' unserved virtual directory path also fails.
''' </summary>
Public Class InstallerTests
    <Fact>
    Public Sub CreateApplicationPool_OutsideAppPools_Throws()
        Dim ex = Assert.Throws(Of Exception)(Sub() Installer.CreateApplicationPool("IIS://LocalHost/W3SVC/1/Root", "Pool"))
        Assert.Equal("Failed in CreateAppPool with the following exception: Application pools can only be created in the */W3SVC/AppPools node.", ex.Message)
    End Sub

    <Fact>
    Public Sub AssignVDirToAppPool_PathNothingServes_WrapsTheException()
        Dim ex = Assert.Throws(Of Exception)(Sub() Installer.AssignVDirToAppPool("IIS://LocalHost/W3SVC/1/Root/MyVDir", "Pool"))
        Assert.StartsWith("Failed in AssignVDirToAppPool with the following exception: ", ex.Message)
    End Sub
End Class
