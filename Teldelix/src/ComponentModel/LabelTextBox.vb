' Pairs a label with a text box. Text reads and writes the label caption, Value reads and writes
' the text box, and only user edits in the text box raise ValueChanged.
Namespace Teldelix.ComponentModel
<System.ComponentModel.ToolboxItem(False)> _
Partial Public Class LabelTextBox
    Implements IEditorControl

    ''' <summary>
    ''' True while the Value setter writes the text box, so TextBox_TextChanged can skip code-made
    ''' changes.
    ''' </summary>
    Private Block As Boolean

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Public Property Value() As Object Implements IEditorControl.Value
        Get
            Return TextBox.Text
        End Get
        Set(ByVal value As Object)
            Block = True
            ' Value must be a String or Nothing, because any other type makes DirectCast throw
            ' InvalidCastException.
            TextBox.Text = DirectCast(value, String)
            Block = False
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal value As String)
            Label.Text = value
        End Set
    End Property

    Private Sub TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox.TextChanged
        If Block = False Then
            RaiseEvent ValueChanged()
        End If
    End Sub

    Public Event ValueChanged() Implements IEditorControl.ValueChanged

    Public Shadows Property Height() As Integer
        Get
            Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            ' Setting a height makes the text box multiline, with Enter and Tab typed into the
            ' text. Because the property is Shadows, this happens only through a LabelTextBox
            ' reference.
            TextBox.Multiline = True
            TextBox.AcceptsReturn = True
            TextBox.AcceptsTab = True
            MyBase.Height() = value
        End Set
    End Property
End Class
End Namespace
