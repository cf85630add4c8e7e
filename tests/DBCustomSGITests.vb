Imports System.Configuration.Install
Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

<Collection("Stand-in")>
Public Class DBCustomSGITests
    Private ReadOnly Server As StandIn

    Public Sub New(server As StandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Runs DBCustomSGI with an empty context, as Setup does when given no arguments. It returns
    ''' how many message boxes appeared, so 0 means nothing was reported.
    ''' </summary>
    Private Shared Function Install() As Integer
        Dim installer As New DBCustomSGI.DBCustomSGI()
        installer.Context = New InstallContext()
        Return StandIn.ClosingBoxes(Sub() installer.Install(New Hashtable()))
    End Function

    <Fact>
    Public Sub InstallUpdatesTheSgiDatabaseThatInstallAppBuilt()
        ' InstallApp must build SGI on the default instance first, because Install only updates an
        ' existing database; the last test shows it fails without one.
        Assert.Equal(0, StandIn.ClosingBoxes(Sub() Call New DBCustomSGI.DBCustomSGI().InstallApp()))
        Assert.Equal(0, Install())
        ' Procedures() creates 119 procedures and Triggers() 22 triggers.
        Assert.Equal({"P|119", "TR|22"}, Server.Routines("MSSQLSERVER"))
        ' A second Install over the same database must again show no box and leave the same
        ' procedure and trigger counts.
        Assert.Equal(0, Install())
        Assert.Equal({"P|119", "TR|22"}, Server.Routines("MSSQLSERVER"))
        Assert.Equal({"frmReports"}, Server.Query("MSSQLSERVER", "SELECT frm_Name FROM Forms WHERE frm_Id = 60"))
    End Sub

    <Fact>
    Public Sub EachDatedUpdateAndTableGroupRunsOnTheDatabaseThatInstallAppBuilt()
        Dim sgi As New DBCustomSGI.DBCustomSGI()
        Dim jobs As Action() = {AddressOf sgi.InstallApp, AddressOf sgi.Update14_Jul_04, AddressOf sgi.Update16_Jul_04,
            AddressOf sgi.Update23_Jul_04, AddressOf sgi.Update27_Jul_04, AddressOf sgi.Update29_Jul_04, AddressOf sgi.Update8_Aug_04,
            AddressOf sgi.Update12_Aug_04, AddressOf sgi.Update_05_Oct_04, AddressOf sgi.Update_21_Oct_04, AddressOf sgi.Update_25_Oct_04,
            AddressOf sgi.Update_27_Oct_04, AddressOf sgi.Update_29_Nov_04, AddressOf sgi.Update_14_Ene_05, AddressOf sgi.Update_01_Feb_05,
            AddressOf sgi.Update_16_Feb_05, AddressOf sgi.Update_18_Feb_05, AddressOf sgi.Update_21_Feb_2005, AddressOf sgi.Update_01_Mar_2005,
            AddressOf sgi.Update_07_Mar_2005, AddressOf sgi.Update_14_Mar_2005, AddressOf sgi.Update_30_Mar_2005, AddressOf sgi.QualityCostsTables,
            AddressOf sgi.LegislationAndPermissionTables, AddressOf sgi.ReminderTables, AddressOf sgi.MetrologicTables, AddressOf sgi.RiskTables,
            AddressOf sgi.Update_11042005, AddressOf sgi.Update_25042005, AddressOf sgi.Update_12052005, AddressOf sgi.Update_25052005,
            AddressOf sgi.Update_03062005}
        ' All jobs run in the listed order inside one ClosingBoxes, so each update meets what the
        ' earlier ones left, and no box may appear at any step.
        Assert.Equal(0, StandIn.ClosingBoxes(Sub() Array.ForEach(jobs, Sub(job) job())))
        Assert.Equal({"sgi|" & sgi.Crypt("sgi")}, Server.Query("MSSQLSERVER", "SELECT emp_UserName || '|' || emp_Password FROM Employees WHERE emp_IC = 0"))
        Assert.Equal({"8"}, Server.Query("MSSQLSERVER", "SELECT count(*) FROM sqlite_master WHERE type = 'table' AND name IN " &
                                                       "('QualityCosts', 'Legislation', 'Permissions', 'Reminders', 'Emissions', 'VManagement', 'Instruments', 'Risks')"))
    End Sub

    <Fact>
    Public Sub InstallWithoutAnSgiDatabaseShowsTheErrorAndFails()
        File.Delete(Server.FileOf("MSSQLSERVER", "SGI"))
        Dim failure As SqlException = Nothing
        ' Exactly one box is expected before the exception leaves Install, and the failed run must
        ' not create the file again.
        Assert.Equal(1, StandIn.ClosingBoxes(Sub() failure = Assert.Throws(Of SqlException)(Function() Install())))
        Assert.Contains("Database 'SGI' does not exist", failure.Message)
        Assert.False(File.Exists(Server.FileOf("MSSQLSERVER", "SGI")))
    End Sub
End Class
