' Builds inclusive ranges of boxed numbers from start to end.
Namespace Teldelix
Public Class ListHelp
    Public Shared Function GetIntegerList(ByVal startValue As Integer, ByVal endValue As Integer, ByVal stepValue As Integer) As List(Of Object)
        Dim list As New List(Of Object)

        Dim i As Integer = startValue
        ' (1, 10, 3) gives 1, 4, 7, 10. stepValue must be positive for this loop to end.
        Do While i <= endValue
            list.Add(i)
            i += stepValue
        Loop

        Return list
    End Function

    Public Shared Function GetDoubleList(ByVal startValue As Single, ByVal endValue As Single, ByVal stepValue As Double, ByVal digits As Integer) As List(Of Object)
        Dim list As New List(Of Object)

        Dim d As Double = Math.Round(CDbl(startValue), digits)
        Do While d <= Math.Round(CDbl(endValue), digits)
            list.Add(d)
            d += stepValue
            ' Rounding stops drift from losing the end value: ten unrounded 0.1 steps from 0 reach
            ' 0.9999999999999999, but rounded to 1 digit they reach 1.
            d = Math.Round(d, digits)
        Loop

        Return list
    End Function
End Class
End Namespace
