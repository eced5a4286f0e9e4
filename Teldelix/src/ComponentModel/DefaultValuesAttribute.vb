Namespace Teldelix.ComponentModel
''' <summary>
''' A comma-separated "Name=Value" list that PropertyControl applies to the control it creates for
''' the property, in place of the definition's list.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class DefaultValuesAttribute
    Inherits Attribute

    Private DefaultValuesValue As String

    Public Sub New(ByVal defaultValues As String)
        DefaultValuesValue = defaultValues
    End Sub

    Public ReadOnly Property DefaultValues() As String
        Get
            Return DefaultValuesValue
        End Get
    End Property
End Class
End Namespace
