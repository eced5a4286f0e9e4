' Reads and writes registry values under a root hive through RootKey, which opens the named subkey
' on each call and closes it before returning. The shared instances cover the current-user,
' local-machine and classes roots. The Application methods use "Software\" plus the product name
' as their key. SetAssociation and SetContextMenu register a shell verb named after the product
' that runs this executable on files with the given extension.
Namespace Teldelix
Public Class RegistryHelp
    Private Shared ApplicationKey As String = "Software\" & Application.ProductName

    Public Class RootKey
        Private RootRegistryKey As Microsoft.Win32.RegistryKey

        Public Sub New(ByVal rootKey As Microsoft.Win32.RegistryKey)
            RootRegistryKey = rootKey
        End Sub

        Public Function GetValue(ByVal key As String, ByVal name As String) As Object
            Dim result As Object = Nothing
            ' A missing subkey or a missing value gives Nothing rather than an error.
            Dim regkey As Microsoft.Win32.RegistryKey = RootRegistryKey.OpenSubKey(key)

            If regkey IsNot Nothing Then
                result = regkey.GetValue(name)
                regkey.Close()
            End If

            Return result
        End Function

        Public Function GetString(ByVal key As String, ByVal name As String) As String
            ' Throws InvalidCastException when the value is not a string, such as a DWORD.
            Return DirectCast(GetValue(key, name), String)
        End Function

        Public Sub SetValue(ByVal key As String, ByVal name As String, ByVal value As Object)
            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = RootRegistryKey.OpenSubKey(key, True)
            ' The key is opened writable first. If it does not exist, CreateSubKey creates it
            ' along with any missing parent keys.
            If regkey Is Nothing Then regkey = RootRegistryKey.CreateSubKey(key)
            regkey.SetValue(name, value)
            regkey.Close()
        End Sub

        Public Sub DeleteKey(ByVal key As String)
            Dim regkey As Microsoft.Win32.RegistryKey = RootRegistryKey.OpenSubKey(key)

            If regkey IsNot Nothing Then
                ' DeleteSubKey fails on a key that has subkeys, so those keys go through
                ' DeleteSubKeyTree.
                If regkey.SubKeyCount = 0 Then
                    RootRegistryKey.DeleteSubKey(key)
                Else
                    RootRegistryKey.DeleteSubKeyTree(key)
                End If
                regkey.Close()
            End If
        End Sub

        Public Sub DeleteValue(ByVal key As String, ByVal name As String)
            Dim regkey As Microsoft.Win32.RegistryKey = RootRegistryKey.OpenSubKey(key, True)

            If regkey IsNot Nothing Then
                ' False means a missing value is ignored, and a missing key is skipped above.
                regkey.DeleteValue(name, False)
                regkey.Close()
            End If
        End Sub

        Public Sub SetApplicationValue(ByVal name As String, ByVal value As Object)
            SetValue(ApplicationKey, name, value)
        End Sub

        Public Function GetApplicationValue(ByVal name As String) As Object
            Return GetValue(ApplicationKey, name)
        End Function

        Public Function GetApplicationString(ByVal name As String) As String
            Return GetString(ApplicationKey, name)
        End Function
    End Class

    Public Shared CurrentUser As New RootKey(Microsoft.Win32.Registry.CurrentUser)
    Public Shared LocalMachine As New RootKey(Microsoft.Win32.Registry.LocalMachine)
    Public Shared ClassesRoot As New RootKey(Microsoft.Win32.Registry.ClassesRoot)

    Public Shared Sub SetAssociation(ByVal extNoDot As String)
        Dim key As String
        ' The extension key's default value names the file type whose shell verbs apply. For "abc"
        ' with none set, ".abc" gets the default "abcfile".
        key = ClassesRoot.GetString("." & extNoDot, "")

        If key Is Nothing OrElse key = "" Then
            Dim extKey As Microsoft.Win32.RegistryKey
            extKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("." & extNoDot)
            extKey.SetValue("", extNoDot & "file")
            extKey.Close()
            key = extNoDot & "file"
        End If

        Dim appKey As Microsoft.Win32.RegistryKey
        appKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(key & "\shell\" & Application.ProductName & "\command")
        ' The command is the quoted executable path, then "%1", which the shell replaces with the
        ' file's path, then "%n".
        appKey.SetValue("", """" & Application.ExecutablePath & """ ""%1"" ""%n""")
        appKey.Close()

        Dim shellKey As Microsoft.Win32.RegistryKey
        shellKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(key & "\shell")
        ' Setting the shell key's default to this verb makes it the double-click action.
        ' SetContextMenu skips this step, so there the verb only appears in the menu.
        shellKey.SetValue("", Application.ProductName)
        shellKey.Close()

        ' Removes the file type's DefaultIcon key and the per-user Application value that Explorer
        ' keeps for the extension.
        ClassesRoot.DeleteKey(key & "\DefaultIcon")
        CurrentUser.DeleteValue("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\." & extNoDot, "Application")
    End Sub

    Public Shared Sub SetContextMenu(ByVal extNoDot As String)
        Dim key As String
        key = ClassesRoot.GetString("." & extNoDot, "")

        If key Is Nothing OrElse key = "" Then
            Dim extKey As Microsoft.Win32.RegistryKey
            extKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("." & extNoDot)
            extKey.SetValue("", extNoDot & "file")
            extKey.Close()
            key = extNoDot & "file"
        End If

        Dim appKey As Microsoft.Win32.RegistryKey
        appKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(key & "\shell\" & Application.ProductName & "\command")
        appKey.SetValue("", """" & Application.ExecutablePath & """ ""%1"" ""%n""")
        appKey.Close()
    End Sub

    Public Shared Sub DeleteAssociation(ByVal extension As String)
        Dim key As String = ClassesRoot.GetString("." & extension, "")
        ' Removes only this product's verb, leaving the extension and file type keys in place.
        ClassesRoot.DeleteKey(key & "\shell\" & Application.ProductName)
    End Sub
End Class
End Namespace
