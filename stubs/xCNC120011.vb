' Stand-in for Chk_Net.Forms.xCNC120011, the maker's project search dialog, which can't be had: it lists
' the projects of the master data in the program's database and hands back the one chosen with OK.
Imports InvertNominaCore.DataAccess

Namespace Chk_Net.Forms
    Public Class Proyecto
        Public Property Id As Integer
    End Class

    Public Class xCNC120011
        Inherits Form

        Private ReadOnly Lista As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                         .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>The project chosen with OK; Nothing otherwise.</summary>
        Public Property ProjectInfo As Proyecto

        Public Sub New()
            Text = "Búsqueda de proyectos"
            StartPosition = FormStartPosition.CenterParent
            Dim aceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Bottom}
            Dim cancelar As New Button With {.Text = "Cancelar", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
            AddHandler aceptar.Click, AddressOf Aceptar_Click
            Controls.AddRange({Lista, aceptar, cancelar})
            AcceptButton = aceptar
            CancelButton = cancelar
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Lista.DataSource = Consulta("SELECT Id, Nombre FROM Proyecto ORDER BY Id")
        End Sub

        Private Sub Aceptar_Click(sender As Object, e As EventArgs)
            If Lista.CurrentRow Is Nothing Then Return
            ProjectInfo = New Proyecto With {.Id = CInt(Lista.CurrentRow.Cells("Id").Value)}
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
