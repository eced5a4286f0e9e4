Namespace Teldelix.UI
Public Enum MsgIcon
    [Error] = MessageBoxIcon.Error
End Enum

''' <summary>
''' Message boxes with the product name as caption.
''' </summary>
Public Class Msg
    Public Shared Function Show(ByVal text As String, ByVal icon As MsgIcon, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK) As DialogResult
        Return MessageBox.Show(text, Application.ProductName, buttons, CType(icon, MessageBoxIcon))
    End Function
End Class
End Namespace
