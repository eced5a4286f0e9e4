' Wraps a PropertyGrid as an IEditor. The caller passes objects in through SetSelectedObjects, and
' any edit in the grid or any call to RaiseValueChanged raises ValueChanged.
Imports System.ComponentModel.Design

Namespace Teldelix.ComponentModel
<System.ComponentModel.ToolboxItem(False)> _
Public Class DefaultListEditorControl : Inherits PropertyGrid : Implements IEditor
    Public Sub New(ByVal itemType As Type)
        ToolbarVisible = False
        ' NoSort lists properties in the order the type descriptor returns them, not
        ' alphabetically or by category.
        PropertySort = PropertySort.NoSort
    End Sub

    Public Sub SetSelectedObjects(ByVal objects() As Object) Implements IEditor.SetSelectedObjects
        SelectedObjects = objects
    End Sub

    Private Sub DefaultListEditor_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles Me.PropertyValueChanged
        RaiseEvent ValueChanged()
    End Sub

    Public Event ValueChanged() Implements IEditor.ValueChanged
    Public Sub RaiseValueChanged() Implements IEditor.RaiseValueChanged
        RaiseEvent ValueChanged()
    End Sub
End Class
End Namespace
