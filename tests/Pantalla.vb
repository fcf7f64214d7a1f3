Imports System.IO
Imports System.Reflection
Imports DevExpress.XtraEditors
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The screen as the start opens it, on a database of its own in a temporary folder. Every window
''' that the screen opens modally is answered by the next answer queued, else closed; the text of
''' each message box is kept in Messages.
''' </summary>
Friend Class Pantalla
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of Action(Of Form))
    Private ReadOnly Started As String = Environment.CurrentDirectory
    Public Form As xINC100010
    Private WithEvents Watch As New Timer With {.Interval = 50, .Enabled = True}

    Public Sub New(Optional sql As String = Nothing)
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        If sql IsNot Nothing Then InvertNominaCore.DataAccess.Consulta(sql)
    End Sub

    Public Function Open() As xINC100010
        Form = New xINC100010
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    Private Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
        Dim modal = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If modal Is Nothing Then Return
        Dim text = modal.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(modal)))
        If text Is Nothing AndAlso Answers.Count > 0 Then Answers.Dequeue()(modal) Else modal.Close()
    End Sub

    ''' <summary>Picks an item of the list, as the user does.</summary>
    Public Shared Sub Pick(edit As ComboBoxEdit, item As String)
        Dim combo = edit.Controls.OfType(Of ComboBox)().Single()
        combo.SelectedIndex = combo.FindStringExact(item)
    End Sub

    ''' <summary>Double-clicks the field of the editor.</summary>
    Public Shared Sub DoubleClick(edit As ButtonEdit)
        Raise(edit.Controls.OfType(Of TextBox)().Single(), "OnDoubleClick")
    End Sub

    Private Shared Sub Raise(control As Control, method As String)
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Presses the editor button ("..." or the Clear button).</summary>
    Public Shared Sub Press(edit As ButtonEdit)
        edit.Controls.OfType(Of Button)().Single().PerformClick()
    End Sub

    ''' <summary>Chooses a row of the project search dialog and presses OK; returns how many rows it lists.</summary>
    Public Shared Function Choose(dialog As Form, row As Integer) As Integer
        Dim grid = dialog.Controls.OfType(Of DataGridView)().Single()
        grid.CurrentCell = grid.Rows(row).Cells(0)
        dialog.AcceptButton.PerformClick()
        Return grid.Rows.Count
    End Function

    Public Shared Function Controles(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controles(c)))
    End Function

    ''' <summary>The buttons of the ribbon and the panes of the status bar.</summary>
    Public Function Barras() As IEnumerable(Of ToolStripItem)
        Return Controles(Form).OfType(Of ToolStrip)().SelectMany(Function(bar) bar.Items.Cast(Of ToolStripItem)())
    End Function

    ''' <summary>Presses "Guardar" on the ribbon.</summary>
    Public Sub Guardar()
        Barras().Single(Function(item) item.Text = "Guardar").PerformClick()
    End Sub

    ''' <summary>Moves the focus from one field to another.</summary>
    Public Shared Sub Leave(from As Control, [to] As Control)
        from.Focus()
        Application.DoEvents()
        [to].Focus()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form?.Close()
        Watch.Dispose()
        Environment.CurrentDirectory = Started
        Directory.Delete(Folder, True)
    End Sub
End Class
