' Builds a SQL Server database from SQL scripts embedded in the assembly, as an installer
' component run by the setup framework. Install reads the Button parameter: "1" points the shared
' connection at the local SGI instance and builds the database, and any other value only writes
' registry settings. The database path runs from AddDBTable through InstallApp, Procedures and
' Triggers. Each of these loads a named resource with GetSql and passes its text to ExecuteSql,
' which opens the one shared connection, switches database, runs the text and closes the
' connection for every call. Errors are shown in a message box and rethrown, so they abort the
' install.
Option Strict Off

Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Configuration.Install
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Security
Imports System.Security.Cryptography

''' <summary>
''' RunInstaller(True) lets installer tools such as InstallUtil and setup custom actions find this
''' Installer subclass and call its Install override.
''' </summary>
<System.ComponentModel.RunInstallerAttribute(True)> _
Public Class DBDemoSpanish
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "


    ''' <summary>
    ''' InitializeComponent must run here because it creates SqlConnection1, which every ExecuteSql
    ''' call uses.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    Friend WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
    Public sUserName As String
    Public sPassword As String
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "data source=localhost;initial catalog=master;integrated security=true;packet size" & _
        "=4096;LANGUAGE=English"

    End Sub

#End Region

    ''' <summary>
    ''' Forms the manifest resource name from the assembly's simple name, a dot and FileName, and
    ''' returns the whole resource text. For example, an assembly named Setup and "Triggers.txt"
    ''' give "Setup.Triggers.txt". The embedded file must carry exactly that name, extension
    ''' included.
    ''' </summary>
    Private Function GetSql(ByVal FileName As String) As String
        Try

            Dim thisAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()

            ' Gets the Assembly name.
            Dim assemblyName As String = thisAssembly.GetName().Name

            ' Reads the contents of the embedded file.
            Using reader As StreamReader = New StreamReader(thisAssembly.GetManifestResourceStream(assemblyName + "." + FileName))
                ' The Using block disposes the reader, which also closes the underlying resource
                ' stream.
                Return reader.ReadToEnd()
            End Using
        Catch ex As Exception
            ' If no resource has the computed name, GetManifestResourceStream returns Nothing and
            ' the StreamReader constructor throws, which lands here. FileName is shown so the
            ' missing resource can be identified before the exception is passed on.
            MsgBox("In GetSQL: " & ex.Message & " " & FileName, MsgBoxStyle.Critical, "Error")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the whole Sql text to the server as one batch against DatabaseName. Statements that
    ''' SQL Server requires to start a batch, such as CREATE PROCEDURE or CREATE TRIGGER, therefore
    ''' each need their own call. The connection is opened and closed on every call, so no
    ''' current-database setting carries over between calls.
    ''' </summary>
    Private Sub ExecuteSql(ByVal DatabaseName As String, ByVal Sql As String)
        Dim Command As SqlCommand = New SqlCommand(Sql, Me.SqlConnection1)
        ' Open sits outside the Try, so if it fails the Finally is skipped and the exception
        ' reaches the caller without a message box.
        Command.Connection.Open()
        Try
            ' The connection string names master as its catalog, and ChangeDatabase switches to
            ' the target. It throws a SqlException if that database does not exist, for example
            ' SGI before CREATE DATABASE has run.
            Command.Connection.ChangeDatabase(DatabaseName)
            Command.ExecuteNonQuery()
        Catch exception As SqlException
            MsgBox("In exception handler: " & exception.Message & " " & exception.Procedure, MsgBoxStyle.Critical, "Error")
            Throw exception
        Finally
            ' Closing in Finally also runs when the script fails, so the next ExecuteSql call can
            ' Open the same connection again. Opening a SqlConnection that is already open throws.
            Command.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the full build in dependency order: schema and seed data first, then procedures and
    ''' triggers. ProceduresSGI.txt and Triggers.txt run here and again as the first step of
    ''' Procedures and Triggers, so both scripts must succeed when executed twice on the same
    ''' database.
    ''' </summary>
    Protected Sub AddDBTable()
        Try
            ' InstallApp ends by calling RegistryKeys, so a successful build also writes the
            ' registry settings.
            InstallApp()
            ExecuteSql("SGI", GetSql("ProceduresSGI.txt"))
            ExecuteSql("SGI", GetSql("Triggers.txt"))
            Procedures()
            Triggers()
        Catch exception As SqlException
            ' A SqlException raised inside InstallApp has already passed through the handlers in
            ' ExecuteSql and InstallApp. Each layer shows its own message box before rethrowing.
            MsgBox("In exception handler: " & exception.Message & " " & exception.Procedure, MsgBoxStyle.Critical, "Error")
            Throw exception
        End Try
    End Sub


    ''' <summary>
    ''' The base Install runs first so the installer framework records its state and runs any nested
    ''' installers. Button comes from Context.Parameters, which the framework fills from
    ''' command-line arguments or custom action data.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        ' Only the exact text "1" selects the database build. Any other value, such as "2", only
        ' writes the registry and deletes DOS.txt.
        If Me.Context.Parameters("Button").ToString() = "1" Then
            ' Replaces the designer connection string, which targets the default instance on
            ' localhost, with the SGI named instance on the local machine. This is the same server
            ' the registry Servidor value names, and every later ExecuteSql call uses it.
            SqlConnection1.ConnectionString = "Data Source=(local)\SGI;database=master;integrated security=true"
            AddDBTable()
        Else
            RegistryKeys()
        End If
    End Sub

    ''' <summary>
    ''' Moves each character across the 128 boundary, so "sgi" (115, 103, 105) becomes the
    ''' characters 243, 231, 233; applying it twice gives back the input.
    ''' </summary>
    Public Function Crypt(ByVal text As String) As String
        ' The If/ElseIf pair covers every code, so c is always assigned before it is written back.
        Dim c As Integer
        Dim i As Integer
        For i = 1 To Len(text)
            ' Asc returns the code in the current ANSI code page, and Chr maps back through the
            ' same code page. The characters produced for codes 128 to 255 therefore depend on the
            ' system code page.
            If Asc(Mid(text, i, 1)) < 128 Then
                c = Asc(Mid(text, i, 1)) + 128
            ElseIf Asc(Mid(text, i, 1)) >= 128 Then
                c = Asc(Mid(text, i, 1)) - 128
            End If
            ' The Mid statement overwrites one character of the local copy of text; the caller's
            ' string is unchanged.
            Mid(text, i, 1) = Chr(c)
        Next i
        ' Callers concatenate this result directly into a SQL string literal, so an input
        ' character that maps to code 39, the single quote, would end the literal early.
        Return text
    End Function

    ''' <summary>
    ''' Writes connection settings under HKEY_LOCAL_MACHINE\SOFTWARE\SIGMA and then removes DOS.txt
    ''' from the system directory. Both locations need administrative rights.
    ''' </summary>
    Private Sub RegistryKeys()
        'Creating or modifying the registry.
        Try
            ' CreateSubKey opens the key if it already exists, so a rerun overwrites the values
            ' instead of failing.
            Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\SIGMA")
            If Not Key Is Nothing Then
                ' This server name matches the data source set in Install.
                Key.SetValue("Servidor", "(local)\SGI")
                Key.SetValue("UserId", "sa")
                Key.SetValue("Pwd", "<sa-password>")
                Key.Close()
            End If

            Dim sPath As String
            sPath = Environment.SystemDirectory
            sPath += "\DOS.txt"
            ' The file is deleted only if present; a delete error such as access denied goes to
            ' the handler below.
            If File.Exists(sPath) = True Then File.Delete(sPath)
        Catch exception As Exception

            ' Unlike the other handlers, this one catches every exception type, so registry and
            ' file errors also abort the install.
            MsgBox("In exception handler: " & exception.Message, MsgBoxStyle.Critical, "Error")
            Throw exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the SGI database from nothing. It drops and creates the database, drops and creates
    ''' tables, applies alter scripts, loads seed data, adjusts a few rows and then writes the
    ''' registry. Each step depends on the ones before it, and the first failure stops the rest.
    ''' </summary>
    Public Sub InstallApp()
        Try

            ' This runs against master because a database cannot be dropped while it is the
            ' connection's current database. CREATE DATABASE below throws if a database named SGI
            ' still exists.
            ExecuteSql("master", GetSql("DropDB.txt"))
            'Creating DB
            ExecuteSql("master", "CREATE DATABASE SGI")

            'Drop tables, indexes constraints...
            ExecuteSql("SGI", GetSql("DropTab.sql"))
            ExecuteSql("SGI", GetSql("DropTab2.sql"))

            'Creating tables, indexes constraints...
            ExecuteSql("SGI", GetSql("CreateTab.sql"))
            ExecuteSql("SGI", GetSql("CreateTab2.sql"))
            ExecuteSql("SGI", GetSql("AlterTab.sql"))
            ExecuteSql("SGI", GetSql("AlterTab2.sql"))

            'Insering Values
            ExecuteSql("SGI", GetSql("InsertDB1.sql.txt"))
            ExecuteSql("SGI", GetSql("InsertDB1a.txt"))
            ExecuteSql("SGI", GetSql("InsertDB2.sql"))
            ExecuteSql("SGI", GetSql("InsertDB2a.txt"))
            ExecuteSql("SGI", GetSql("InsertDB3.sql"))
            ExecuteSql("SGI", GetSql("InsertDB4.sql"))
            ExecuteSql("SGI", GetSql("InsertDB4a.txt"))
            ExecuteSql("SGI", GetSql("InsertDB5.sql"))
            ' The inserts come after every create and alter script, so the tables and constraints
            ' they fill already exist.
            ExecuteSql("SGI", GetSql("InsertDB6.sql"))

            Dim Sql As String
            ' Sets the login for the seeded employee with emp_IC=0 to user sgi, with the password
            ' passed through Crypt. The input "sgi" yields no quote character, so the literal
            ' stays intact.
            Sql = "UPDATE Employees SET emp_UserName='sgi', emp_Password='" & Crypt("sgi") & "' WHERE emp_IC=0"

            ExecuteSql("SGI", Sql)
            ' With no WHERE clause, this sets me_Check on every row of module_employee.
            Sql = "UPDATE module_employee SET me_Check=1"

            ExecuteSql("SGI", Sql)
            ' Clears SerialNumber on every row of modules.
            Sql = "UPDATE modules SET SerialNumber=NULL"

            ExecuteSql("SGI", Sql)
            ' Flags the same seeded employee whose login was set above.
            Sql = "UPDATE Employees SET emp_Responsible=1 WHERE emp_IC=0"

            ExecuteSql("SGI", Sql)


            ' Reached only after every SQL step succeeded; an earlier failure leaves the registry
            ' untouched.
            RegistryKeys()

        Catch exception As SqlException
            MsgBox("In exception handler: " & exception.Message & " " & exception.Procedure, MsgBoxStyle.Critical, "Error")
            Throw exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates stored procedures one resource per call, in the listed order. There is no handler
    ''' here, so the first failure skips all later procedures, after ExecuteSql or GetSql has
    ''' already shown its message. Resource names mix .txt and .sql extensions, and each must match
    ''' its embedded name exactly.
    ''' </summary>
    Public Sub Procedures()
        ' AddDBTable has just run this same resource, so this is its second execution.
        ExecuteSql("SGI", GetSql("ProceduresSGI.txt"))
        ExecuteSql("SGI", GetSql("spr_AccCliente.txt"))
        ExecuteSql("SGI", GetSql("spr_AccEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_AccFuente.txt"))
        ExecuteSql("SGI", GetSql("spr_AccGrafCausas.txt"))
        ExecuteSql("SGI", GetSql("spr_AccGrafEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_AccGrafFuente.txt"))
        ExecuteSql("SGI", GetSql("spr_AccGrafPrc.txt"))
        ExecuteSql("SGI", GetSql("spr_AccGrafSge.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndActRes.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndActTot.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndBajo.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndNoAct.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndVenRes.txt"))
        ExecuteSql("SGI", GetSql("spr_AccIndVenTot.txt"))
        ExecuteSql("SGI", GetSql("spr_AccLinea.txt"))
        ExecuteSql("SGI", GetSql("spr_AccProceso.txt"))
        ExecuteSql("SGI", GetSql("spr_AccProveedor.txt"))
        ExecuteSql("SGI", GetSql("spr_AccTema.txt"))
        ExecuteSql("SGI", GetSql("spr_AudHoraAudE.txt"))
        ExecuteSql("SGI", GetSql("spr_AudHoraAudI.txt"))
        ExecuteSql("SGI", GetSql("spr_ForCPrm.txt"))
        ExecuteSql("SGI", GetSql("spr_ForCSEDesp.txt"))
        ExecuteSql("SGI", GetSql("spr_ForCSEvalua.txt"))
        ExecuteSql("SGI", GetSql("spr_ForCalCursos.txt"))
        ExecuteSql("SGI", GetSql("spr_ForDespBueno.txt"))
        ExecuteSql("SGI", GetSql("spr_ForDespEmp.txt"))
        ExecuteSql("SGI", GetSql("spr_ForDespMalo.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndCostosFor.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndCumpli.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndCurFaltan.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndEInst.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndETema.txt"))
        ExecuteSql("SGI", GetSql("spr_ForIndHorasH.txt"))
        ExecuteSql("SGI", GetSql("spr_ForMCAbierta.txt"))
        ExecuteSql("SGI", GetSql("spr_ForSEDespEmp.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNCliente.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNClienteCambio.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNCostos.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGCliente.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGClienteCambio.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGCostos.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGInsPrd.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGPrd.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGProveedor.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNGZona.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCambioPrd.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCausa.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCostosIns.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCostosPT.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCostosPrc.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndCostosSer.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndLinea.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndNNC.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndUne.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndiceProd.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNIndiceVentas.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNInsMaP.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNPrd.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNProveedor.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNRetenida.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNRetTerminado.txt"))
        ExecuteSql("SGI", GetSql("spr_GPNZona.txt"))
        ExecuteSql("SGI", GetSql("spr_GesEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_GesPrc1.txt"))
        ExecuteSql("SGI", GetSql("spr_GesPrc2.txt"))
        ExecuteSql("SGI", GetSql("spr_GesPrc3.txt"))
        ExecuteSql("SGI", GetSql("spr_GesTipoDoc.txt"))
        ExecuteSql("SGI", GetSql("spr_ListProcess.txt"))
        ExecuteSql("SGI", GetSql("spr_NCAuditoria.txt"))
        ExecuteSql("SGI", GetSql("spr_NCGrupo.txt"))
        ExecuteSql("SGI", GetSql("spr_NCNaturaleza.txt"))
        ExecuteSql("SGI", GetSql("spr_NCRequisito.txt"))
        ExecuteSql("SGI", GetSql("spr_PerActual.txt"))
        ExecuteSql("SGI", GetSql("spr_PerAnterior.txt"))
        ExecuteSql("SGI", GetSql("spr_PerCPI.txt"))
        ExecuteSql("SGI", GetSql("spr_PerEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecAps.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecCFA.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecFac.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecPIN.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecPel.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecPrc.txt"))
        ExecuteSql("SGI", GetSql("spr_PerRecPrd.txt"))
        ExecuteSql("SGI", GetSql("spr_PerUltimos5.txt"))
        ExecuteSql("SGI", GetSql("spr_PerUne.txt"))
        ExecuteSql("SGI", GetSql("spr_SugAreas.txt"))
        ExecuteSql("SGI", GetSql("spr_SugBeneficio.txt"))
        ExecuteSql("SGI", GetSql("spr_SugEmp.txt"))
        ExecuteSql("SGI", GetSql("spr_SugEstado.txt"))
        ExecuteSql("SGI", GetSql("spr_SugProcesos.txt"))
        ExecuteSql("SGI", GetSql("spr_SugRequisito.txt"))
        ExecuteSql("SGI", GetSql("spr_SugYearMonth.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultObj1.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultObj2.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultObj3.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultEst1.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultEst2.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultEst3.txt"))
        'CAMBIOS 20-07-2005
        ExecuteSql("SGI", GetSql("spr_ResultPrc2.txt"))
        ExecuteSql("SGI", GetSql("spr_ResultPrc3.txt"))
        ExecuteSql("SGI", GetSql("spr_ControlDocInt.txt"))
        ExecuteSql("SGI", GetSql("spr_ControlDocExt.txt"))
        ExecuteSql("SGI", GetSql("spr_Procesos.txt"))
        ExecuteSql("SGI", GetSql("spr_Objetivos.txt"))
        ExecuteSql("SGI", GetSql("spr_Estrategias.txt"))
        ExecuteSql("SGI", GetSql("spr_CostoTotalAud.txt"))
        ExecuteSql("SGI", GetSql("spr_RepDev.sql"))
        ExecuteSql("SGI", GetSql("spr_RepDevCombine.sql"))
        ExecuteSql("SGI", GetSql("spr_SugFac.txt"))

        ExecuteSql("SGI", GetSql("spr_SugSge.txt"))

        'Cambios por el la actualizacion del SGI17.02.2006
        ExecuteSql("SGI", GetSql("spr_PerFrecuency.sql"))
        ExecuteSql("SGI", GetSql("spr_NoPerceptionPerYear.sql"))
        ExecuteSql("SGI", GetSql("spt_TotalActivities.sql"))
        ExecuteSql("SGI", GetSql("spr_Tendency.sql"))
        ExecuteSql("SGI", GetSql("spr_GPNGCostsDetails.sql"))
        ExecuteSql("SGI", GetSql("spr_RealtivesIndex.sql"))
        ExecuteSql("SGI", GetSql("spr_Pareto.sql"))
        ExecuteSql("SGI", GetSql("spr_PlannedInstructors.sql"))
        ExecuteSql("SGI", GetSql("spr_AudProgram.sql"))
        ExecuteSql("SGI", GetSql("spr_AudActions.sql"))
        ExecuteSql("SGI", GetSql("spr_IndicatorFails.sql"))
        ExecuteSql("SGI", GetSql("spr_IndicatorFailsTotal.sql"))
        ExecuteSql("SGI", GetSql("spr_IndicatorFailsGroup.sql"))
        ExecuteSql("SGI", GetSql("spr_IndicatorFailsProduct.sql"))
        ExecuteSql("SGI", GetSql("spr_TrainingPlan.sql"))
        ExecuteSql("SGI", GetSql("spr_TrainingRequirements.sql"))


        ExecuteSql("SGI", GetSql("spr_PercentageRepDev.sql"))
        ExecuteSql("SGI", GetSql("spr_PercentageDev.sql"))
        ExecuteSql("SGI", GetSql("spr_ActionsPercentage.sql"))
        ExecuteSql("SGI", GetSql("spr_AudFinds.sql"))
        ExecuteSql("SGI", GetSql("spr_PerceptionNum.sql"))
        ExecuteSql("SGI", GetSql("spr_AudDetailReport.sql"))
        ExecuteSql("SGI", GetSql("spr_AudDetailReportSeg.sql"))
        ExecuteSql("SGI", GetSql("spr_CostsRepDev.sql"))
        ExecuteSql("SGI", GetSql("spr_NumRepDev.sql"))

        'Cambios por el la actualizacion del SGI22.02.2006
        ExecuteSql("SGI", GetSql("spr_AccCumple.sql"))
        ExecuteSql("SGI", GetSql("spr_Perception.sql"))
        ExecuteSql("SGI", GetSql("spr_PerGeneralRepDev.sql"))
        ExecuteSql("SGI", GetSql("spr_CoursesPerEmployee.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCBySaleZone.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCByGroup.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCByCity.sql"))


        ExecuteSql("SGI", GetSql("spr_NNCBySaleZonePerYear.sql"))
        ExecuteSql("SGI", GetSql("spr_ComparativePerYear.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCByGroups.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCTotalByGroups.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCDesByGroups.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCByCityAcum.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCPackType.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCPackTypePerPeriod.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCPackTypeWithNNC.sql"))
        ExecuteSql("SGI", GetSql("spr_NNCTotalByGroupsList.sql"))
    End Sub
    ''' <summary>
    ''' Creates triggers one resource per call with the same ordering and failure behaviour as
    ''' Procedures. Triggers.txt is executed for the second time here, right after AddDBTable ran
    ''' it.
    ''' </summary>
    Public Sub Triggers()
        ExecuteSql("SGI", GetSql("Triggers.txt"))
        ExecuteSql("SGI", GetSql("tr_ActionsType.txt"))
        ExecuteSql("SGI", GetSql("tr_Form_Module.txt"))
        ExecuteSql("SGI", GetSql("tr_Forms.txt"))
        ExecuteSql("SGI", GetSql("tr_InterfaceLanguage.txt"))
        ExecuteSql("SGI", GetSql("tr_Modules.txt"))
        ExecuteSql("SGI", GetSql("tr_Rols.txt"))
        ExecuteSql("SGI", GetSql("tr_Source.txt"))
        ExecuteSql("SGI", GetSql("tr_IndicatorType.txt"))
        'Lo adiciono para el cambio relacionado con las auditorias e investigacion de no conformidades
        ExecuteSql("SGI", GetSql("tr_IntPartiesType.sql"))
        'Lista de reporte para los no conformidades
        ExecuteSql("SGI", GetSql("tr_ManagementSystem.sql"))
        'Roles por Modulo
        ExecuteSql("SGI", GetSql("tr_Role_Module.sql"))
        'Formularios por Empleados
        ExecuteSql("SGI", GetSql("tr_Form_Employee.sql"))
        'Formularios por Roles
        ExecuteSql("SGI", GetSql("tr_Form_Role.sql"))
        'Modulos por Empleados
        ExecuteSql("SGI", GetSql("tr_Module_Employee.sql"))
    End Sub

    ''' <summary>
    ''' Applies a group of embedded scripts to an existing SGI database in the listed order; like
    ''' the other Update methods, it neither drops nor creates the database. Any failure stops the
    ''' remaining steps after a message box.
    ''' </summary>
    Public Sub Update14_Jul_04()
        ExecuteSql("SGI", GetSql("Security.txt"))
        ExecuteSql("SGI", GetSql("Formacion.txt"))
        ExecuteSql("SGI", GetSql("InsertJob1.txt"))
        ExecuteSql("SGI", GetSql("InsertJob2.txt"))
        ExecuteSql("SGI", GetSql("InsertJob3.txt"))
        ExecuteSql("SGI", GetSql("InsertJob4.txt"))
        Dim Sql As String
        ' Resets the seeded employee's login exactly as InstallApp does, with the same quoting
        ' rule for the Crypt output.
        Sql = "UPDATE Employees SET emp_UserName='sgi', emp_Password='" & Crypt("sgi") & "' WHERE emp_Ic=0"

        ExecuteSql("SGI", Sql)
    End Sub
    Public Sub Update16_Jul_04()

        ' The update script runs before the insert script, so the inserts see the changed schema.
        ExecuteSql("SGI", GetSql("Update16_Jul_04.txt"))
        ExecuteSql("SGI", GetSql("Insert16_Jul_04.txt"))


    End Sub


    ''' <summary>
    ''' Security.txt runs here as well as in Update14_Jul_04, so it must tolerate being applied more
    ''' than once.
    ''' </summary>
    Public Sub Update23_Jul_04()
        ExecuteSql("SGI", GetSql("Security.txt"))
        ExecuteSql("SGI", GetSql("Update23_07_2004.txt"))
        ExecuteSql("SGI", GetSql("Insert16_Jul_04.txt"))


    End Sub
    Public Sub Update27_Jul_04()
        ExecuteSql("SGI", GetSql("Update27_07_2004.txt"))

    End Sub

    Public Sub Update29_Jul_04()
        ExecuteSql("SGI", GetSql("Update29_07_2004.txt"))
        ExecuteSql("SGI", GetSql("Insert29_07_04.sql"))

    End Sub
    Public Sub Update8_Aug_04()
        ExecuteSql("SGI", GetSql("Update5_08_2004.txt"))
        ExecuteSql("SGI", GetSql("Insert5_08_2004.txt"))

    End Sub

    Public Sub Update12_Aug_04()
        ExecuteSql("SGI", GetSql("Update12_08_2004.sql"))
        ExecuteSql("SGI", GetSql("Insert12_08_2004.txt"))

    End Sub

    ''' <summary>
    ''' Runs two scripts in the listed order; the second depends on nothing done by this method's
    ''' callers.
    ''' </summary>
    Public Sub Update_14_Ene_05()
        ExecuteSql("SGI", GetSql("Update_6_01_2005.sql"))
        '===Add 23-02-2005  
        ExecuteSql("SGI", GetSql("UpdateDB_23-Dic-2004.sql"))

    End Sub

    Public Sub Update_01_Feb_05()
        ExecuteSql("SGI", GetSql("Update_26_01_2005.sql"))

    End Sub

    Public Sub Update_25052005()
        ExecuteSql("SGI", GetSql("Update_25052005.sql"))

    End Sub

    Public Sub Update_03062005()
        ExecuteSql("SGI", GetSql("Upd_03062005.sql"))
    End Sub

    ''' <summary>
    ''' Runs five scripts in order, then sets the seeded employee's login with a different Crypt
    ''' input. It then sets Une_Id to 1 on every row of two tables.
    ''' </summary>
    Public Sub Update_22072005()
        'Nuevas
        ExecuteSql("SGI", GetSql("Update_22072005.sql"))
        ExecuteSql("SGI", GetSql("Upd_25072005.sql"))

        ExecuteSql("SGI", GetSql("09082005.sql"))
        ExecuteSql("SGI", GetSql("Upd_25082005.sql"))
        ExecuteSql("SGI", GetSql("Update_05092005.sql"))
        Dim Sql As String

        ' The same rule applies here: a character in the Crypt input with code 167 would become a
        ' quote and break this statement.
        Sql = "UPDATE Employees SET emp_UserName='sgi', emp_Password='" & Crypt("<admin-password>") & "' WHERE emp_Ic=0"

        ExecuteSql("SGI", Sql)
        Sql = "UPDATE Authorizedmodules SET Une_Id = 1"
        ExecuteSql("SGI", Sql)
        Sql = "UPDATE Abilities SET Une_Id = 1"
        ExecuteSql("SGI", Sql)

    End Sub

    ''' <summary>
    ''' Runs one script, then sets English captions on two InterfaceLanguage rows chosen by lan_Id.
    ''' It then repeats the module resets that InstallApp performs.
    ''' </summary>
    Private Sub Update_06102005()
        ExecuteSql("SGI", GetSql("Update03102005.sql"))
        Dim Sql As String
        ' If no row has this lan_Id, the UPDATE affects zero rows and raises no error.
        Sql = "UPDATE InterfaceLanguage SET lan_EnglishCaption='SGI - [ Audits Indicators ]' WHERE lan_Id=3395"
        ExecuteSql("SGI", Sql)
        Sql = "UPDATE InterfaceLanguage SET lan_EnglishCaption='SGI - [ Select Internal and External Auditors ]' WHERE lan_Id=3396"
        ExecuteSql("SGI", Sql)
        Sql = "UPDATE module_employee SET me_Check=1"
        ExecuteSql("SGI", Sql)
        Sql = "UPDATE modules SET SerialNumber=NULL"
        ExecuteSql("SGI", Sql)

    End Sub

    ''' <summary>
    ''' Runs two scripts in the listed order, both against SGI.
    ''' </summary>
    Private Sub Update_27102005()
        ExecuteSql("SGI", GetSql("SGI27102005.sql"))
        ExecuteSql("SGI", GetSql("Upd_06122005.sql"))
    End Sub
    ''' <summary>
    ''' Runs two scripts in order; a failure in the first skips the second.
    ''' </summary>
    Private Sub Update_09122005()
        ExecuteSql("SGI", GetSql("Upd_09122005.sql"))
        ExecuteSql("SGI", GetSql("Upd_15122005.sql"))
    End Sub
End Class
