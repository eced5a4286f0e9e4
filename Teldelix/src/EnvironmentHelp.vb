' Returns the command-line arguments without the program path that GetCommandLineArgs puts first.
Namespace Teldelix
Public Class EnvironmentHelp
    Public Shared Function GetCommandLineArguments() As List(Of String)
        Dim args As New List(Of String)(Environment.GetCommandLineArgs())
        args.RemoveAt(0) ' args(0) is program path
        Return args
    End Function
End Class
End Namespace
