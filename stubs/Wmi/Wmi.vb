' Stand-in, off Windows, for the WMI moniker that Teldelix.Shutdown.Commit opens with
' GetObject("winmgmts:{(Shutdown)}"). There is no COM here, and Visual Basic's GetObject fails for
' a moniker; this module's GetObject is found before Microsoft.VisualBasic's and makes the class of
' the program whose ProgId fits, as CreateObject does. The operating system it gives only reports
' the Win32Shutdown it was asked for: nothing here shuts the machine down.
Imports System.Runtime.InteropServices

Namespace Teldelix
Module WmiStandIn
    Public Function GetObject(ByVal PathName As String) As Object
        Return Interaction.GetObject("", PathName)
    End Function
End Module

''' <summary>
''' The WMI service opened with the Shutdown privilege.
''' </summary>
<ProgId("winmgmts:{(Shutdown)}")> _
Public Class WmiShutdownService
    Public Function ExecQuery(ByVal query As String) As Object()
        If String.Equals(query, "Select * from Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then
            Return New Object() {New WmiOperatingSystem}
        End If
        Return New Object() {}
    End Function
End Class

''' <summary>
''' The one Win32_OperatingSystem instance.
''' </summary>
Public Class WmiOperatingSystem
    Public Function Win32Shutdown(ByVal flags As Integer) As Integer
        Console.Error.WriteLine("Win32Shutdown flags=" & flags)
        Return 0
    End Function
End Class
End Namespace
