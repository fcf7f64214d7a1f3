Imports System.Configuration
Imports System.IO
Imports Microsoft.Data.Sqlite

Namespace DataAccess
    ''' <summary>
    ''' Opens the database named by the connection string "InvertNomina" of the program's config,
    ''' creating its tables when missing.
    ''' </summary>
    Public Module CLS_Conexion_DAL
        ''' <summary>
        ''' Every call runs the whole embedded Schema.sql on the new connection, so that script must
        ''' be safe to repeat. The caller owns the open connection and must dispose it.
        ''' </summary>
        Public Function Abrir() As SqliteConnection
            Dim cn As New SqliteConnection(ConfigurationManager.ConnectionStrings("InvertNomina").ConnectionString)
            cn.Open()
            ' If no resource is named exactly Schema.sql, GetManifestResourceStream returns
            ' Nothing and the StreamReader constructor throws.
            Using sr As New StreamReader(GetType(CLS_Conexion_DAL).Assembly.GetManifestResourceStream("Schema.sql")),
                  cmd As New SqliteCommand(sr.ReadToEnd(), cn)
                cmd.ExecuteNonQuery()
            End Using
            Return cn
        End Function

        ''' <summary>
        ''' Each query opens its own connection and closes it before returning. The DataTable is
        ''' filled first, so its rows stay usable afterwards.
        ''' </summary>
        Public Function Consulta(sql As String, ParamArray parametros() As SqliteParameter) As DataTable
            Using cn = Abrir(), cmd As New SqliteCommand(sql, cn)
                cmd.Parameters.AddRange(parametros.AsEnumerable())
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader())
                Return dt
            End Using
        End Function
    End Module
End Namespace
