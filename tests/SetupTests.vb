Imports System.IO
Imports Microsoft.Win32
Imports Xunit

<Collection("Stand-in")>
Public Class SetupTests
    Private ReadOnly Server As StandIn

    Public Sub New(server As StandIn)
        Me.Server = server
    End Sub

    <Fact>
    Public Sub SetupWithButton0UpdatesSgiThenOnlyWritesTheSettings()
        Dim code As Integer = -1
        ' SGI is built on the default instance and removed from the named one. The run below must
        ' therefore update the first and, with Button 0, leave the second unbuilt.
        Assert.Equal(0, StandIn.ClosingBoxes(Sub() Call New DBCustomSGI.DBCustomSGI().InstallApp()))
        File.Delete(Server.FileOf("SGI", "SGI"))
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\SIGMA", False)
        ' Environment.SystemDirectory is empty under Mono, so the file it deletes is \DOS.txt here.
        File.WriteAllText("\DOS.txt", "")

        ' Main is called in-process with an argument in the same form as on the command line. It
        ' must return 0 and show no box.
        Assert.Equal(0, StandIn.ClosingBoxes(Sub() code = Setup.Program.Main({"/Button=0"})))
        Assert.Equal(0, code)
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SIGMA")
        Assert.Equal({"(local)\SGI", "sa", "<sa-password>"}, {key.GetValue("Servidor"), key.GetValue("UserId"), key.GetValue("Pwd")})
        Assert.False(File.Exists("\DOS.txt"))
        Assert.False(File.Exists(Server.FileOf("SGI", "SGI")))
    End Sub

    <Fact>
    Public Sub SetupStopsAtTheFirstInstallerThatFails()
        Dim code As Integer = -1
        File.Delete(Server.FileOf("MSSQLSERVER", "SGI"))
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\SIGMA", False)

        ' With SGI missing on the default instance, one box appears, Main returns 1, and the
        ' settings key is never written.
        Assert.Equal(1, StandIn.ClosingBoxes(Sub() code = Setup.Program.Main({"/Button=0"})))
        Assert.Equal(1, code)
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\SIGMA"))
    End Sub
End Class
