Namespace Teldelix.ComponentModel
''' <summary>
''' An editor for the selected objects of a list. ValueChanged is raised after an edit has been
''' written to them.
''' </summary>
Public Interface IEditor
    Event ValueChanged()
    Sub SetSelectedObjects(ByVal objects() As Object)
    Sub RaiseValueChanged()
End Interface
End Namespace
