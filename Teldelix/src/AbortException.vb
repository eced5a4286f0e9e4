Namespace Teldelix
''' <summary>
''' Thrown by ProcessWrapper.Start when the process was ended with KillAndThrow.
''' </summary>
Public Class AbortException
    Inherits Exception

    Public Sub New()
        MyBase.New("The process was aborted.")
    End Sub
End Class
End Namespace
