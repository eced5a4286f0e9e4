' Moves, copies and deletes files without letting exceptions out. On failure each method shows the
' paths with Retry and Cancel buttons and tries once more on Retry. A second failure shows a short
' error and the method gives up. Callers get no result, so they cannot tell whether it worked.
Imports System.IO

Namespace Teldelix
Public Class FileHelp
    Public Shared Sub Move(ByVal src As String, ByVal dest As String)
        Try
            File.Move(src, dest)
        Catch ex As Exception
            If UI.Msg.Show("Failed to move file from:" & vbCrLf & vbCrLf & src & vbCrLf & vbCrLf & "to:" & vbCrLf & vbCrLf & dest, UI.MsgIcon.Error, MessageBoxButtons.RetryCancel) = DialogResult.Retry Then
                Try
                    File.Move(src, dest)
                Catch retryEx As Exception
                    UI.Msg.Show("Failed to move file.", UI.MsgIcon.Error)
                End Try
            End If
        End Try
    End Sub

    Public Shared Sub Copy(ByVal src As String, ByVal dest As String)
        Try
            ' True overwrites an existing dest, while File.Move above fails if dest already
            ' exists.
            File.Copy(src, dest, True)
        Catch ex As Exception
            If UI.Msg.Show("Failed to copy file from:" & vbCrLf & vbCrLf & src & vbCrLf & vbCrLf & "to:" & vbCrLf & vbCrLf & dest, UI.MsgIcon.Error, MessageBoxButtons.RetryCancel) = DialogResult.Retry Then
                Try
                    File.Copy(src, dest, True)
                Catch retryEx As Exception
                    UI.Msg.Show("Failed to copy file.", UI.MsgIcon.Error)
                End Try
            End If
        End Try
    End Sub

    Public Shared Sub Delete(ByVal path As String)
        Try
            ' File.Delete does not throw for a missing file, so the prompt appears for other
            ' errors such as a locked file.
            File.Delete(path)
        Catch ex As Exception
            If UI.Msg.Show("Failed to delete the file:" & vbCrLf & vbCrLf & path, UI.MsgIcon.Error, MessageBoxButtons.RetryCancel) = DialogResult.Retry Then
                Try
                    File.Delete(path)
                Catch retryEx As Exception
                    UI.Msg.Show("Failed to delete file.", UI.MsgIcon.Error)
                End Try
            End If
        End Try
    End Sub
End Class
End Namespace
