Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Teldelix
Public Class ObjectHelp
    ''' <summary>
    ''' A deep copy made by serialization, so the object and everything it holds must be
    ''' serializable.
    ''' </summary>
    Public Shared Function GetCopy(ByVal o As Object) As Object
        Dim formatter As New BinaryFormatter
        Using stream As New MemoryStream
            formatter.Serialize(stream, o)
            stream.Position = 0
            Return formatter.Deserialize(stream)
        End Using
    End Function
End Class
End Namespace
