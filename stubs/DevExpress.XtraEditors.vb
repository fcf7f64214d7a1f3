' Stand-in for DevExpress.XtraEditors (DevExpress, which no registry here serves): the editors that
' src/ uses, each built on System.Windows.Forms controls.
Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls
    ''' <summary>
    ''' Only two kinds exist here, whereas DevExpress defines many more, such as Combo and Delete.
    ''' </summary>
    Public Enum ButtonPredefines
        Ellipsis
        Clear
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
    End Enum

    Public Class EditorButton
        Public ReadOnly Kind As ButtonPredefines

        Public Sub New(Optional kind As ButtonPredefines = ButtonPredefines.Ellipsis)
            Me.Kind = kind
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public ReadOnly Button As EditorButton

        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub
    End Class

    ''' <summary>An item of a RadioGroup, shown by its own radio button.</summary>
    Public Class RadioGroupItem
        Friend ReadOnly Radio As New RadioButton
        Public Property Value As Object

        Public Sub New(value As Object, description As String)
            Me.Value = value
            Radio.Text = description
        End Sub

        Public Property Description As String
            Get
                Return Radio.Text
            End Get
            Set(value As String)
                Radio.Text = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Radio.Enabled
            End Get
            Set(value As Boolean)
                Radio.Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>A collection that tells its editor of each item added.</summary>
    Public Class ItemCollection(Of T)
        Inherits Collection(Of T)

        Friend Added As Action(Of T)

        Public Sub AddRange(items As IEnumerable(Of T))
            For Each entry In items
                Add(entry)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Added?.Invoke(item)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    ''' <summary>The settings of an editor; Leave is raised when the editor loses focus.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        ''' <summary>The Windows Forms control that edits the value.</summary>
        Friend Editor As Control
        ''' <summary>
        ''' This stub never applies Appearance to Editor, unlike DevExpress, where
        ''' Properties.Appearance colours the editor.
        ''' </summary>
        Public ReadOnly Appearance As New AppearanceObject
        Public Event Leave As EventHandler

        Friend Sub RaiseLeave(sender As Object, e As EventArgs)
            RaiseEvent Leave(sender, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        ''' <summary>
        ''' Only additions are handled, through ItemCollection.InsertItem. A button removed from
        ''' Buttons keeps its control on screen in this stub, unlike DevExpress, which removes it.
        ''' </summary>
        Public ReadOnly Buttons As New ItemCollection(Of EditorButton)

        Public Sub New()
            Me.New(New TextBox)
        End Sub

        Protected Sub New(editor As Control)
            Me.Editor = editor
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Public Sub New()
            MyBase.New(New ComboBox)
        End Sub

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return DirectCast(Editor, ComboBox).Items
            End Get
        End Property

        Public Property TextEditStyle As TextEditStyles
            Get
                Return If(DirectCast(Editor, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList, TextEditStyles.DisableTextEditor, TextEditStyles.Standard)
            End Get
            Set(value As TextEditStyles)
                DirectCast(Editor, ComboBox).DropDownStyle = If(value = TextEditStyles.DisableTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Public Property Caption As String
            Get
                Return Editor.Text
            End Get
            Set(value As String)
                Editor.Text = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Public ReadOnly Items As New ItemCollection(Of RadioGroupItem)
        ''' <summary>Items a row; 0 puts them all in one row.</summary>
        Public Columns As Integer
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>An editor: a container of its Properties' control that raises Properties.Leave on leaving it.</summary>
    Public Class BaseEdit
        Inherits UserControl

        Protected ReadOnly Item As RepositoryItem
        ''' <summary>
        ''' Both fields are kept here but never read. In DevExpress, a style controller applies its
        ''' appearance to the editor and a menu manager supplies the editor's menus.
        ''' </summary>
        Public MenuManager As Object
        Public StyleController As Object

        Protected Sub New(item As RepositoryItem)
            Me.Item = item
            If item.Editor IsNot Nothing Then
                item.Editor.Dock = DockStyle.Fill
                Controls.Add(item.Editor)
            End If
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            Item.RaiseLeave(Me, e)
        End Sub
    End Class

    ''' <summary>A text field with its editor buttons: pressing one raises ButtonClick, a Clear button empties the field.</summary>
    Public Class ButtonEdit
        Inherits BaseEdit

        Public Event ButtonClick As EventHandler(Of ButtonPressedEventArgs)

        Public Sub New()
            Me.New(New RepositoryItemButtonEdit)
        End Sub

        Protected Sub New(properties As RepositoryItemButtonEdit)
            MyBase.New(properties)
            properties.Buttons.Added = AddressOf AddButton
            AddHandler properties.Editor.DoubleClick, Sub(sender, e) OnDoubleClick(e)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(Item, RepositoryItemButtonEdit)
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return Item.Editor.Text
            End Get
            Set(value As String)
                Item.Editor.Text = value
            End Set
        End Property

        Private Sub AddButton(button As EditorButton)
            Dim pressed As New Button With {.Text = If(button.Kind = ButtonPredefines.Clear, "X", "..."), .Dock = DockStyle.Right, .Width = 24}
            AddHandler pressed.Click, Sub()
                                          If button.Kind = ButtonPredefines.Clear Then
                                              ClearValue()
                                          Else
                                              RaiseEvent ButtonClick(Me, New ButtonPressedEventArgs(button))
                                          End If
                                      End Sub
            Controls.Add(pressed)
        End Sub

        Protected Overridable Sub ClearValue()
            Text = ""
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down list of Properties.Items. A change of the chosen item, by a pick, a clear or code, raises
    ''' SelectedIndexChanged and SelectedValueChanged and leaves the whole text selected.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits ButtonEdit

        Public Event SelectedIndexChanged As EventHandler
        Public Event SelectedValueChanged As EventHandler

        Public Sub New()
            MyBase.New(New RepositoryItemComboBox)
            AddHandler Combo.SelectedIndexChanged, Sub() OnChoice()
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return DirectCast(Item, RepositoryItemComboBox)
            End Get
        End Property

        Private ReadOnly Property Combo As ComboBox
            Get
                Return DirectCast(Item.Editor, ComboBox)
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return Combo.SelectedIndex
            End Get
            Set(value As Integer)
                Combo.SelectedIndex = value
            End Set
        End Property

        Public Property SelectedText As String
            Get
                Return Combo.SelectedText
            End Get
            Set(value As String)
                Combo.SelectedText = value
            End Set
        End Property

        ''' <summary>The chosen item, or the text; setting it selects the item that reads the same.</summary>
        Public Property EditValue As Object
            Get
                Return If(Combo.SelectedItem, Combo.Text)
            End Get
            Set(value As Object)
                Combo.SelectedIndex = Combo.FindStringExact(Convert.ToString(value))
                If Combo.SelectedIndex < 0 Then Combo.Text = Convert.ToString(value)
            End Set
        End Property

        Private Sub OnChoice()
            Combo.SelectAll()
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearValue()
            Combo.SelectedIndex = -1
            Combo.Text = ""
        End Sub
    End Class

    ''' <summary>
    ''' This stub derives from CheckBox, whereas the DevExpress CheckEdit derives from BaseEdit. As
    ''' a result, Properties.Leave is never raised here, while in DevExpress it is raised when the
    ''' editor loses focus.
    ''' </summary>
    Public Class CheckEdit
        Inherits CheckBox

        Private ReadOnly Item As New RepositoryItemCheckEdit With {.Editor = Me}
        Public MenuManager As Object
        Public StyleController As Object

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return Item
            End Get
        End Property
    End Class

    ''' <summary>One radio button an item, laid out in Properties.Columns columns; SelectedIndex is the checked one.</summary>
    Public Class RadioGroup
        Inherits BaseEdit

        ''' <summary>
        ''' This flag is kept but never read, unlike DevExpress, where it lets a layout control size
        ''' the group to its items.
        ''' </summary>
        Public AutoSizeInLayoutControl As Boolean

        Public Sub New()
            MyBase.New(New RepositoryItemRadioGroup)
            Properties.Items.Added = Sub(added)
                                         Controls.Add(added.Radio)
                                         ' The editor's value starts empty, so an item whose value is empty starts selected.
                                         If added.Value Is Nothing AndAlso SelectedIndex < 0 Then added.Radio.Checked = True
                                         PerformLayout()
                                     End Sub
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemRadioGroup
            Get
                Return DirectCast(Item, RepositoryItemRadioGroup)
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return Properties.Items.ToList().FindIndex(Function(i) i.Radio.Checked)
            End Get
            Set(value As Integer)
                For Each i In Properties.Items
                    i.Radio.Checked = Properties.Items.IndexOf(i) = value
                Next
            End Set
        End Property

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim items = Properties.Items
            Dim columns = If(Properties.Columns > 0, Properties.Columns, Math.Max(items.Count, 1))
            Dim width = ClientSize.Width \ columns
            Dim height = ClientSize.Height \ Math.Max((items.Count + columns - 1) \ columns, 1)
            For n = 0 To items.Count - 1
                items(n).Radio.SetBounds((n Mod columns) * width, (n \ columns) * height, width, height)
            Next
        End Sub
    End Class
End Namespace
