' Supplies common folder paths and small path helpers. Every CommonDirs property returns its
' folder through PathBase.AppendSeparator, so callers can append a file name directly. DirPath and
' Filepath add helpers for roots, trailing separators and file names on top of the shared
' Separator.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Namespace Teldelix
Public Class CommonDirs

    ''' <summary>
    ''' Writes the folder path into the StringBuilder. Callers ignore the return value, so a buffer
    ''' left unfilled gives an empty string after AppendSeparator.
    ''' </summary>
    Private Declare Auto Function SHGetFolderPath Lib "shfolder.dll" (ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal lpszPath As Global.System.Text.StringBuilder) As Integer
    Public Shared ReadOnly Property Startup() As String
        Get
            Return PathBase.AppendSeparator(Global.System.Windows.Forms.Application.StartupPath)
        End Get
    End Property

    Public Shared ReadOnly Property Temp() As String
        Get
            Return PathBase.AppendSeparator(Global.System.IO.Path.GetTempPath())
        End Get
    End Property

    Public Shared ReadOnly Property System() As String
        Get
            Return PathBase.AppendSeparator(Global.System.Environment.SystemDirectory)
        End Get
    End Property

    Public Shared ReadOnly Property Programs() As String
        Get
            Return PathBase.AppendSeparator( _
                Global.System.Environment.GetFolderPath( _
                Global.System.Environment.SpecialFolder.ProgramFiles))
        End Get
    End Property

    Public Shared ReadOnly Property AllAppData() As String
        Get
            Return PathBase.AppendSeparator( _
                Global.System.Environment.GetFolderPath( _
                Global.System.Environment.SpecialFolder.CommonApplicationData))
        End Get
    End Property

    Public Shared ReadOnly Property UserAppData() As String
        Get
            Return PathBase.AppendSeparator( _
                Global.System.Environment.GetFolderPath( _
                Global.System.Environment.SpecialFolder.ApplicationData))
        End Get
    End Property

    Public Shared ReadOnly Property UserDesktop() As String
        Get
            ' 260 characters is the MAX_PATH buffer size this API expects.
            Dim sb As New Global.System.Text.StringBuilder(260)
            SHGetFolderPath(IntPtr.Zero, &H10, IntPtr.Zero, 0, sb)
            Return PathBase.AppendSeparator(sb.ToString)
        End Get
    End Property

    Public Shared ReadOnly Property Windows() As String
        Get
            Dim sb As New Global.System.Text.StringBuilder(260)
            SHGetFolderPath(IntPtr.Zero, &H24, IntPtr.Zero, 0, sb)
            Return PathBase.AppendSeparator(sb.ToString)
        End Get
    End Property


End Class

Public Class PathBase

    Public Shared ReadOnly Property Separator() As Char
        Get
            Return Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>
    ''' Nothing or an empty path gives an empty string, not a bare separator. On Windows, C:\dir
    ''' becomes C:\dir\, and C:\dir\ is returned unchanged.
    ''' </summary>
    Public Shared Function AppendSeparator(ByVal path As String) As String
        If path Is Nothing OrElse path = "" Then Return ""
        If path.EndsWith(Separator) Then Return path
        Return path & Separator
    End Function

    ''' <summary>
    ''' Rejects the characters Windows forbids in file names and any control character below a
    ''' space. An empty name counts as valid.
    ''' </summary>
    Public Shared Function IsValidFileSystemName(ByVal name As String) As Boolean
        For Each c As Char In name
            Select Case c
                Case """"c, "*"c, "/"c, ":"c, "<"c, _
                    ">"c, "?"c, "\"c, "|"c
                    Return False
            End Select
            If c < " "c Then Return False
        Next
        Return True
    End Function

End Class

Public Class DirPath
    Inherits PathBase

    Public Shared Function GetRoot(ByVal path As String) As String
        ' Matches a drive-letter root at the start of the path, so C:\dir\a.txt gives C:\, while a
        ' relative or UNC path gives an empty string.
        Return Regex.Match(path, "^.:\\").Value
    End Function

    Public Shared Function TrimSeparator(ByVal path As String) As String
        ' In VB, comparing Nothing to "" is true, so both an empty path and Nothing return an
        ' empty string.
        If path = "" OrElse path Is Nothing Then
            Return ""
        Else
            ' A drive root keeps its separator, since C: alone means the drive's current folder.
            ' TrimEnd drops every trailing separator, so C:\dir\\ becomes C:\dir.
            If path.EndsWith(Separator) AndAlso _
                path.EndsWith(":\") = False Then
                Return path.TrimEnd(Separator)
            Else
                Return path
            End If
        End If
    End Function

    Public Shared Function FixSeperator(ByVal path As String) As String
        ' Converts both slash styles to the platform separator. On Windows, a/b becomes a\b.
        If path.Contains("\") AndAlso PathBase.Separator <> "\" Then
            path = path.Replace("\", PathBase.Separator)
        End If
        If path.Contains("/") AndAlso PathBase.Separator <> "/" Then
            path = path.Replace("/", PathBase.Separator)
        End If
        Return path
    End Function

End Class

Public Class Filepath
    Inherits PathBase

    ''' <summary>
    ''' The file name with its extension, such as "a.txt" for "C:\dir\a.txt".
    ''' </summary>
    Public Shared Function GetNameWithExt(ByVal path As String) As String
        Return IO.Path.GetFileName(path)
    End Function

End Class

End Namespace
