' A stand-in for the .NET installer tool: Mono's installutil hands no /NAME=value options to an installer.
' Usage: mono installutil.exe /NAME=value ... ASSEMBLY: runs each RunInstaller class of the assembly,
' Install then Commit, with the options as its Context parameters; a failed Install is rolled back.
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Module installutil
    Function Main(ByVal args() As String) As Integer
        Dim context As New InstallContext()
        Dim assemblyFile As String = ""
        For Each arg As String In args
            If arg.StartsWith("/") And arg.Contains("=") Then
                context.Parameters(arg.Substring(1, arg.IndexOf("=") - 1)) = arg.Substring(arg.IndexOf("=") + 1)
            Else
                assemblyFile = arg
            End If
        Next
        For Each type As Type In Assembly.LoadFrom(assemblyFile).GetTypes()
            Dim run As RunInstallerAttribute = Attribute.GetCustomAttribute(type, GetType(RunInstallerAttribute))
            If run Is Nothing OrElse Not run.RunInstaller Then Continue For
            Dim setup As Installer = Activator.CreateInstance(type)
            setup.Context = context
            Dim state As New Hashtable
            Try
                setup.Install(state)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                setup.Rollback(state)
                Return 1
            End Try
            setup.Commit(state)
            Console.WriteLine(type.FullName & ": installed")
        Next
        Return 0
    End Function
End Module
