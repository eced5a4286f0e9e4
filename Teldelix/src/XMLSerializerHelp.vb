' Saves an object as indented UTF-8 XML by its runtime type and loads a file back as T. The
' reader's XmlResolver is cleared so external DTDs and entities are not fetched.
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace Teldelix
Public Class XMLSerializerHelp
    Public Shared Sub SaveXML(ByVal path As String, ByVal obj As Object)
        Dim serializer As New XmlSerializer(obj.GetType())

        Using writer As New XmlTextWriter(path, Encoding.UTF8)
            writer.Formatting = Formatting.Indented
            serializer.Serialize(writer, obj)
        End Using
    End Sub

    Public Shared Function LoadXML(Of T)(ByVal path As String) As T
        Dim serializer As New XmlSerializer(GetType(T))

        Using reader As New XmlTextReader(path)
            reader.XmlResolver = Nothing
            Return CType(serializer.Deserialize(reader), T)
        End Using
    End Function
End Class
End Namespace
