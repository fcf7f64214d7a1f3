Imports InvertNominaCore.DataAccess
Imports Microsoft.Data.Sqlite

Namespace BusinessLayer
    ''' <summary>Reads the master data.</summary>
    Public Class CLS_gMaestra_BAL
        ''' <summary>One row a satellite system installed in the project, in the column SATELITE.</summary>
        Public Function Satelites(idProyecto As Integer) As DataTable
            Return Consulta("SELECT Satelite AS SATELITE FROM ProyectoSatelite WHERE IdProyecto = @IdProyecto",
                            New SqliteParameter("@IdProyecto", idProyecto))
        End Function
    End Class
End Namespace
