' The start: does InstallUtil's part for a setup's custom action, and no more, since Mono's
' installutil.exe gives the installers no usable InstallContext. Each /Name=Value argument goes into
' one InstallContext's Parameters; each RunInstaller(True) installer of the DBCustomSGI assembly is
' created in assembly order, given that context and installed. The first failure stops it.
' Usage: mono Setup.exe /Button=1
Imports System.ComponentModel
Imports System.Configuration.Install

Public Module Program
    Public Function Main(args As String()) As Integer
        Dim context As New InstallContext()
        For Each argument As String In args
            Dim pair As String() = argument.TrimStart("/"c).Split({"="c}, 2)
            context.Parameters(pair(0)) = If(pair.Length > 1, pair(1), "")
        Next
        For Each type As Type In GetType(DBCustomSGI.DBCustomSGI).Assembly.GetTypes()
            Dim marks As Object() = type.GetCustomAttributes(GetType(RunInstallerAttribute), False)
            If GetType(Installer).IsAssignableFrom(type) AndAlso marks.Length > 0 AndAlso CType(marks(0), RunInstallerAttribute).RunInstaller Then
                Dim installer As Installer = CType(Activator.CreateInstance(type), Installer)
                installer.Context = context
                Try
                    installer.Install(New Hashtable())
                Catch ex As Exception
                    Console.WriteLine(type.Name & ": " & ex.Message)
                    Return 1
                End Try
            End If
        Next
        Return 0
    End Function
End Module
