Namespace Teldelix.ComponentModel
''' <summary>
''' Tells ListEditor the type of the items of a list property and the title of its form.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class ListEditorPropertiesAttribute
    Inherits Attribute

    Private ItemTypeValue As Type
    Private TitleValue As String

    Public Sub New(ByVal itemType As Type, ByVal title As String)
        ItemTypeValue = itemType
        TitleValue = title
    End Sub

    Public Property ItemType() As Type
        Get
            Return ItemTypeValue
        End Get
        Set(ByVal value As Type)
            ItemTypeValue = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return TitleValue
        End Get
        Set(ByVal value As String)
            TitleValue = value
        End Set
    End Property
End Class
End Namespace
