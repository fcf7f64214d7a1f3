Namespace EntityObjects
    ''' <summary>The import configuration that xINC100010 edits; one row of InvertConfig.</summary>
    Public Class CLS_InvertConfig_INFO
        Public Property Id As Integer
        Public Property Origin As String
        Public Property TypeImport As String
        Public Property MoveFile As Boolean
        Public Property InputPath As String
        Public Property OutputPath As String
        Public Property IdProject As Integer
        Public Property ProcessAutomatic As Boolean
        ''' <summary>0 = all months, else the month number.</summary>
        Public Property processMonth As Integer
        Public Property ProcessYear As Integer
        Public Property ComprobantePath As String
        Public Property TypeSummary As String
        Public Property IdProyectoEspirit As String
    End Class
End Namespace
