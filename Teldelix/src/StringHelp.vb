Namespace Teldelix
Public Class StringHelp
    ''' <summary>
    ''' The text before the first separator; the whole text when there is none.
    ''' </summary>
    Public Shared Function GetLeft(ByVal text As String, ByVal separator As String) As String
        Dim index As Integer = text.IndexOf(separator)
        If index < 0 Then Return text
        Return text.Substring(0, index)
    End Function

    ''' <summary>
    ''' The text after the first separator; "" when there is none.
    ''' </summary>
    Public Shared Function GetRight(ByVal text As String, ByVal separator As String) As String
        Dim index As Integer = text.IndexOf(separator)
        If index < 0 Then Return ""
        Return text.Substring(index + separator.Length)
    End Function
End Class
End Namespace
