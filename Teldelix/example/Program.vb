Imports Teldelix.ComponentModel
Imports Teldelix.UI

Namespace Teldelix.Example
''' <summary>
''' A list of tasks in a ListViewControl, a PropertyControl editing the selected one, and a button
''' that opens ListEditor on the whole list.
''' </summary>
Public Module Program
    ''' <summary>
    ''' Serializable because ListEditor edits a copy of the list made by ObjectHelp.GetCopy with a
    ''' BinaryFormatter, which throws on a type without this attribute.
    ''' </summary>
    <Serializable()> _
    Public Class Task
        ''' <summary>
        ''' This is the title of every Task made by the Add handler below or by ListEditorForm's Add
        ''' button until it is edited.
        ''' </summary>
        Private TitleValue As String = "New task"
        Private DoneValue As Boolean

        Public Property Title() As String
            Get
                Return TitleValue
            End Get
            Set(ByVal value As String)
                TitleValue = value
            End Set
        End Property

        Public Property Done() As Boolean
            Get
                Return DoneValue
            End Get
            Set(ByVal value As Boolean)
                DoneValue = value
            End Set
        End Property

        ''' <summary>
        ''' FillList and the ValueChanged handler take row text from here, and ListEditorForm's list
        ''' box shows items by their ToString too.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return TitleValue
        End Function
    End Class

    ''' <summary>
    ''' FillList writes rows in the order of Tasks. The Edit list handler replaces this list with
    ''' one read back from the rows.
    ''' </summary>
    Private Tasks As New List(Of Task)
    Private List As New ListViewControl
    Private Editor As New PropertyControl(GetType(Task))

    <STAThread()> _
    Public Sub Main()
        Tasks.Add(New Task With {.Title = "Write report"})
        Tasks.Add(New Task With {.Title = "Send invoices", .Done = True})

        Dim form As New Form
        form.Text = "Teldelix example"
        form.ClientSize = New Size(640, 270)
        List.Location = New Point(8, 8)
        List.lv.Columns.Add("Task", 200)
        Editor.Location = New Point(400, 8)
        Editor.Width = 220
        Editor.Height = 200
        Dim editList As New Button
        editList.Text = "Edit list..."
        editList.Location = New Point(400, 230)
        editList.Width = 100
        form.Controls.AddRange(New Control() {List, Editor, editList})

        ' FillList appends rows in Tasks order, so the last row is the new task, and selecting it
        ' hands that task to Editor through SelectedIndexChanged.
        AddHandler List.ButtonClickAdd, Sub()
                                            Tasks.Add(New Task)
                                            FillList()
                                            List.lv.Items(List.lv.Items.Count - 1).Selected = True
                                        End Sub
        AddHandler List.lv.SelectedIndexChanged, Sub()
                                                     ' This guards an empty selection, which occurs when
                                                     ' rows are deselected or cleared, and Editor is then
                                                     ' left as it was. Only the first selected row is
                                                     ' edited.
                                                     If List.lv.SelectedItems.Count > 0 Then
                                                         Editor.SetSelectedObjects(New Object() {List.lv.SelectedItems(0).Tag})
                                                     End If
                                                 End Sub
        AddHandler Editor.ValueChanged, Sub()
                                            ' Editor has already written the edit to the task, so
                                            ' each selected row's text is read again from its Tag,
                                            ' which makes a changed title show.
                                            For Each item As ListViewItem In List.lv.SelectedItems
                                                item.Text = item.Tag.ToString()
                                            Next
                                        End Sub
        AddHandler editList.Click, Sub()
                                       ' Remove, Up and Down change the rows alone, so the list is taken from them first.
                                       Tasks = List.lv.Items.Cast(Of ListViewItem)().Select(Function(item) CType(item.Tag, Task)).ToList()
                                       Call New ListEditor().EditValue(Tasks, GetType(Task), "Tasks")
                                       ' After OK, Tasks holds the edited copies, not the objects
                                       ' the rows' Tags point to, so the rows are rebuilt from
                                       ' Tasks.
                                       FillList()
                                       ' The refilled rows hold the edited copies, so the editor is moved onto one of them.
                                       If List.lv.Items.Count > 0 Then List.lv.Items(0).Selected = True
                                   End Sub
        FillList()
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' Rebuilds every row from Tasks, so row i's Tag is Tasks(i). Clearing drops the selection,
    ''' which callers select again where they need it.
    ''' </summary>
    Private Sub FillList()
        List.lv.Items.Clear()
        For Each task As Task In Tasks
            List.lv.Items.Add(New ListViewItem(task.ToString()) With {.Tag = task})
        Next
    End Sub
End Module
End Namespace
