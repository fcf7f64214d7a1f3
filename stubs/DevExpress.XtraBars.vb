' Stand-in for DevExpress.XtraBars and DevExpress.XtraBars.Ribbon (DevExpress, which no registry here
' serves): a ribbon whose pages are tabs and whose items are tool bar buttons raising ItemClick.
Imports DevExpress.Utils

Namespace DevExpress.XtraBars
    Public Class BarItem
        Inherits Component

        ''' <summary>The control that shows this item, kept showing its Caption.</summary>
        Friend View As ToolStripItem
        Private CaptionText As String
        Public Id As Integer
        Public Name As String
        Public ReadOnly ImageOptions As New BarItemImageOptions
        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        Public Property Caption As String
            Get
                Return CaptionText
            End Get
            Set(value As String)
                CaptionText = value
                If View IsNot Nothing Then View.Text = value
            End Set
        End Property

        Public Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem
    End Class

    Public Class BarItemImageOptions
        Public LargeImageIndex As Integer = -1
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public ReadOnly Item As BarItem

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon
    ''' <summary>Shows each page as a tab, each item link as a button; the groups are parted by separators.</summary>
    Public Class RibbonControl
        Inherits TabControl
        Implements ISupportInitialize

        Public ReadOnly ExpandCollapseItem As New BarButtonItem
        Public ReadOnly Items As New List(Of BarItem)
        Public ReadOnly Pages As New List(Of RibbonPage)
        Public ReadOnly Toolbar As New RibbonQuickAccessToolbar
        Public LargeImages As ImageCollection
        Public MaxItemId As Integer

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' Pages, groups and links become tabs and buttons only here. Any added after EndInit
            ' stay unseen, unlike DevExpress, whose ribbon shows them when they are added.
            For Each page In Pages
                Dim bar As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .ImageScalingSize = New Size(32, 32)}
                For Each group In page.Groups
                    If bar.Items.Count > 0 Then bar.Items.Add(New ToolStripSeparator)
                    For Each item In group.ItemLinks
                        Dim button As New ToolStripButton(item.Caption) With {.TextImageRelation = TextImageRelation.ImageAboveText}
                        If LargeImages IsNot Nothing AndAlso item.ImageOptions.LargeImageIndex >= 0 Then button.Image = LargeImages.Images(item.ImageOptions.LargeImageIndex)
                        AddHandler button.Click, Sub() item.PerformClick()
                        item.View = button
                        bar.Items.Add(button)
                    Next
                Next
                Dim tab As New TabPage(page.Text)
                tab.Controls.Add(bar)
                TabPages.Add(tab)
            Next
        End Sub
    End Class

    Public Class RibbonQuickAccessToolbar
        ''' <summary>
        ''' This stub never shows a quick access toolbar, so this flag has no effect, unlike
        ''' DevExpress.
        ''' </summary>
        Public ShowCustomizeItem As Boolean = True
    End Class

    Public Class RibbonPage
        Inherits Component

        Public ReadOnly Groups As New List(Of RibbonPageGroup)
        Public Name As String
        Public Text As String
    End Class

    Public Class RibbonPageGroup
        Inherits Component

        Public ReadOnly ItemLinks As New List(Of BarItem)
        Public Name As String
        Public Text As String
    End Class
End Namespace
