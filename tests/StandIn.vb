Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>Starts the built SQL Server stand-in on a fresh data folder, for the tests of one collection.</summary>
Public Class StandIn
    Implements IDisposable
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "sgi-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Server As Process

    Public Sub New()
        Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(Root, "stubs", "ntlm-users"))
        Dim start As New ProcessStartInfo("dotnet", """" & Path.Combine(Root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll") & """ """ & Data & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Server = Process.Start(start)
        If Server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The stand-in did not start.")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub

    ''' <summary>The path of a database's SQLite file on an instance (MSSQLSERVER or SGI).</summary>
    Public Function FileOf(instance As String, database As String) As String
        Return Path.Combine(Data, instance, database & ".db")
    End Function

    ''' <summary>The first column, as text, of a query's rows on a database of the stand-in.</summary>
    Public Function Query(instance As String, sql As String) As String()
        Dim rows As New List(Of String)
        Using db As New SqliteConnection("Data Source=" & FileOf(instance, "SGI"))
            db.Open()
            Using reader As SqliteDataReader = New SqliteCommand(sql, db).ExecuteReader()
                While reader.Read()
                    rows.Add(Convert.ToString(reader(0)))
                End While
            End Using
        End Using
        Return rows.ToArray()
    End Function

    ''' <summary>How many procedures (P) and triggers (TR) SGI holds on an instance.</summary>
    Public Function Routines(instance As String) As String()
        Return Query(instance, "SELECT xtype || '|' || count(DISTINCT name) FROM sysobjects GROUP BY xtype HAVING xtype <> 'F' ORDER BY xtype")
    End Function

    ''' <summary>Runs a job and closes each message box that it shows; gives how many it showed.</summary>
    Public Shared Function ClosingBoxes(job As Action) As Integer
        Dim seen As New HashSet(Of Form)
        Dim running As Boolean = True
        Dim closer As New Thread(
            Sub()
                While running
                    Try
                        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If seen.Add(box) Then box.BeginInvoke(New Action(AddressOf box.Close))
                        Next
                    Catch ex As InvalidOperationException
                        ' A box opened or closed while the list was read: read it again.
                    End Try
                    Thread.Sleep(100)
                End While
            End Sub)
        closer.IsBackground = True
        closer.Start()
        Try
            job()
        Finally
            running = False
            closer.Join()
        End Try
        Return seen.Count
    End Function
End Class

<CollectionDefinition("Stand-in")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandIn)
End Class
