' Stand-in for DevExpress.XtraLayout (DevExpress, which no registry here serves): the controls keep the
' bounds the designer gives them; the layout shows each item's caption beside its control and the
' frame and caption of each group with borders.
Imports DevExpress.Utils

Namespace DevExpress.XtraLayout
    Public Enum SizeConstraintsType
        [Default]
        Custom
    End Enum

    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Public Root As LayoutControlGroup
        Public ReadOnly OptionsCustomizationForm As New OptionsCustomizationForm
        Public ReadOnly OptionsView As New OptionsView

        Public Sub New()
            ResizeRedraw = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>The tab order follows the layout: top to bottom, then left to right.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim order = Controls.Cast(Of Control)().OrderBy(Function(c) c.Top).ThenBy(Function(c) c.Left).ToList()
            For Each control In order
                control.TabIndex = order.IndexOf(control)
            Next
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Root IsNot Nothing Then PaintGroup(e.Graphics, Root)
        End Sub

        ''' <summary>Paints the captions of the group's items and the frames of its groups; returns the area they take.</summary>
        Private Function PaintGroup(graphics As Graphics, group As LayoutControlGroup) As Rectangle
            Dim bounds = Rectangle.Empty
            For Each item In group.Items
                Dim area = Rectangle.Empty
                Dim inner = TryCast(item, LayoutControlGroup)
                Dim control = TryCast(item, LayoutControlItem)?.Control
                If inner IsNot Nothing Then
                    area = PaintGroup(graphics, inner)
                    If inner.GroupBordersVisible AndAlso Not area.IsEmpty Then
                        area = Rectangle.FromLTRB(area.Left - 10, area.Top - 26, area.Right + 10, area.Bottom + 8)
                        ControlPaint.DrawBorder(graphics, area, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                        TextRenderer.DrawText(graphics, inner.Text, Font, area.Location + New Size(8, 5), ForeColor)
                    End If
                ElseIf control IsNot Nothing Then
                    area = control.Bounds
                    If item.TextVisible Then
                        Dim width = TextRenderer.MeasureText(item.Text, Font).Width
                        Dim caption As New Rectangle(control.Left - width - 5, control.Top, width, control.Height)
                        TextRenderer.DrawText(graphics, item.Text, Font, caption, ForeColor, TextFormatFlags.VerticalCenter)
                        area = Rectangle.Union(area, caption)
                    End If
                End If
                If Not area.IsEmpty Then bounds = If(bounds.IsEmpty, area, Rectangle.Union(bounds, area))
            Next
            Return bounds
        End Function
    End Class

    Public Class OptionsCustomizationForm
        Public DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    Public Class OptionsView
        Public UseDefaultDragAndDropRendering As Boolean
    End Class

    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Public Name As String
        Public Text As String
        Public TextVisible As Boolean = True
        Public Location As Point
        ''' <summary>
        ''' In this stub, Location, Size, MinSize, TextSize, Padding and the constraints are stored
        ''' but never read. Each control keeps its own bounds, each caption takes its measured
        ''' width, and group frames use fixed margins. DevExpress, by contrast, places and sizes
        ''' items, captions and groups from these values.
        ''' </summary>
        Public Size As Size
        Public MinSize As Size
        Public TextSize As Size
        Public SizeConstraintsType As SizeConstraintsType
        Public Padding As Utils.Padding
        Public AllowHotTrack As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Items As New List(Of BaseLayoutItem)
        Public EnableIndentsWithoutBorders As DefaultBoolean
        Public GroupBordersVisible As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraLayout.Utils
    Public Structure Padding
        Public Left, Right, Top, Bottom As Integer

        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub
    End Structure
End Namespace
