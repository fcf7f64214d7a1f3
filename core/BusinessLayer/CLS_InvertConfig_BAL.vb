Imports InvertNominaCore.DataAccess
Imports InvertNominaCore.EntityObjects
Imports Microsoft.Data.Sqlite

Namespace BusinessLayer
    ''' <summary>Reads and stores the import configuration; its columns bear the names of CLS_InvertConfig_INFO.</summary>
    Public Class CLS_InvertConfig_BAL
        ''' <summary>
        ''' GetConfig and Save both work from this list, read once by reflection. Every public
        ''' property of CLS_InvertConfig_INFO must therefore have a column of the same name in
        ''' InvertConfig, and Save must have a matching parameter.
        ''' </summary>
        Private Shared ReadOnly Campos As Reflection.PropertyInfo() = GetType(CLS_InvertConfig_INFO).GetProperties()

        ''' <summary>The stored configuration, or Nothing when none is stored.</summary>
        Public Function GetConfig() As CLS_InvertConfig_INFO
            ' Only the row with the lowest Id is read, so any further rows are ignored.
            Dim dt = Consulta("SELECT * FROM InvertConfig ORDER BY Id LIMIT 1")
            If dt.Rows.Count = 0 Then Return Nothing
            Dim info As New CLS_InvertConfig_INFO
            For Each p In Campos
                ' A property with no matching column makes this lookup throw. The DataTable falls
                ' back to a case-insensitive match, so the property processMonth still finds a
                ' column named ProcessMonth.
                Dim valor = dt.Rows(0)(p.Name)
                ' A NULL leaves the property at its default (0, False or Nothing). ChangeType
                ' converts the reader's Int64 values to the property's type; for example, a stored
                ' 1 becomes True for MoveFile.
                If valor IsNot DBNull.Value Then p.SetValue(info, Convert.ChangeType(valor, p.PropertyType))
            Next
            Return info
        End Function

        ''' <summary>Inserts the configuration when its Id is 0, else updates that record; returns its Id.</summary>
        Public Function Save(info As CLS_InvertConfig_INFO) As Integer
            ' Both branches end in a one-row scalar: the insert returns the new rowid and the
            ' update returns @Id.
            Dim sql = If(info.Id = 0,
                "INSERT INTO InvertConfig (Origin, TypeImport, MoveFile, InputPath, OutputPath, IdProject, ProcessAutomatic, ProcessMonth, ProcessYear, ComprobantePath, TypeSummary, IdProyectoEspirit)
                 VALUES (@Origin, @TypeImport, @MoveFile, @InputPath, @OutputPath, @IdProject, @ProcessAutomatic, @processMonth, @ProcessYear, @ComprobantePath, @TypeSummary, @IdProyectoEspirit);
                 SELECT last_insert_rowid();",
                "UPDATE InvertConfig SET Origin = @Origin, TypeImport = @TypeImport, MoveFile = @MoveFile, InputPath = @InputPath, OutputPath = @OutputPath,
                 IdProject = @IdProject, ProcessAutomatic = @ProcessAutomatic, ProcessMonth = @processMonth, ProcessYear = @ProcessYear,
                 ComprobantePath = @ComprobantePath, TypeSummary = @TypeSummary, IdProyectoEspirit = @IdProyectoEspirit WHERE Id = @Id;
                 SELECT @Id;")
            ' Every property becomes a parameter, @Id included even for the insert. A Nothing
            ' value is passed as DBNull, so its column is written as NULL.
            Dim parametros = Campos.Select(Function(p) New SqliteParameter("@" & p.Name, If(p.GetValue(info), DBNull.Value))).ToArray()
            ' Save never writes the returned Id back into info. The caller must store it there, or
            ' a later Save with Id 0 inserts another row.
            Return Convert.ToInt32(Consulta(sql, parametros).Rows(0)(0))
        End Function
    End Class
End Namespace
