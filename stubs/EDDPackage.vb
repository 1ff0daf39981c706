' Stand-in for the host's library (EarthSoft.EDP): the package that holds the host's connection to
' its database, here a SQLite database file.
Namespace EarthSoft.EDP

    Public Class EDDPackage
        Public ReadOnly Property Connection As EddConnection

        Public Sub New(ByVal databaseFile As String, Optional ByVal facilityId As Integer = 0)
            Connection = New EddConnection(databaseFile, facilityId)
        End Sub
    End Class

    Public Class Facility
        Public Property Code As String
    End Class

    ''' <summary>The connection to the database, for the facility that the user selected.</summary>
    Public Class EddConnection
        Private ReadOnly databaseFile As String
        Public ReadOnly Property FacilityId As Integer

        Public Sub New(ByVal databaseFile As String, ByVal facilityId As Integer)
            Me.databaseFile = databaseFile
            Me.FacilityId = facilityId
        End Sub

        Public ReadOnly Property SelectedFacility As Facility
            Get
                Dim selected As New Facility
                Read("select facility_code from dt_facility where facility_id = $0", Sub(reader) selected.Code = reader.GetString(0), FacilityId)
                Return selected
            End Get
        End Property

        ''' <summary>
        ''' Runs sql and adds each row it returns to the dataset's table: each field goes to the
        ''' column of its name, converted to that column's type.
        ''' </summary>
        Public Sub Fill(ByVal dataset As DataSet, ByVal tableName As String, ByVal sql As String)
            Dim table As DataTable = dataset.Tables(tableName)
            Read(sql, Sub(reader)
                          Dim row As DataRow = table.NewRow
                          For i As Integer = 0 To reader.FieldCount - 1
                              Dim column As DataColumn = table.Columns(reader.GetName(i))
                              If column IsNot Nothing AndAlso Not reader.IsDBNull(i) Then
                                  row(column) = Convert.ChangeType(reader.GetValue(i), column.DataType, CultureInfo.InvariantCulture)
                              End If
                          Next
                          table.Rows.Add(row)
                      End Sub)
        End Sub

        ''' <summary>
        ''' Every table of the database, read into one DataSet as the host reads its target tables;
        ''' a column declared INTEGER, REAL or DATETIME gets that type, any other is text.
        ''' </summary>
        Public Function ReadTables() As DataSet
            Dim tables As New DataSet
            Read("select m.name, p.name, upper(p.type) from sqlite_master m join pragma_table_info(m.name) p where m.type = 'table'",
                 Sub(reader)
                     Dim table As DataTable = If(tables.Tables(reader.GetString(0)), tables.Tables.Add(reader.GetString(0)))
                     Select Case reader.GetString(2)
                         Case "INTEGER" : table.Columns.Add(reader.GetString(1), GetType(Long))
                         Case "REAL" : table.Columns.Add(reader.GetString(1), GetType(Double))
                         Case "DATETIME" : table.Columns.Add(reader.GetString(1), GetType(Date))
                         Case Else : table.Columns.Add(reader.GetString(1), GetType(String))
                     End Select
                 End Sub)
            For Each table As DataTable In tables.Tables
                Fill(tables, table.TableName, "select * from " & table.TableName)
            Next
            Return tables
        End Function

        ' Runs sql with values as its parameters $0, $1, ... and hands each row it returns to onRow.
        Private Sub Read(ByVal sql As String, ByVal onRow As Action(Of SqliteDataReader), ParamArray values() As Object)
            Using connection As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = databaseFile, .Mode = SqliteOpenMode.ReadWrite}.ToString),
                  command As SqliteCommand = connection.CreateCommand
                connection.Open()
                command.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("$" & i, values(i))
                Next
                Using reader As SqliteDataReader = command.ExecuteReader
                    While reader.Read
                        onRow(reader)
                    End While
                End Using
            End Using
        End Sub
    End Class
End Namespace
