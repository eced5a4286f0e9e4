Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32

Namespace Teldelix.Tests
Public Class HelperTests
    ''' <summary>
    ''' Gives each test its own empty directory under the temp path. The GUID in "N" form (32 hex
    ''' digits, no dashes) keeps runs from sharing files.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "teldelix-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact()> _
    Public Sub FileHelpCopiesMovesAndDeletes()
        Dim folder As String = NewFolder()
        Dim source As String = Path.Combine(folder, "a.txt")
        File.WriteAllText(source, "one")
        Dim copy As String = Path.Combine(folder, "b.txt")
        ' The target already exists with other text, so the assertion that follows shows Copy
        ' overwrites it rather than failing or keeping the old contents.
        File.WriteAllText(copy, "old")

        FileHelp.Copy(source, copy)
        Assert.Equal("one", File.ReadAllText(copy))
        Dim moved As String = Path.Combine(folder, "c.txt")
        FileHelp.Move(copy, moved)
        Assert.False(File.Exists(copy))
        Assert.Equal("one", File.ReadAllText(moved))
        FileHelp.Delete(moved)
        Assert.False(File.Exists(moved))
        ' A second Delete of a path that is already gone must not throw; the test passes only if
        ' it returns quietly.
        FileHelp.Delete(moved)
    End Sub

    <Fact()> _
    Public Sub DirectoryHelpFindsFilesAndStopsWhenCancelled()
        Dim folder As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.WriteAllText(Path.Combine(folder, "Notes.txt"), "")
        File.WriteAllText(Path.Combine(folder, "sub", "notes.txt"), "")
        File.WriteAllText(Path.Combine(folder, "sub", "other.txt"), "")

        ' With ordinal matching, only the lower-case sub\notes.txt fits, since Notes.txt differs
        ' in case; ignoring case finds both, giving 1 and then 2.
        Assert.Equal(1, DirectoryHelp.FindFiles(folder, "notes.txt", StringComparison.Ordinal, True).Count)
        Assert.Equal(2, DirectoryHelp.FindFiles(folder, "notes.txt", StringComparison.OrdinalIgnoreCase, True).Count)
        ' With the last argument False the search stays in the top folder, so only Notes.txt is
        ' found even with an upper-case pattern. Single also checks that exactly one full path
        ' comes back.
        Assert.Equal(Path.Combine(folder, "Notes.txt"), DirectoryHelp.FindFiles(folder, "NOTES.TXT", StringComparison.OrdinalIgnoreCase, False).Single())
        ' A folder that does not exist yields an empty result rather than an exception.
        Assert.Empty(DirectoryHelp.FindFiles(Path.Combine(folder, "missing"), "notes.txt", StringComparison.Ordinal, True))

        Dim found As New List(Of String)
        ' Recursing, the callback sees all three files: Notes.txt plus the two in sub.
        DirectoryHelp.FileCallback(folder, AddressOf found.Add, New CancelEventArgs(), True)
        Assert.Equal(3, found.Count)
        Dim cancel As New CancelEventArgs()
        Dim seen As Integer = 0
        ' The callback sets Cancel on the same CancelEventArgs that FileCallback received, so
        ' FileCallback must check it between files. seen staying at 1 shows it stops right after
        ' the first file.
        DirectoryHelp.FileCallback(folder, Sub(file)
                                               seen += 1
                                               cancel.Cancel = True
                                           End Sub, cancel, True)
        Assert.Equal(1, seen)
    End Sub

    <Fact()> _
    Public Sub ProcessWrapperParsesCommandLinesAndRunsCommands()
        Dim wrapper As New ProcessWrapper
        ' A quoted path keeps its embedded space, and the text after the closing quote becomes
        ' Arguments without the leading space.
        wrapper.CommandLine = """C:\My App\a.exe"" -x 1"
        Assert.Equal("C:\My App\a.exe", wrapper.File)
        Assert.Equal("-x 1", wrapper.Arguments)
        ' The two spaces after tool.exe collapse, so Arguments is "b c". Reading CommandLine back
        ' puts quotes around the file.
        wrapper.CommandLine = "tool.exe  b c"
        Assert.Equal("tool.exe", wrapper.File)
        Assert.Equal("b c", wrapper.Arguments)
        Assert.Equal("""tool.exe"" b c", wrapper.CommandLine)
        ' Setting Arguments doubles each backslash that stands before a quote: say \"hi\" is
        ' stored as say \\"hi\\".
        wrapper.Arguments = "say \""hi\"""
        Assert.Equal("say \\""hi\\""", wrapper.Arguments)

        Dim marker As String = Path.Combine(NewFolder(), "ran.txt")
        Dim run As New ProcessWrapper
        ' UseShellExecute is turned off on the wrapper's own Process before Start, so /bin/sh is
        ' run directly with these arguments.
        run.Process.StartInfo.UseShellExecute = False
        run.File = "/bin/sh"
        ' The marker path is wrapped in single quotes inside the -c script, so a temp path with
        ' spaces still works. Wait = True makes Start return only after the shell has written the
        ' file, which the read below needs.
        run.Arguments = "-c ""echo ran > '" & marker & "'"""
        run.Wait = True
        run.Start()
        Assert.Equal("ran", File.ReadAllText(marker).Trim())
    End Sub

    <Fact()> _
    Public Sub KillAndThrowMakesStartThrowAbortException()
        Dim wrapper As New ProcessWrapper
        wrapper.Process.StartInfo.UseShellExecute = False
        wrapper.File = "/bin/sleep"
        wrapper.Arguments = "30"
        wrapper.Wait = True
        ' A second thread calls KillAndThrow after half a second, while Start is blocked waiting
        ' on the 30-second sleep.
        Dim killer As New Thread(Sub()
                                     Thread.Sleep(500)
                                     wrapper.KillAndThrow()
                                 End Sub)
        killer.Start()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' Start must surface the kill as an AbortException on the calling thread. The 20-second
        ' limit below shows it did not wait for sleep to finish.
        Assert.Throws(Of AbortException)(Sub() wrapper.Start())
        Assert.True(watch.Elapsed.TotalSeconds < 20)
    End Sub

    <Fact()> _
    Public Sub ScriptingConvertsHtmlAndSharesTheClipboard()
        Dim scripting As New Scripting
        ' b becomes [b], &nbsp; a space, ul and li a [list] with [*], h1 [size=+2] on its own
        ' line, and &quot; a plain quote. The outer p tags vanish.
        Assert.Equal("[b]bold[/b] [list][*]one[/list]" & vbNewLine & "[size=+2]Title[/size]" & vbNewLine & """q""", _
                     scripting.GetVBBCode("<p><b>bold</b>&nbsp;<ul><li>one</li></ul><h1>Title</h1>&quot;q&quot;</p>"))
        ' A p tag carrying attributes is not matched, so it passes through unchanged.
        Assert.Equal("<p class=""x"">", scripting.GetVBBCode("<p class=""x"">"))

        ' Reading back through both Scripting and ClipboardHelp shows they share one clipboard.
        scripting.SetClipboard("clip text")
        Assert.Equal("clip text", scripting.GetClipboard())
        Assert.Equal("clip text", ClipboardHelp.GetText())
    End Sub

    <Fact()> _
    Public Sub RegistryHelpKeepsValuesAndDeletesKeys()
        ' A GUID-named key keeps runs apart. The paths below name subkeys, so SetValue must create
        ' Child along the way.
        Dim key As String = "Software\TeldelixTests\" & Guid.NewGuid().ToString("N")
        RegistryHelp.CurrentUser.SetValue(key & "\Child", "name", "value")
        Assert.Equal("value", RegistryHelp.CurrentUser.GetString(key & "\Child", "name"))
        ' Reading from a key that was never created gives Nothing instead of throwing.
        Assert.Null(RegistryHelp.CurrentUser.GetValue(key & "\Missing", "name"))
        RegistryHelp.CurrentUser.DeleteValue(key & "\Child", "name")
        Assert.Null(RegistryHelp.CurrentUser.GetValue(key & "\Child", "name"))

        ' DeleteKey removes the key together with its Child subkey; the second round shows it also
        ' works on a key that holds a value directly.
        RegistryHelp.CurrentUser.DeleteKey(key)
        Assert.Null(Registry.CurrentUser.OpenSubKey(key))
        RegistryHelp.CurrentUser.SetValue(key, "name", 1)
        RegistryHelp.CurrentUser.DeleteKey(key)
        Assert.Null(Registry.CurrentUser.OpenSubKey(key))

        ' The application-level calls take no key path; the helper picks the key itself and reads
        ' it back the same way.
        RegistryHelp.CurrentUser.SetApplicationValue("setting", "on")
        Assert.Equal("on", RegistryHelp.CurrentUser.GetApplicationString("setting"))
    End Sub

    <Fact()> _
    Public Sub SetAssociationRegistersTheProgramAsTheDefaultVerb()
        ' The extension is tdx plus eight hex digits, so no real file type is touched.
        Dim ext As String = "tdx" & Guid.NewGuid().ToString("N").Substring(0, 8)
        RegistryHelp.SetAssociation(ext)
        ' The extension key's default value names the class, which is the extension plus "file".
        Assert.Equal(ext & "file", RegistryHelp.ClassesRoot.GetString("." & ext, ""))
        ' The verb is the product name as the library sees it.
        Dim verb As String = RegistryHelp.ClassesRoot.GetString(ext & "file\shell", "")
        Assert.Equal("Teldelix", verb)
        ' The command quotes the executable path, then passes %1 and %n, each in quotes.
        Assert.Equal("""" & Application.ExecutablePath & """ ""%1"" ""%n""", _
                     RegistryHelp.ClassesRoot.GetString(ext & "file\shell\" & verb & "\command", ""))

        ' DeleteAssociation removes only the verb key, so the test deletes the extension and class
        ' keys itself.
        RegistryHelp.DeleteAssociation(ext)
        Assert.Null(Registry.ClassesRoot.OpenSubKey(ext & "file\shell\" & verb))
        RegistryHelp.ClassesRoot.DeleteKey("." & ext)
        RegistryHelp.ClassesRoot.DeleteKey(ext & "file")
    End Sub

    <Fact()> _
    Public Sub PathsAreJoinedAndTrimmed()
        Dim s As Char = PathBase.Separator
        ' AppendSeparator leaves an empty string empty and never doubles a separator already
        ' there.
        Assert.Equal("", PathBase.AppendSeparator(""))
        Assert.Equal("a" & s, PathBase.AppendSeparator("a"))
        Assert.Equal("a" & s, PathBase.AppendSeparator("a" & s))
        Assert.True(PathBase.IsValidFileSystemName("report 1.txt"))
        ' A colon or a control character such as a tab makes a name invalid, while a space and a
        ' dot do not.
        Assert.False(PathBase.IsValidFileSystemName("a:b"))
        Assert.False(PathBase.IsValidFileSystemName("a" & vbTab))
        Assert.Equal("C:\", DirPath.GetRoot("C:\Windows"))
        ' A relative path has no root, so GetRoot returns an empty string.
        Assert.Equal("", DirPath.GetRoot("relative\path"))
        ' TrimSeparator strips every trailing separator and turns Nothing into an empty string.
        Assert.Equal("a", DirPath.TrimSeparator("a" & s & s))
        Assert.Equal("", DirPath.TrimSeparator(Nothing))
        ' FixSeperator maps both backslash and slash to the platform separator.
        Assert.Equal("a" & s & "b" & s & "c", DirPath.FixSeperator("a\b/c"))
    End Sub

    <Fact()> _
    Public Sub NumbersAndListsFollowTheirRules()
        Assert.Equal(42, IntegerHelp.Parse("42"))
        ' Negative text is rejected: "-1" gives 0 when no default is passed. "" gives the given
        ' default of 7, and so does a number too large for Integer.
        Assert.Equal(0, IntegerHelp.Parse("-1"))
        Assert.Equal(7, IntegerHelp.Parse("", 7))
        Assert.Equal(7, IntegerHelp.Parse("12345678901", 7))
        Assert.False(IntegerHelp.IsInteger(Nothing))

        ' GetIntegerList steps from 1 by 3 and includes the end value when a step lands on it: 1,
        ' 4, 7, 10.
        Assert.Equal(New Object() {1, 4, 7, 10}, ListHelp.GetIntegerList(1, 10, 3).ToArray())
        ' The values compare equal to the one-decimal literals, so repeated 0.1 steps leave no
        ' drift such as 0.30000000000000004, and the end value 0.7 is included.
        Assert.Equal(New Object() {0.0, 0.1, 0.2, 0.3, 0.4, 0.5, 0.6, 0.7}, ListHelp.GetDoubleList(0, 0.7, 0.1, 1).ToArray())
        Assert.Equal(0.1, CDbl(ListHelp.GetDoubleList(0.1, 0.7, 0.1, 1)(0)))
    End Sub

    <Fact()> _
    Public Sub XmlSerializerHelpRoundTrips()
        Dim file As String = Path.Combine(NewFolder(), "person.xml")
        ' Saving and then loading the same file shows both the string and the Boolean survive the
        ' XML round trip.
        XMLSerializerHelp.SaveXML(file, New Person With {.Name = "Ann", .Active = True})
        Dim loaded As Person = XMLSerializerHelp.LoadXML(Of Person)(file)
        Assert.Equal("Ann", loaded.Name)
        Assert.True(loaded.Active)
    End Sub

    <Fact()> _
    Public Sub MenuHelpChecksOneSibling()
        ' Item a starts checked, so Check on c must clear its siblings for only c to stay checked.
        Dim menu As New ContextMenu(New MenuItem() {New MenuItem("a"), New MenuItem("b"), New MenuItem("c")})
        menu.MenuItems(0).Checked = True
        MenuHelp.Check(menu.MenuItems(2))
        Assert.Equal(New Boolean() {False, False, True}, menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Checked).ToArray())
    End Sub

    <Fact()> _
    Public Sub EnvironmentHelpLeavesOutTheProgramPath()
        ' The first entry from GetCommandLineArgs is the program itself; the helper must return
        ' the rest in order.
        Assert.Equal(Environment.GetCommandLineArgs().Skip(1).ToArray(), EnvironmentHelp.GetCommandLineArguments().ToArray())
    End Sub
End Class
End Namespace
