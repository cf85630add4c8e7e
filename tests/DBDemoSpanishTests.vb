Imports System.Configuration.Install
Imports Microsoft.Win32
Imports Xunit

<Collection("Stand-in")>
Public Class DBDemoSpanishTests
    Private ReadOnly Server As StandIn

    Public Sub New(server As StandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Button is passed as a context parameter, the same way Setup turns /Button=1 into one.
    ''' </summary>
    Private Shared Function Install(button As String) As Integer
        Dim installer As New DBCustomSGI.DBDemoSpanish()
        installer.Context = New InstallContext()
        installer.Context.Parameters("Button") = button
        Return StandIn.ClosingBoxes(Sub() installer.Install(New Hashtable()))
    End Function

    <Fact>
    Public Sub InstallWithButton1BuildsSgiOnTheNamedInstance()
        ' The settings key is deleted first (False means no error if it is missing), so the values
        ' checked below must come from this Install.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\SIGMA", False)
        Assert.Equal(0, Install("1"))

        Dim crypt As String = New DBCustomSGI.DBDemoSpanish().Crypt("sgi")
        Assert.Equal({"sgi|" & crypt & "|1"}, Server.Query("SGI", "SELECT emp_UserName || '|' || emp_Password || '|' || emp_Responsible FROM Employees WHERE emp_IC = 0"))
        ' Gives two rows. The first counts Module_Employee rows whose me_Check is not 1, NULL
        ' included because IS NOT treats NULL as a value, and must be 0; the second is the total,
        ' 3.
        Assert.Equal({"0", "3"}, Server.Query("SGI", "SELECT count(*) FROM Module_Employee WHERE me_Check IS NOT 1 UNION ALL SELECT count(*) FROM Module_Employee"))
        Assert.Equal({"0"}, Server.Query("SGI", "SELECT count(*) FROM Modules WHERE SerialNumber IS NOT NULL"))
        ' Procedures() creates 153 procedures and Triggers() 14 triggers, each on its own table.
        Assert.Equal({"P|153", "TR|14"}, Server.Routines("SGI"))
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SIGMA")
        Assert.Equal({"(local)\SGI", "sa", "<sa-password>"}, {key.GetValue("Servidor"), key.GetValue("UserId"), key.GetValue("Pwd")})

        ' Installing again over the built database must show no box and keep the same 153
        ' procedures and 14 triggers.
        Assert.Equal(0, Install("1"))
        Assert.Equal({"P|153", "TR|14"}, Server.Routines("SGI"))
    End Sub

    <Fact>
    Public Sub EachDatedUpdateRunsOnTheDatabaseThatInstallAppBuilt()
        Dim demo As New DBCustomSGI.DBDemoSpanish()
        Dim jobs As Action() = {AddressOf demo.InstallApp, AddressOf demo.Update14_Jul_04, AddressOf demo.Update16_Jul_04,
            AddressOf demo.Update23_Jul_04, AddressOf demo.Update27_Jul_04, AddressOf demo.Update29_Jul_04, AddressOf demo.Update8_Aug_04,
            AddressOf demo.Update12_Aug_04, AddressOf demo.Update_14_Ene_05, AddressOf demo.Update_01_Feb_05, AddressOf demo.Update_25052005,
            AddressOf demo.Update_03062005, AddressOf demo.Update_22072005}
        Assert.Equal(0, StandIn.ClosingBoxes(Sub() Array.ForEach(jobs, Sub(job) job())))
        ' After all the updates, the emp_IC = 0 user is still named sgi, and its stored password
        ' must equal Crypt of the admin password.
        Assert.Equal({"sgi|" & demo.Crypt("<admin-password>")}, Server.Query("MSSQLSERVER", "SELECT emp_UserName || '|' || emp_Password FROM Employees WHERE emp_IC = 0"))
        ' Both counts include rows whose Une_Id is NULL, so every row of Authorizedmodules and
        ' Abilities must hold Une_Id 1.
        Assert.Equal({"0"}, Server.Query("MSSQLSERVER", "SELECT (SELECT count(*) FROM Authorizedmodules WHERE Une_Id IS NOT 1) + (SELECT count(*) FROM Abilities WHERE Une_Id IS NOT 1)"))
    End Sub
End Class
