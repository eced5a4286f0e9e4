' Bundles a ListViewItem with a Point so the pair can be passed as one object, and both values can
' still be replaced after construction.
Option Strict On
Option Explicit On

Namespace Teldelix.UI
Public Class ListViewArgs

    Private PositionValue As Point
    Private ItemValue As ListViewItem

    ''' <summary>
    ''' Assigns through the properties rather than the fields, so any setter logic also runs here; a
    ''' null item is stored as given.
    ''' </summary>
    Public Sub New(ByVal item As ListViewItem, ByVal position As Point)
        Me.Item = item
        Me.Position = position
    End Sub

    Public Property Position As Point
        Get
            Return PositionValue
        End Get
        Set(ByVal value As Point)
            PositionValue = value
        End Set
    End Property

    Public Property Item As ListViewItem
        Get
            Return ItemValue
        End Get
        Set(ByVal value As ListViewItem)
            ItemValue = value
        End Set
    End Property

End Class
End Namespace
