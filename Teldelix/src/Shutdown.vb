' Puts the machine into standby, hibernates it, or passes a shutdown mode to Windows, depending on
' the ShutdownMode given to Commit.
Imports System.Runtime.InteropServices

Namespace Teldelix
Public Class Shutdown


    <DllImport("powrprof.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function SetSuspendState(ByVal hibernate As Boolean, _
      ByVal forceCritical As Boolean, ByVal disableWakeEvent As Boolean) As Boolean
    End Function

    Public Shared Sub Commit(ByVal [mode] As ShutdownMode)
        If [mode] = ShutdownMode.Standby Then
            SetSuspendState(False, False, False)
            Exit Sub
        End If

        If [mode] = ShutdownMode.Hibernate Then
            SetSuspendState(True, False, False)
            Exit Sub
        End If

        If [mode] <> ShutdownMode.Nothing Then
            Dim objItem
            ' All other modes go to WMI. The moniker requests the Shutdown privilege, and the
            ' mode's numeric value is passed as the Win32Shutdown flags for each operating system
            ' instance. ShutdownMode.Nothing does nothing.
            For Each objItem In GetObject("winmgmts:{(Shutdown)}").ExecQuery("Select * from Win32_OperatingSystem")
                objItem.Win32Shutdown([mode])
            Next
        End If
    End Sub

End Class
End Namespace
