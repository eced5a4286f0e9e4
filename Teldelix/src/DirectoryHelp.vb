' Walks a directory tree. FindFiles collects full paths of files whose name with extension
' matches, and FileCallback passes each file path to a delegate. Both recurse only when asked and
' do nothing for a missing start directory.
Imports System.IO
Imports System.ComponentModel

Namespace Teldelix
Public Class DirectoryHelp
    Public Shared Function FindFiles(ByVal startDir As String, ByVal filename As String, ByVal mode As StringComparison, ByVal subdirs As Boolean) As List(Of String)
        Dim filePaths As New List(Of String)
        AddFiles(startDir, filename, filePaths, mode, subdirs)
        Return filePaths
    End Function

    Private Shared Sub AddFiles(ByVal startDir As String, ByVal filename As String, ByVal filePaths As List(Of String), ByVal mode As StringComparison, ByVal subdirs As Boolean)
        If Directory.Exists(startDir) Then
            Dim di As New DirectoryInfo(startDir)
            Dim file As FileSystemInfo

            For Each file In di.GetFileSystemInfos()
                If TypeOf file Is FileInfo Then
                    ' mode sets case rules: for example, OrdinalIgnoreCase lets "a.TXT" match
                    ' "A.txt".
                    If String.Compare(Filepath.GetNameWithExt(file.FullName), filename, mode) = 0 Then
                        filePaths.Add(file.FullName)
                    End If
                Else
                    If subdirs Then AddFiles(file.FullName, filename, filePaths, mode, subdirs)
                End If
            Next
        End If
    End Sub

    Public Shared Sub FileCallback(ByVal startDir As String, ByVal d As ParamDelegate(Of String), ByVal cancel As CancelEventArgs, ByVal subDirs As Boolean)
        If Directory.Exists(startDir) Then
            Dim di As New DirectoryInfo(startDir)
            Dim file As FileSystemInfo
            For Each file In di.GetFileSystemInfos()
                ' Errors from the delegate, or from a subdirectory that cannot be listed, are
                ' swallowed per entry and the walk continues. Only a failure to list startDir
                ' itself escapes.
                Try
                    ' Every recursion level shares one CancelEventArgs, so setting Cancel stops
                    ' the whole walk.
                    If cancel.Cancel Then Exit For
                    If TypeOf file Is FileInfo Then
                        d.Invoke(file.FullName)
                    Else
                        If subDirs Then FileCallback(file.FullName, d, cancel, subDirs)
                    End If

                Catch ex As Exception
                End Try
            Next
        End If

    End Sub
End Class
End Namespace
