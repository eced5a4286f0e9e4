' Returns the clipboard's text as a string, or an empty string when it holds no text.
Imports System.Windows.Forms

Namespace Teldelix
Public Class ClipboardHelp
    Public Shared Function GetText() As String
        Dim Text As Object = Clipboard.GetDataObject?.GetData(DataFormats.Text)
        If Text IsNot Nothing Then Return Text.ToString
        Return ""
    End Function
End Class
End Namespace
