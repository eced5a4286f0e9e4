' Times a stretch of code in milliseconds. StartPerformanceTest records Environment.TickCount, and
' StopPerformanceTest shows the elapsed count in a message box.
Namespace Teldelix
Public Class DebugHelp
    Private Shared CounterValue As Integer
    Private Shared PerformanceTestValue As Long

    Public Shared Sub WriteCounter()
        CounterValue += 1
    End Sub

    Public Shared Sub StartPerformanceTest()
        PerformanceTestValue = Environment.TickCount
    End Sub

    Public Shared Sub StopPerformanceTest()
        MsgBox(Environment.TickCount - PerformanceTestValue)
    End Sub
End Class
End Namespace
