Imports System.ComponentModel
Imports Teldelix.ComponentModel
Imports Teldelix.UI

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace Teldelix.Tests
''' <summary>
''' Serializable because ListEditor copies the list through ObjectHelp.GetCopy, which serializes it.
''' </summary>
<Serializable()> _
Public Class Person
    ''' <summary>
    ''' The first test expects an item added with the form's Add button to show this name.
    ''' </summary>
    Private NameValue As String = "new"
    Private ActiveValue As Boolean
    Private AgeValue As Integer

    Public Property Name() As String
        Get
            Return NameValue
        End Get
        Set(ByVal value As String)
            NameValue = value
        End Set
    End Property

    ''' <summary>
    ''' The PropertyControl test expects this list to give the check box MiddleRight alignment and
    ''' to leave FlatStyle at Standard.
    ''' </summary>
    <DefaultValues("CheckAlign=MiddleRight")> _
    Public Property Active() As Boolean
        Get
            Return ActiveValue
        End Get
        Set(ByVal value As Boolean)
            ActiveValue = value
        End Set
    End Property

    ''' <summary>
    ''' The PropertyControl test expects no control for this Integer property.
    ''' </summary>
    Public Property Age() As Integer
        Get
            Return AgeValue
        End Get
        Set(ByVal value As Integer)
            AgeValue = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return NameValue
    End Function
End Class

Public Class EditorTests
    ''' <summary>
    ''' Runs the action on the first open form of type T once the modal loop shows it.
    ''' </summary>
    Public Shared Sub WhenShown(Of T As Form)(ByVal action As Action(Of T))
        ' ShowDialog blocks the caller, so the action is scheduled before that call. This timer
        ' ticks on the UI thread inside the dialog's message loop, every 50 ms, until the form is
        ' visible.
        Dim timer As New Timer
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   Dim form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If form IsNot Nothing AndAlso form.Visible Then
                                       ' The timer is stopped before the action runs, so no
                                       ' further tick runs the action again while it drives or
                                       ' closes the form.
                                       timer.Stop()
                                       action(form)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        ' Searches all descendants by Name and takes the first match. A missing name throws
        ' because the returned array is empty.
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function NewPeople() As List(Of Person)
        Dim people As New List(Of Person)
        people.Add(New Person With {.Name = "Ann"})
        people.Add(New Person With {.Name = "Bob"})
        Return people
    End Function

    <Fact()> _
    Public Sub ListEditorOkRefillsTheCallersListWithTheEditedItems()
        Dim people As List(Of Person) = NewPeople()
        Dim title As String = Nothing
        ' The form holds copies, so renaming item 0 leaves people(0) alone. The constructor
        ' selected index 0, and ClearSelected keeps Remove from taking that item along with index
        ' 1.
        WhenShown(Of ListEditorForm)(Sub(form)
                                         title = form.Text
                                         Dim lb As ListBox = Find(Of ListBox)(form, "lb")
                                         CType(lb.Items(0), Person).Name = "Anne"
                                         lb.ClearSelected()
                                         lb.SelectedIndex = 1
                                         Find(Of Button)(form, "bRemove").PerformClick()
                                         Find(Of Button)(form, "bAdd").PerformClick()
                                         Find(Of Button)(form, "bOK").PerformClick()
                                     End Sub)
        ' Blocks in ShowDialog until the WhenShown action presses OK.
        Dim result As Object = New ListEditor().EditValue(people, GetType(Person), "People")

        ' On OK the same list instance is cleared and refilled.
        Assert.Same(people, result)
        Assert.Equal("People", title)
        ' Anne is the renamed copy of Ann, Bob was removed, and the added Person keeps its default
        ' name.
        Assert.Equal(New String() {"Anne", "new"}, people.Select(Function(p) p.Name).ToArray())
    End Sub

    <Fact()> _
    Public Sub ListEditorCancelLeavesTheListAsItWas()
        Dim people As List(Of Person) = NewPeople()
        Dim ann As Person = people(0)
        WhenShown(Of ListEditorForm)(Sub(form)
                                         CType(Find(Of ListBox)(form, "lb").Items(0), Person).Name = "Anne"
                                         Find(Of Button)(form, "bAdd").PerformClick()
                                         Find(Of Button)(form, "bCancel").PerformClick()
                                     End Sub)
        ' Cancel discards the copy, together with its renamed item and its added one.
        Call New ListEditor().EditValue(people, GetType(Person), "People")

        Assert.Equal(2, people.Count)
        ' Same shows that the original object is still in place, not a copy.
        Assert.Same(ann, people(0))
        Assert.Equal("Ann", ann.Name)
    End Sub

    <Fact()> _
    Public Sub PropertyControlShowsTheFirstObjectAndWritesEditsToAll()
        Dim first As New Person With {.Name = "Ann", .Active = True}
        Dim second As New Person With {.Name = "Bob"}
        Dim control As New PropertyControl(GetType(Person))
        control.Width = 200
        Dim changes As Integer = 0
        AddHandler control.ValueChanged, Sub() changes += 1
        ' With two objects, the controls are expected to show the first one's values, and edits
        ' are expected to go to both.
        control.SetSelectedObjects(New Object() {first, second})

        Dim nameBox As LabelTextBox = CType(control.Controls(0), LabelTextBox)
        Dim activeBox As PropertyCheckBox = CType(control.Controls(1), PropertyCheckBox)
        ' Age is an Integer, a type with no definition, so it has no control.
        Assert.Equal(2, control.Controls.Count)
        Assert.Equal("Ann", nameBox.Value)
        Assert.Equal("Name", nameBox.Text)
        Assert.True(CBool(activeBox.Value))
        ' Filling the controls from the first object is expected to count as no change.
        Assert.Equal(0, changes)
        ' The check box is expected one row below the text box, with a 5 pixel gap.
        Assert.Equal(nameBox.Height + 5, activeBox.Top)
        ' The attribute's list replaces the definition's "FlatStyle=System".
        Assert.Equal(ContentAlignment.MiddleRight, activeBox.CheckAlign)
        Assert.Equal(FlatStyle.Standard, activeBox.FlatStyle)

        ' The inner TextBox is named "TextBox". Changing its text is expected to count as a user
        ' edit and to be written to both people.
        Find(Of TextBox)(nameBox, "TextBox").Text = "Cy"
        Assert.Equal(1, changes)
        Assert.Equal("Cy", first.Name)
        Assert.Equal("Cy", second.Name)
        ' Checked is set directly, not through Value, so PropertyCheckBox's Block is False.
        ' OnCheckedChanged then raises ValueChanged, which makes the second change.
        activeBox.Checked = False
        Assert.False(first.Active)
        Assert.Equal(2, changes)
    End Sub

    <Fact()> _
    Public Sub LabelTextBoxRaisesValueChangedForTypingOnly()
        Dim box As New LabelTextBox
        Dim changes As Integer = 0
        AddHandler box.ValueChanged, Sub() changes += 1
        ' Setting Value in code is expected to raise nothing. Only a change to the inner TextBox
        ' counts.
        box.Value = "set in code"
        Assert.Equal(0, changes)
        Find(Of TextBox)(box, "TextBox").Text = "typed"
        Assert.Equal(1, changes)
        Assert.Equal("typed", box.Value)

        Assert.False(Find(Of TextBox)(box, "TextBox").Multiline)
        ' Raising the height to 60 is expected to switch the inner TextBox to multiline and to
        ' keep the height.
        box.Height = 60
        Assert.True(Find(Of TextBox)(box, "TextBox").Multiline)
        Assert.Equal(60, box.Height)
    End Sub

    Private Class TestListEditorControl
        Inherits DefaultListEditorControl

        Public Sub New()
            MyBase.New(GetType(Person))
        End Sub

        ''' <summary>
        ''' Calls the protected OnPropertyValueChanged directly, with Nothing for both arguments, so
        ''' the test needs no user input.
        ''' </summary>
        Public Sub EditProperty()
            OnPropertyValueChanged(New PropertyValueChangedEventArgs(Nothing, Nothing))
        End Sub
    End Class

    <Fact()> _
    Public Sub DefaultListEditorControlRaisesValueChangedOnAnEdit()
        Dim editor As New TestListEditorControl
        Dim changes As Integer = 0
        ' The handler is attached through IEditor, because the test checks that interface's
        ' ValueChanged.
        AddHandler CType(editor, IEditor).ValueChanged, Sub() changes += 1
        CType(editor, IEditor).SetSelectedObjects(New Object() {New Person})
        Assert.Single(editor.SelectedObjects)
        editor.EditProperty()
        Assert.Equal(1, changes)
    End Sub

    <Fact()> _
    Public Sub ListViewControlMovesRemovesAndRaisesItsEvents()
        Using form As New Form
            Dim control As New ListViewControl
            form.Controls.Add(control)
            For Each text As String In New String() {"b", "c", "a"}
                control.lv.Items.Add(text)
            Next
            ' Once the form is shown, the test expects the first row selected, Up disabled and
            ' Down enabled.
            form.Show()
            Dim up As Button = Find(Of Button)(control, "bUp")
            Dim down As Button = Find(Of Button)(control, "bDown")
            Assert.True(control.lv.Items(0).Selected)
            Assert.False(up.Enabled)
            Assert.True(down.Enabled)
            Assert.True(control.lv.Editable)

            ' Row 2 is selected and UpdateControls refreshes the buttons. Down is then expected to
            ' be off, since the selection reaches the last row.
            control.lv.Items(2).Selected = True
            control.UpdateControls()
            Assert.False(down.Enabled)
            ' Only "a" moves, so the selection is expected to hold that row alone: b c a becomes b
            ' a c, and Down turns it back into b c a.
            up.PerformClick()
            Assert.Equal("b a c", String.Join(" ", control.lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))
            Assert.True(control.lv.Items(1).Selected)
            Assert.True(down.Enabled)
            down.PerformClick()
            Assert.Equal("b c a", String.Join(" ", control.lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))

            Dim added As Integer = 0, edited As Integer = 0
            ' The Add handler appends "d". Each click is expected to raise its event exactly once.
            AddHandler control.ButtonClickAdd, Sub()
                                                   added += 1
                                                   control.lv.Items.Add("d")
                                               End Sub
            AddHandler control.ButtonClickEdit, Sub() edited += 1
            Find(Of Button)(control, "bAdd").PerformClick()
            Find(Of Button)(control, "bEdit").PerformClick()
            Assert.Equal(1, added)
            Assert.Equal(1, edited)

            ' Remove is expected to take "a", the row Down left selected. Remove and Edit are then
            ' expected to be disabled.
            Find(Of Button)(control, "bRemove").PerformClick()
            Assert.Equal("b c d", String.Join(" ", control.lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))
            Assert.False(Find(Of Button)(control, "bRemove").Enabled)
            Assert.False(Find(Of Button)(control, "bEdit").Enabled)
            Assert.NotNull(Find(Of Button)(control, "bAdd").Image)

            control.lv.Items.Add("a")
            control.ShowUpDown = False
            Assert.False(up.Visible)
            ' The "a" added last is expected first once Up and Down are hidden, so the rows are
            ' expected in sorted order.
            Assert.Equal("a b c d", String.Join(" ", control.lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))
        End Using
    End Sub

    <Fact()> _
    Public Sub ScintillaKeepsTextAndReadOnlyInFallbackMode()
        Dim editor As New Scintilla
        editor.Text = "line one"
        editor.ReadOnly = True
        Assert.Equal("line one", editor.Text)
        ' Length 8 is the character count of "line one".
        Assert.Equal(8, editor.Length)
        Assert.True(editor.ReadOnly)
        ' The editor was never shown, so it cannot hold the focus.
        Assert.False(editor.Focused)
    End Sub

    <Fact()> _
    Public Sub ScintillaTakesTheFocusInFallbackModeAndItsFormStaysOpen()
        Dim form As New Form
        Dim editor As New Scintilla
        form.Controls.Add(editor)
        Dim stayedOpen As Boolean = False, gotFocus As Boolean = False
        Dim timer As New Timer
        timer.Interval = 200
        AddHandler editor.GotFocus, Sub() gotFocus = True
        ' Focus is requested once the form is shown, when the editor can take it.
        AddHandler form.Shown, Sub() editor.Focus()
        ' After 200 ms the tick records whether the form is still open and then closes it, which
        ' ends Application.Run below.
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   stayedOpen = form.Visible
                                   form.Close()
                               End Sub
        timer.Start()
        Application.Run(form)
        Assert.True(stayedOpen)
        Assert.True(gotFocus)
    End Sub
End Class
End Namespace
