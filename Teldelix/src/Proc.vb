' Wraps a System.Diagnostics.Process so a caller can set up and start a program through simple
' properties, and adds a small Scripting helper for text and clipboard work. File, Arguments and
' CommandLine all write into the shared Process.StartInfo and expand %VAR% environment references
' as they are set, so the values read back are already expanded. Start launches the process,
' applies Priority, optionally waits for exit, and throws AbortException if KillAndThrow was
' called. Scripting turns a few HTML tags into bracket markup and reads or writes the Windows
' Forms clipboard text.
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Teldelix.UI

Namespace Teldelix
Public Class ProcessWrapper

    Private ThrowException As Boolean
    ''' <summary>
    ''' Created at construction, so the StartInfo-backed properties work before any Process is
    ''' assigned. Assigning Process replaces the object they all write to.
    ''' </summary>
    Private ProcessValue As New Process
    Private WaitValue As Boolean
    Private PriorityValue As ProcessPriorityClass = _
        ProcessPriorityClass.Normal

    Public Property Process() As Process
        Set(ByVal value As Process)
            Me.ProcessValue = value
        End Set
        Get
            Return Me.ProcessValue
        End Get
    End Property

    Public Property Wait() As Boolean
        Set(ByVal value As Boolean)
            Me.WaitValue = value
        End Set
        Get
            Return Me.WaitValue
        End Get
    End Property

    ''' <summary>
    ''' Write-only. Passing false selects the normal window style rather than restoring an earlier
    ''' one.
    ''' </summary>
    Public WriteOnly Property Minimized() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                Me.Process.StartInfo.WindowStyle = _
                    ProcessWindowStyle.Minimized
            Else
                Me.Process.StartInfo.WindowStyle = _
                    ProcessWindowStyle.Normal
            End If
        End Set
    End Property

    Public Property Priority() As ProcessPriorityClass
        Set(ByVal value As ProcessPriorityClass)
            Me.PriorityValue = value
        End Set
        Get
            Return Me.PriorityValue
        End Get
    End Property

    Public Property Directory() As String
        Set(ByVal value As String)
            Me.Process.StartInfo.WorkingDirectory = value
        End Set
        Get
            Return Me.Process.StartInfo.WorkingDirectory
        End Get
    End Property

    Public Property File() As String
        Set(ByVal value As String)
            ' Expansion happens only when the value contains '%'. For example,
            ' %windir%\notepad.exe becomes a full path, while variables that are not defined are
            ' left as written.
            If value.Contains("%") Then
                Me.Process.StartInfo.FileName = _
                    System.Environment.ExpandEnvironmentVariables(value)
            Else
                Me.Process.StartInfo.FileName = value
            End If
        End Set
        Get
            Return Me.Process.StartInfo.FileName
        End Get
    End Property

    Public Property CommandLine() As String
        Get
            ' The file is always quoted, so setting CommandLine to what it returns gives back the
            ' same File and Arguments, even for paths with spaces.
            Return """" & Me.File & """ " & Me.Arguments
        End Get
        Set(ByVal value As String)
            Try
                ' The file is either a run of characters with no whitespace or quote, or the text
                ' inside the first pair of quotes. Spaces after it are skipped, and the rest, up
                ' to a form feed or carriage return, becomes the arguments. For example,
                ' "C:\Program Files\a.exe" -x -y gives the file C:\Program Files\a.exe and the
                ' args -x -y.
                Dim match As Match = Regex.Match(value, "((?<file>[^\s""]+)|""(?<file>.+?)"") *(?<args>[^\f\r]*)")
                Me.File = match.Groups("file").Value
                Me.Arguments = match.Groups("args").Value
            Catch
                Throw New Exception( _
                    "Failed to parse command line: " & value)
            End Try
        End Set
    End Property

    Public Property Arguments() As String
        Set(ByVal Value As String)
            Me.Process.StartInfo.Arguments = Value
            ' Doubles the backslash before each escaped quote, so a\"b is stored as a\\"b.
            ' Environment variables are expanded afterwards.
            If Process.StartInfo.Arguments.Contains("\""") Then
                Process.StartInfo.Arguments = _
                    Process.StartInfo.Arguments.Replace("\""", "\\""")
            End If
            If Process.StartInfo.Arguments.Contains("%") Then
                Process.StartInfo.Arguments = _
                    System.Environment.ExpandEnvironmentVariables( _
                    Process.StartInfo.Arguments)
            End If
        End Set
        Get
            Return Me.Process.StartInfo.Arguments
        End Get
    End Property

    ''' <summary>
    ''' Only sets the flag and kills the process, ignoring any error from Kill. Start throws once a
    ''' waited-for process ends. The flag is never cleared, so every later Start also throws after
    ''' launching.
    ''' </summary>
    Public Sub KillAndThrow()
        ThrowException = True
        Try
            Me.Process.Kill()
        Catch
        End Try
    End Sub

    Public Sub Start()
        Me.Process.Start()

        ' Priority is applied after Start because PriorityClass can only be set on a running
        ' process. Normal is skipped because it is the default.
        If Me.Priority <> ProcessPriorityClass.Normal Then
            Me.Process.PriorityClass = Me.Priority
        End If

        ' Without Wait, Start returns at once and leaves the Process open for the caller.
        If Me.Wait Then
            Me.Process.WaitForExit()
            Me.Process.Close()
        End If

        If ThrowException Then
            Throw New AbortException()
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return "File: " & Me.File & vbNewLine & _
            "Arguments: " & Me.Arguments
    End Function

    ''' <summary>
    ''' Opens a file, folder or program through the shell. Any failure is shown to the user through
    ''' Msg.Show with an error icon instead of being thrown.
    ''' </summary>
    Public Shared Sub Start(ByVal path As String)
        Try
            System.Diagnostics.Process.Start(path)
        Catch ex As Exception
            Msg.Show("Failed to start process.", MsgIcon.Error)
        End Try
    End Sub
End Class

Public Class Scripting

    ''' <summary>
    ''' The replacements are plain and case-sensitive: only lowercase tags without attributes are
    ''' converted, and any other tag passes through unchanged. For example,
    ''' &lt;h1&gt;Title&lt;/h1&gt; becomes a new line, then [size=+2]Title[/size], then another new
    ''' line.
    ''' </summary>
    Public Function GetVBBCode(ByVal htmlcode As String) As String
        htmlcode = htmlcode.Replace("<p>", "")
        htmlcode = htmlcode.Replace("</p>", "")
        htmlcode = htmlcode.Replace("<ul>", "[list]")
        htmlcode = htmlcode.Replace("</ul>", "[/list]")
        htmlcode = htmlcode.Replace("<li>", "[*]")
        htmlcode = htmlcode.Replace("</li>", "")
        htmlcode = htmlcode.Replace("<b>", "[b]")
        htmlcode = htmlcode.Replace("</b>", "[/b]")
        htmlcode = htmlcode.Replace("<strong>", "[b]")
        htmlcode = htmlcode.Replace("</strong>", "[/b]")
        htmlcode = htmlcode.Replace("&quot;", """")
        htmlcode = htmlcode.Replace("&nbsp;", " ")
        htmlcode = htmlcode.Replace("<h1>", vbNewLine & "[size=+2]")
        htmlcode = htmlcode.Replace("</h1>", "[/size]" & vbNewLine)
        htmlcode = htmlcode.Replace("<h2>", vbNewLine & "[size=+1]")
        htmlcode = htmlcode.Replace("</h2>", "[/size]" & vbNewLine)
        Return htmlcode
    End Function

    ''' <summary>
    ''' Windows Forms clipboard calls must run on an STA thread.
    ''' </summary>
    Public Function GetClipboard() As String
        Return System.Windows.Forms.Clipboard.GetText()
    End Function

    Public Sub SetClipboard(ByVal value As String)
        System.Windows.Forms.Clipboard.SetText(value)
    End Sub

End Class

End Namespace
