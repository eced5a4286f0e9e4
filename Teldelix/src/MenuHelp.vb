' Checks one menu item and clears every sibling, like a radio group.
Imports System.Windows.Forms

Namespace Teldelix
Public Class MenuHelp
    Public Shared Sub Check(ByVal mi As MenuItem)
        Dim item As MenuItem
        For Each item In mi.Parent.MenuItems
            item.Checked = False
        Next
        mi.Checked = True
    End Sub
End Class
End Namespace
