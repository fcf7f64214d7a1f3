' Stand-in for LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm, the maker's base ribbon form, which
' can't be had: a ribbon on top, the client panel, and a status bar with the form's name and the
' program's message.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace LORVAVEX.MINETRA.WinForms
    Public Class eBookGeneralRibbonForm
        Inherits Form

        Public ReadOnly RibbonControl As New RibbonControl With {.Dock = DockStyle.Top}
        Public ReadOnly ClientPanel As New PanelControl With {.Dock = DockStyle.Fill}
        Public ReadOnly GeneralSmallImageCollection As New ImageCollection
        Public ReadOnly RepositoryItemProgressBar1 As New RepositoryItemProgressBar
        Public ReadOnly FormNameBarStaticItem As New BarStaticItem
        Private ReadOnly ProgramMessage As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
        ''' <summary>False while a handler of the form is at work, so that no second one starts.</summary>
        Protected bEnableEvents As Boolean = True

        Public Sub New()
            Dim formName As New ToolStripStatusLabel
            FormNameBarStaticItem.View = formName
            Dim statusBar As New StatusStrip
            statusBar.Items.AddRange({formName, ProgramMessage})
            Controls.AddRange({ClientPanel, statusBar, RibbonControl})
        End Sub

        ''' <summary>Shows the text in the status bar.</summary>
        Protected Sub SetProgramMessage(text As String)
            ProgramMessage.Text = text
        End Sub
    End Class
End Namespace
