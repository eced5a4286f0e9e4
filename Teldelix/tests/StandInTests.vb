Namespace Teldelix.Tests
''' <summary>
''' CommonDirs and Shutdown call Windows DLLs; off Windows they run through the stand-ins in
''' stubs/Win32Native and stubs/Wmi.
''' </summary>
Public Class StandInTests
    <Fact()> _
    Public Sub UserDesktopNamesTheDesktopFolderAndWindowsIsEmpty()
        ' The old value is restored in Finally, so later tests see the environment unchanged.
        Dim old As String = Environment.GetEnvironmentVariable("XDG_DESKTOP_DIR")
        Try
            Dim desktop As String = Path.Combine(Path.GetTempPath(), "desk top")
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
            ' The desktop path contains a space and must come back with a separator appended.
            Assert.Equal(desktop & PathBase.Separator, CommonDirs.UserDesktop)
        Finally
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", old)
        End Try
        Assert.Equal("", CommonDirs.Windows)
    End Sub

    Private Shared Function ErrorOutputOf(ByVal action As Action) As String
        ' Swaps standard error for a StringWriter so the action's output can be checked, restoring
        ' it even if the action throws.
        Dim old As TextWriter = Console.Error
        Dim output As New StringWriter
        Console.SetError(output)
        Try
            action()
        Finally
            Console.SetError(old)
        End Try
        Return output.ToString()
    End Function

    <Fact()> _
    Public Sub CommitPassesTheModeToWin32ShutdownOrDoesNothing()
        ' WmiOperatingSystem.Win32Shutdown writes its flags to standard error, so Reboot must
        ' reach it as 2. ShutdownMode.Nothing makes no call and writes nothing.
        Assert.Equal("Win32Shutdown flags=2", ErrorOutputOf(Sub() Shutdown.Commit(ShutdownMode.Reboot)).Trim())
        Assert.Equal("", ErrorOutputOf(Sub() Shutdown.Commit(ShutdownMode.Nothing)))
    End Sub
End Class
End Namespace
