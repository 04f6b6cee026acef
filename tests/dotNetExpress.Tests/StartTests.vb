Imports EvnoTec.ZaldeLix.Runtime
Imports Xunit

''' <summary>
''' The start: the host's command line loads the plug-in and registers its commands.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub HostCommandLineRegistersTheThreeCommands()
        CommandLine.Load(GetType(Global.dotNetExpress.dotNetExpress.MainClass).Assembly.Location)

        For Each name As String In New String() {"GEIn", "RefManager", "SuperHatch"}
            Assert.Contains(name, CommandLine.Commands)
        Next
    End Sub
End Class
