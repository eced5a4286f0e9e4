Namespace Teldelix.ComponentModel
''' <summary>
''' A control that edits one property value. ValueChanged is raised for the user's edits only.
''' </summary>
Public Interface IEditorControl
    Property Value() As Object
    Event ValueChanged()
End Interface
End Namespace
