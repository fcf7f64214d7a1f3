' Stand-in for DevExpress.Utils (DevExpress, which no registry here serves): only what src/ uses.
Imports System.Globalization
Imports System.IO

Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    ''' <summary>
    ''' This type only holds a colour and its use flag, and this stub never paints with them, unlike
    ''' DevExpress, where an appearance object styles the control that owns it.
    ''' </summary>
    Public Class AppearanceObject
        Public BackColor As Color
        Public ReadOnly Options As New AppearanceOptions
    End Class

    Public Class AppearanceOptions
        Public UseBackColor As Boolean
    End Class

    ''' <summary>Images of ImageSize kept in an ImageList; ImageStream adds them from a horizontal strip.</summary>
    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly List As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}

        Public Property ImageSize As Size
            Get
                Return List.ImageSize
            End Get
            Set(value As Size)
                List.ImageSize = value
            End Set
        End Property

        Public ReadOnly Property Images As ImageList.ImageCollection
            Get
                Return List.Images
            End Get
        End Property

        Public WriteOnly Property ImageStream As ImageCollectionStreamer
            Set(value As ImageCollectionStreamer)
                List.Images.AddStrip(value.Strip)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The images of an ImageCollection as one strip, read from a resource's bytes (an image file).</summary>
    <TypeConverter(GetType(ImageCollectionStreamerConverter))>
    Public Class ImageCollectionStreamer
        Public ReadOnly Strip As Image

        Public Sub New(strip As Image)
            Me.Strip = strip
        End Sub
    End Class

    Public Class ImageCollectionStreamerConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            Return sourceType Is GetType(Byte()) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
            Dim bytes = TryCast(value, Byte())
            If bytes Is Nothing Then Return MyBase.ConvertFrom(context, culture, value)
            Return New ImageCollectionStreamer(Image.FromStream(New MemoryStream(bytes)))
        End Function
    End Class
End Namespace
