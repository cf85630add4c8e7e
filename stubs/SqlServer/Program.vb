' A stand-in for SQL Server, not SQL Server itself: a small TDS server for this project's installers
' and tests. It serves the default instance on 127.0.0.1:1433 and the named instance SGI on a port
' of its own, announced by a SQL Server Browser answer on UDP 1434; it checks integrated security
' with NegotiateAuthentication (NTLM through gss-ntlmssp and the users file in NTLM_USER_FILE), and
' answers logins, batches and errors, with no result sets. It keeps databases, procedures, triggers
' and added constraints itself and runs every other statement on SQLite, one file a database.
' Start: dotnet run --project stubs/SqlServer -- DATA_FOLDER
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Sub Main(args As String())
        Dim named As New TcpListener(IPAddress.Loopback, 0)
        named.Start()
        Dim port As Integer = CType(named.LocalEndpoint, IPEndPoint).Port
        Dim main As New TcpListener(IPAddress.Loopback, 1433)
        main.Start()
        Serve(main, New Instance(Path.Combine(args(0), "MSSQLSERVER")))
        Serve(named, New Instance(Path.Combine(args(0), "SGI")))
        Dim browser As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Console.WriteLine("SQL Server stand-in ready: default instance on 127.0.0.1:1433, SGI on port " & port)
        Do
            Dim from As IPEndPoint = Nothing
            Dim request As Byte() = browser.Receive(from)
            ' Only an instance request (first byte 4) that names SGI gets an answer. SQL Server
            ' Browser also answers broadcast and enumeration requests; here those go unanswered.
            If request.Length > 2 AndAlso request(0) = 4 AndAlso
               Encoding.ASCII.GetString(request, 1, request.Length - 2).Equals("SGI", StringComparison.OrdinalIgnoreCase) Then
                Dim text As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Environment.MachineName &
                    ";InstanceName;SGI;IsClustered;No;Version;15.0.2000.5;tcp;" & port & ";;")
                Dim answer As New MemoryStream()
                answer.WriteByte(5)
                answer.Write(BitConverter.GetBytes(CUShort(text.Length)))
                answer.Write(text)
                browser.Send(answer.ToArray(), CInt(answer.Length), from)
            End If
        Loop
    End Sub

    Private Sub Serve(listener As TcpListener, instance As Instance)
        Dim accept As New Thread(
            Sub()
                Do
                    Dim client As TcpClient = listener.AcceptTcpClient()
                    Dim session As New Session(client, instance)
                    Call New Thread(AddressOf session.Run) With {.IsBackground = True}.Start()
                Loop
            End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub
End Module

''' <summary>An error as SQL Server reports it: its number and its message.</summary>
Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>One instance: a folder with a SQLite file a database; master is always there.</summary>
Class Instance
    Public Shared ReadOnly Lock As New Object()
    Private ReadOnly Folder As String

    Public Sub New(folder As String)
        Me.Folder = folder
        Directory.CreateDirectory(folder)
        If Not Exists("master") Then Create("master")
    End Sub

    Public Function FileOf(name As String) As String
        Return Path.Combine(Folder, name.ToUpperInvariant() & ".db")
    End Function

    Public Function Exists(name As String) As Boolean
        Return File.Exists(FileOf(name))
    End Function

    Public Sub Create(name As String)
        Using db As SqliteConnection = Open(name)
            Run(db, "CREATE TABLE sysobjects (name varchar(128) COLLATE NOCASE, xtype char(2), parent varchar(128) COLLATE NOCASE, text text)")
        End Using
    End Sub

    Public Function Open(name As String) As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & FileOf(name) & ";Pooling=False")
        db.Open()
        Return db
    End Function

    Public Shared Function Run(db As SqliteConnection, sql As String, ParamArray values As Object()) As Integer
        Using command As SqliteCommand = Prepare(db, sql, values)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function Count(db As SqliteConnection, sql As String, ParamArray values As Object()) As Long
        Using command As SqliteCommand = Prepare(db, sql, values)
            Return CLng(command.ExecuteScalar())
        End Using
    End Function

    Private Shared Function Prepare(db As SqliteConnection, sql As String, values As Object()) As SqliteCommand
        Dim command As SqliteCommand = db.CreateCommand()
        command.CommandText = sql
        For i As Integer = 0 To values.Length - 1
            command.Parameters.AddWithValue("$" & i, If(values(i), DBNull.Value))
        Next
        Return command
    End Function
End Class

''' <summary>One client connection: PRELOGIN, LOGIN7 with SSPI, then SQL batches.</summary>
Class Session
    Private Const Name As String = "\[?(?:dbo\]?\.\[?)?(\w+)\]?"
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream
    Private ReadOnly Instance As Instance
    Private Database As String = "master"
    Private PacketSize As Integer = 4096

    Public Sub New(client As TcpClient, instance As Instance)
        Me.Client = client
        Me.Stream = client.GetStream()
        Me.Instance = instance
    End Sub

    Public Sub Run()
        Try
            Dim type, status As Byte
            Dim message As Byte() = Receive(type, status)
            If type = &H12 Then
                ' VERSION (0) and ENCRYPTION (1) = 2, not supported: the connection stays plain.
                Send(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                message = Receive(type, status)
            End If
            If type <> &H10 OrElse Not Login(message) Then Return
            Do
                message = Receive(type, status)
                If (status And 8) <> 0 Then Database = "master"
                If type = 1 Then
                    Dim headers As Integer = BitConverter.ToInt32(message, 0)
                    Send(Batch(Encoding.Unicode.GetString(message, headers, message.Length - headers)))
                ElseIf type = 6 Then
                    Send(Done(&H20, 0))
                End If
            Loop
        Catch ex As IOException
        Finally
            Client.Close()
        End Try
    End Sub

    Private Function Receive(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        status = 0
        Do
            Stream.ReadExactly(header)
            type = header(0)
            status = status Or header(1)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            Stream.ReadExactly(payload)
            body.Write(payload)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Sub Send(reply As Byte())
        Dim offset As Integer = 0
        Dim packet As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, reply.Length - offset)
            Dim last As Boolean = offset + size = reply.Length
            Dim length As Integer = size + 8
            Stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And 255), 0, 0, packet, 0})
            Stream.Write(reply, offset, size)
            offset += size
            packet = CByte((packet + 1) And 255)
            If last Then Exit Do
        Loop
    End Sub

    Private Function Login(data As Byte()) As Boolean
        Dim at As Func(Of Integer, Integer) = Function(offset) BitConverter.ToUInt16(data, offset)
        Dim incoming As Byte() = data.AsSpan(at(78), at(80)).ToArray()
        Using check As New NegotiateAuthentication(New NegotiateAuthenticationServerOptions())
            Do
                Dim code As NegotiateAuthenticationStatusCode
                Dim blob As Byte() = check.GetOutgoingBlob(incoming, code)
                If code = NegotiateAuthenticationStatusCode.Completed Then Exit Do
                If code <> NegotiateAuthenticationStatusCode.ContinueNeeded OrElse incoming.Length = 0 Then
                    ' The failure names an empty user, where SQL Server puts the login name
                    ' between the quotes.
                    Send(Concat(Failure(New SqlError(18456, "Login failed for user ''.")), Done(2, 0)))
                    Return False
                End If
                Send(Token(&HED, blob))
                Dim type, status As Byte
                incoming = Receive(type, status)
            Loop
        End Using
        PacketSize = BitConverter.ToInt32(data, 8)
        Dim ack As New MemoryStream()
        ack.Write(New Byte() {1, &H74, 0, 0, 4})
        ack.Write(VarChar("SQL Server stand-in"))
        ack.Write(New Byte() {15, 0, 7, &HD0})
        Send(Concat(Token(&HAD, ack.ToArray()), EnvChange(1, Database, "master"),
                    EnvChange(4, CStr(PacketSize), CStr(PacketSize)), Done(0, 0)))
        Return True
    End Function

    ''' <summary>Runs a batch statement by statement, up to the first error.</summary>
    Private Function Batch(text As String) As Byte()
        Dim reply As New MemoryStream()
        Dim rows As Long = 0
        Try
            text = text.Trim()
            Dim routine As Match = Regex.Match(text, "^CREATE\s+(PROC|PROCEDURE|TRIGGER)\s+" & Name & "(?:\s+ON\s+" & Name & ")?", RegexOptions.IgnoreCase)
            If routine.Success Then
                ' A procedure or trigger body is only stored with its text. It is never compiled
                ' or run, unlike on SQL Server, so its syntax errors go unreported and executing
                ' it does nothing of what it says.
                CreateRoutine(routine, text)
            Else
                For Each statement As String In Regex.Split(text, ";[ \t]*\r?$", RegexOptions.Multiline)
                    ' The row counts of all statements are added into the one DONE at the end,
                    ' where SQL Server sends a DONE for each statement.
                    If statement.Trim() <> "" Then rows += Execute(statement.Trim(), reply)
                Next
            End If
        Catch ex As SqlError
            reply.Write(Failure(ex))
            reply.Write(Done(2, 0))
            Return reply.ToArray()
        End Try
        reply.Write(Done(&H10, rows))
        Return reply.ToArray()
    End Function

    Private Function Execute(sql As String, reply As MemoryStream) As Integer
        Dim m As Match = Nothing
        SyncLock Instance.Lock
            If Matches(sql, "^USE\s+" & Name & "$", m) Then
                Dim target As String = m.Groups(1).Value
                If Not Instance.Exists(target) Then Throw New SqlError(911, "Database '" & target & "' does not exist. Make sure that the name is entered correctly.")
                reply.Write(EnvChange(1, target, Database))
                Database = target
            ElseIf Matches(sql, "^CREATE\s+DATABASE\s+" & Name & "$", m) Then
                If Instance.Exists(m.Groups(1).Value) Then Throw New SqlError(1801, "Database '" & m.Groups(1).Value & "' already exists. Choose a different database name.")
                Instance.Create(m.Groups(1).Value)
            ElseIf Matches(sql, "^DROP\s+DATABASE\s+(IF\s+EXISTS\s+)?" & Name & "$", m) Then
                If Instance.Exists(m.Groups(2).Value) Then
                    ' The file is deleted even for master or while other sessions use it. SQL
                    ' Server refuses to drop a system database or one that is in use.
                    File.Delete(Instance.FileOf(m.Groups(2).Value))
                ElseIf Not m.Groups(1).Success Then
                    Throw New SqlError(3701, "Cannot drop the database '" & m.Groups(2).Value & "', because it does not exist or you do not have permission.")
                End If
            ElseIf Matches(sql, "^DROP\s+(PROC|PROCEDURE|TRIGGER)\s+(IF\s+EXISTS\s+)?(.+)$", m) Then
                Dim kind As String = If(m.Groups(1).Value.ToUpperInvariant() = "TRIGGER", "trigger", "procedure")
                Using db As SqliteConnection = Instance.Open(Database)
                    For Each item As String In m.Groups(3).Value.Split(","c)
                        Dim routine As String = Regex.Match(item.Trim(), "^" & Name & "$").Groups(1).Value
                        If Instance.Run(db, "DELETE FROM sysobjects WHERE name = $0 AND xtype = $1", routine, If(kind = "trigger", "TR", "P")) = 0 AndAlso
                           Not m.Groups(2).Success Then
                            Throw New SqlError(3701, "Cannot drop the " & kind & " '" & routine & "', because it does not exist or you do not have permission.")
                        End If
                    Next
                End Using
            ElseIf Matches(sql, "^ALTER\s+TABLE\s+" & Name & "\s+ADD\s+CONSTRAINT\s+" & Name & "\s+(?:PRIMARY\s+KEY|UNIQUE)(?:\s+(?:NON)?CLUSTERED)?\s*\(([^)]+)\)$", m) Then
                Using db As SqliteConnection = Instance.Open(Database)
                    Taken(db, m.Groups(2).Value)
                    ' The constraint becomes a SQLite unique index, whose columns may hold NULL in
                    ' any number of rows. SQL Server forbids NULL in a PRIMARY KEY and allows only
                    ' one NULL under UNIQUE.
                    Return Sqlite(db, "CREATE UNIQUE INDEX [" & m.Groups(2).Value & "] ON [" & m.Groups(1).Value & "] (" & m.Groups(3).Value & ")")
                End Using
            ElseIf Matches(sql, "^ALTER\s+TABLE\s+" & Name & "\s+ADD\s+CONSTRAINT\s+" & Name & "\s+FOREIGN\s+KEY\s*\(([^)]+)\)\s*REFERENCES\s+" & Name & "\s*\(([^)]+)\)$", m) Then
                AddForeignKey(m)
            Else
                Using db As SqliteConnection = Instance.Open(Database)
                    Return Sqlite(db, sql)
                End Using
            End If
        End SyncLock
        Return 0
    End Function

    Private Shared Function Matches(sql As String, pattern As String, ByRef m As Match) As Boolean
        m = Regex.Match(sql, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return m.Success
    End Function

    ''' <summary>CREATE PROCEDURE or CREATE TRIGGER: the whole batch, kept with its text in sysobjects.</summary>
    Private Sub CreateRoutine(m As Match, text As String)
        SyncLock Instance.Lock
            Using db As SqliteConnection = Instance.Open(Database)
                Dim trigger As Boolean = m.Groups(1).Value.ToUpperInvariant() = "TRIGGER"
                Taken(db, m.Groups(2).Value)
                If trigger AndAlso Not IsTable(db, m.Groups(3).Value) Then
                    Throw New SqlError(8197, "The object '" & m.Groups(3).Value & "' does not exist or is invalid for this operation.")
                End If
                Instance.Run(db, "INSERT INTO sysobjects (name, xtype, parent, text) VALUES ($0, $1, $2, $3)",
                             m.Groups(2).Value, If(trigger, "TR", "P"), If(trigger, m.Groups(3).Value, Nothing), text)
            End Using
        End SyncLock
    End Sub

    Private Sub AddForeignKey(m As Match)
        Dim table As String = m.Groups(1).Value, key As String = m.Groups(2).Value, referenced As String = m.Groups(4).Value
        Using db As SqliteConnection = Instance.Open(Database)
            If Not IsTable(db, table) Then Throw New SqlError(4902, "Cannot find the object """ & table & """ because it does not exist or you do not have permissions.")
            If Not IsTable(db, referenced) Then Throw New SqlError(1767, "Foreign key '" & key & "' references invalid table '" & referenced & "'.")
            Taken(db, key)
            For Each column As String In Columns(m.Groups(3).Value)
                If Not IsColumn(db, table, column) Then Throw New SqlError(1769, "Foreign key '" & key & "' references invalid column '" & column & "' in referencing table '" & table & "'.")
            Next
            For Each column As String In Columns(m.Groups(5).Value)
                If Not IsColumn(db, referenced, column) Then Throw New SqlError(1770, "Foreign key '" & key & "' references invalid column '" & column & "' in referenced table '" & referenced & "'.")
            Next
            ' The foreign key is only recorded in sysobjects and never enforced on rows. SQL
            ' Server checks both the existing rows and every later change against it.
            Instance.Run(db, "INSERT INTO sysobjects (name, xtype, parent, text) VALUES ($0, 'F', $1, $2)", key, table, m.Value)
        End Using
    End Sub

    Private Shared Sub Taken(db As SqliteConnection, name As String)
        If Instance.Count(db, "SELECT count(*) FROM sysobjects WHERE name = $0", name) +
           Instance.Count(db, "SELECT count(*) FROM sqlite_master WHERE name = $0 COLLATE NOCASE", name) > 0 Then
            Throw New SqlError(2714, "There is already an object named '" & name & "' in the database.")
        End If
    End Sub

    Private Shared Function IsTable(db As SqliteConnection, table As String) As Boolean
        Return Instance.Count(db, "SELECT count(*) FROM sqlite_master WHERE type = 'table' AND name = $0 COLLATE NOCASE", table) > 0
    End Function

    Private Shared Function IsColumn(db As SqliteConnection, table As String, column As String) As Boolean
        Return Instance.Count(db, "SELECT count(*) FROM pragma_table_info($0) WHERE name = $1 COLLATE NOCASE", table, column) > 0
    End Function

    ''' <summary>The column names of a constraint's list, without spaces or brackets.</summary>
    Private Shared Function Columns(list As String) As IEnumerable(Of String)
        Return list.Split(","c).Select(Function(column) column.Trim(" "c, "["c, "]"c))
    End Function

    ''' <summary>Runs a statement on SQLite; its errors come back as SQL Server words them where one fits.</summary>
    Private Shared Function Sqlite(db As SqliteConnection, sql As String) As Integer
        Try
            Return Math.Max(0, Instance.Run(db, sql))
        Catch ex As SqliteException
            Dim message As String = ex.Message
            Dim m As Match = Nothing
            If Matches(message, "no such table: (?:\w+\.)?(\w+)", m) Then Throw New SqlError(208, "Invalid object name '" & m.Groups(1).Value & "'.")
            If Matches(message, "no such column: (\w+)", m) Then Throw New SqlError(207, "Invalid column name '" & m.Groups(1).Value & "'.")
            If Matches(message, "(?:table|index) \[?(\w+)\]? already exists", m) Then Throw New SqlError(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
            If Matches(message, "near ""([^""]*)"": syntax error", m) Then Throw New SqlError(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.")
            Throw New SqlError(50000, message)
        End Try
    End Function

    Private Shared Function VarChar(text As String) As Byte()
        Return Concat(New Byte() {CByte(text.Length)}, Encoding.Unicode.GetBytes(text))
    End Function

    Private Shared Function Token(type As Byte, body As Byte()) As Byte()
        Return Concat(New Byte() {type}, BitConverter.GetBytes(CUShort(body.Length)), body)
    End Function

    Private Shared Function EnvChange(type As Byte, value As String, old As String) As Byte()
        Return Token(&HE3, Concat(New Byte() {type}, VarChar(value), VarChar(old)))
    End Function

    Private Shared Function Done(status As Integer, rows As Long) As Byte()
        Return Concat(New Byte() {&HFD}, BitConverter.GetBytes(CUShort(status)), New Byte() {0, 0}, BitConverter.GetBytes(rows))
    End Function

    Private Shared Function Failure(ex As SqlError) As Byte()
        ' Every error goes out with state 1 and severity 16, whatever its number. On SQL Server,
        ' severity depends on the error: login failure 18456, for one, has severity 14.
        Return Token(&HAA, Concat(BitConverter.GetBytes(ex.Number), New Byte() {1, 16},
                                  BitConverter.GetBytes(CUShort(ex.Message.Length)), Encoding.Unicode.GetBytes(ex.Message),
                                  VarChar(Environment.MachineName), VarChar(""), BitConverter.GetBytes(1)))
    End Function

    Private Shared Function Concat(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(part) part).ToArray()
    End Function
End Class
