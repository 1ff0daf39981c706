''' <summary>
''' The format loaded from src/Shell_v2.xsd, with EQEDD_ShellHandler's checks joined to it by
''' AddDataHandlers, as the host joins them.
''' </summary>
Public Class Edd
    Public ReadOnly Format As New EDDFormatDefinition(Path.Combine(AppContext.BaseDirectory, "Shell_v2.xsd"))
    Public ReadOnly Handler As New EQEDD_ShellHandler

    Public Sub New()
        Handler.AddDataHandlers(Format)
    End Sub

    ''' <summary>Adds a row from column, value pairs, then writes those cells once more, as the host's load does.</summary>
    Public Function Add(ByVal table As String, ParamArray pairs() As Object) As DataRow
        Dim row As DataRow = Format.Tables(table).NewRow
        Edit(row, pairs)
        Format.Tables(table).Rows.Add(row)
        Edit(row, pairs)
        Return row
    End Function

    Public Sub Edit(ByVal row As DataRow, ParamArray pairs() As Object)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            row(pairs(i)) = If(pairs(i + 1), DBNull.Value)
        Next
    End Sub

    ''' <summary>The codes on a column of the row, or on the row itself.</summary>
    Public Function Codes(ByVal row As DataRow, Optional ByVal column As String = Nothing) As List(Of EddErrors)
        Return Handler.Errors(row, If(column Is Nothing, Nothing, row.Table.Columns(column)))
    End Function

    ''' <summary>A new SQLite database file made from stubs/database.sql.</summary>
    Public Shared Function NewDatabase() As String
        Dim file As String = Path.GetTempFileName
        Run(file, IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "database.sql")))
        Return file
    End Function

    Public Shared Sub Insert(ByVal file As String, ByVal table As String, ParamArray values() As Object)
        Run(file, String.Format("insert into {0} values ({1})", table, String.Join(", ", values.Select(Function(v, i) "$" & i))), values)
    End Sub

    Private Shared Sub Run(ByVal file As String, ByVal sql As String, ParamArray values() As Object)
        Using connection As New SqliteConnection("Data Source=" & file), command As SqliteCommand = connection.CreateCommand
            connection.Open()
            command.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("$" & i, If(values(i), DBNull.Value))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
