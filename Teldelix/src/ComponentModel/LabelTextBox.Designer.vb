Namespace Teldelix.ComponentModel
Partial Class LabelTextBox
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label As System.Windows.Forms.Label
    Friend WithEvents TextBox As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label = New System.Windows.Forms.Label()
        Me.TextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label
        '
        Me.Label.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label.Location = New System.Drawing.Point(0, 0)
        Me.Label.Name = "Label"
        Me.Label.Size = New System.Drawing.Size(200, 16)
        Me.Label.TabIndex = 0
        '
        'TextBox
        '
        Me.TextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBox.Location = New System.Drawing.Point(0, 16)
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Size = New System.Drawing.Size(200, 20)
        Me.TextBox.TabIndex = 1
        Me.TextBox.Text = ""
        '
        'LabelTextBox
        '
        Me.Controls.Add(Me.TextBox)
        Me.Controls.Add(Me.Label)
        Me.Name = "LabelTextBox"
        Me.Size = New System.Drawing.Size(200, 40)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
