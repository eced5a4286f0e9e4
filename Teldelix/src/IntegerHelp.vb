Namespace Teldelix
Public Class IntegerHelp
    Public Shared Function Parse(ByVal value As String) As Integer
        Return Parse(value, 0)
    End Function

    Public Shared Function Parse(ByVal value As String, ByVal defaultValue As Integer) As Integer
        Dim result As Integer
        If IsInteger(value) AndAlso Integer.TryParse(value, result) Then
            Return result
        Else
            Return defaultValue
        End If
    End Function

    Public Shared Function IsInteger(ByVal value As String) As Boolean
        If value = "" OrElse value Is Nothing Then Return False

        For Each C As Char In value
            ' Only digits pass, so signs and spaces give the default. Digit strings beyond Integer
            ' range pass this check, and Parse gives the default for them.
            If Char.IsDigit(C) = False Then Return False
        Next

        Return True
    End Function
End Class
End Namespace
