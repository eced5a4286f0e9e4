Namespace Teldelix.ComponentModel
''' <summary>
''' The CheckBox PropertyControl creates for Boolean properties. Value is Checked.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class PropertyCheckBox
    Inherits CheckBox
    Implements IEditorControl

    ''' <summary>
    ''' Set while Value writes the box, so changes made in code raise no ValueChanged.
    ''' </summary>
    Private Block As Boolean

    Public Property Value() As Object Implements IEditorControl.Value
        Get
            Return Checked
        End Get
        Set(ByVal value As Object)
            Block = True
            Checked = CBool(value)
            Block = False
        End Set
    End Property

    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        MyBase.OnCheckedChanged(e)
        If Block = False Then
            RaiseEvent ValueChanged()
        End If
    End Sub

    Public Event ValueChanged() Implements IEditorControl.ValueChanged
End Class
End Namespace
