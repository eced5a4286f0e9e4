Namespace Teldelix.UI
''' <summary>
''' An application message filter that hands every message to a callback. The message is
''' stopped when the callback sets cancel.
''' </summary>
Public Class MessageFiler
    Implements IMessageFilter

    Public Delegate Sub Callback(ByRef m As Message, ByRef cancel As Boolean)

    Private CallbackValue As Callback

    Public Sub New(ByVal callback As Callback)
        CallbackValue = callback
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim cancel As Boolean = False
        CallbackValue.Invoke(m, cancel)
        Return cancel
    End Function
End Class
End Namespace
