' Edits a list in a modal ListEditorForm, either as a UITypeEditor from a property grid or through
' the two helper overloads. The item type and dialog title come from a
' ListEditorPropertiesAttribute on the context's property descriptor. The helpers wrap a
' descriptor in a minimal Context and pass it to the main EditValue. The form works on what
' ObjectHelp.GetCopy returns, and the passed list changes only on OK.
#Region " Imports "

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Design

#End Region

Namespace Teldelix.ComponentModel
Public Class ListEditor
    Inherits UITypeEditor

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' The context and its descriptor must be set and must carry ListEditorPropertiesAttribute.
        ' If the attribute is missing, this gives Nothing and reading attribute.ItemType below
        ' throws.
        Dim attribute As ListEditorPropertiesAttribute = CType(context.PropertyDescriptor.Attributes(GetType(ListEditorPropertiesAttribute)), ListEditorPropertiesAttribute)
        Dim dCopy As System.Collections.IList = CType(ObjectHelp.GetCopy(value), System.Collections.IList)

        Dim form As New ListEditorForm(dCopy, attribute.ItemType, attribute.Title)

        If form.ShowDialog() = DialogResult.OK Then
            ' On OK the passed list object is cleared and refilled with the form's items in order.
            ' The same instance is returned, so other references to it see the edit.
            Dim list As System.Collections.IList = CType(value, System.Collections.IList)
            list.Clear()
            For Each o As Object In form.lb.Items
                list.Add(o)
            Next
            form.Dispose()
            Return list
        Else
            form.Dispose()
            Return value
        End If
    End Function

    Public Overloads Function EditValue(ByVal list As System.Collections.IList, ByVal o As Object, ByVal propertyName As String) As Object
        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(o)(propertyName)
        ' The main EditValue never reads provider, so Nothing is enough here.
        Return EditValue(New Context(pd), Nothing, list)
    End Function

    Public Overloads Function EditValue(ByVal list As System.Collections.IList, ByVal itemType As System.Type, ByVal title As String) As Object
        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(New PropertyObject)("ListProperty")
        Dim attrib As ListEditorPropertiesAttribute = CType(pd.Attributes(GetType(ListEditorPropertiesAttribute)), ListEditorPropertiesAttribute)
        ' This writes into the descriptor's own attribute collection, which the main EditValue
        ' reads back through the Context. Both fields are set on every call.
        attrib.ItemType = itemType
        attrib.Title = title
        Return EditValue(New Context(pd), Nothing, list)
    End Function

    Public Class PropertyObject
        Private ListPropertyValue As System.Collections.IList
        ''' <summary>
        ''' Default item type Nothing and default title, which the third EditValue overload
        ''' overwrites before use.
        ''' </summary>
        <ListEditorProperties(Nothing, "Collection Editor")> _
        Public Property ListProperty() As System.Collections.IList
            Get
                Return ListPropertyValue
            End Get
            Set(ByVal Value As System.Collections.IList)
                ListPropertyValue = Value
            End Set
        End Property
    End Class

    Public Class Context
        Implements ITypeDescriptorContext

        Private PropDesc As PropertyDescriptor
        Public Sub New(ByVal pd As PropertyDescriptor)
            PropDesc = pd
        End Sub

        Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Get
                Return Nothing
            End Get
        End Property

        Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
        End Sub

        ''' <summary>
        ''' Returns False, the default for a Boolean function with no Return.
        ''' </summary>
        Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
        End Function

        Public ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
            Get
                Return PropDesc
            End Get
        End Property

        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            Return Nothing
        End Function
    End Class

End Class
End Namespace
