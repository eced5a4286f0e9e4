Namespace Teldelix
Public Class IntegerHelp
    Public Shared Function Parse(ByVal value As String) As Integer
        Return Parse(value, 0)
    End Function

    Public Shared Function Parse(ByVal value As String, ByVal defaultValue As Integer) As Integer
        If IsInteger(value) Then
            Return Convert.ToInt32(value)
        Else
            Return defaultValue
        End If
    End Function

    Public Shared Function IsInteger(ByVal value As String) As Boolean
        If value = "" OrElse value Is Nothing Then Return False

        For Each C As Char In value
            ' Only digits pass, so signs and spaces give the default. Digit strings beyond Integer
            ' range pass this check and make Convert.ToInt32 throw.
            If Char.IsDigit(C) = False Then Return False
        Next

        Return True
    End Function
End Class
End Namespace
