' Stand-in for the host's library (EarthSoft.EDP): an EDD format read from its .xsd file, with its
' tables and the relations between them.
Namespace EarthSoft.EDP

    ''' <summary>
    ''' The format's tables, each an EddTable, and its relations, each an EddRelation made without
    ''' constraints, so a child row whose parent is missing still loads.
    ''' </summary>
    Public Class EDDFormatDefinition
        Inherits DataSet

        Public Sub New(ByVal schemaFile As String)
            Dim schema As New DataSet
            schema.ReadXmlSchema(schemaFile)
            DataSetName = schema.DataSetName
            For Each source As DataTable In schema.Tables
                Dim table As New EddTable(source.TableName)
                For Each column As DataColumn In source.Columns
                    table.Columns.Add(column.ColumnName, column.DataType).DefaultValue = column.DefaultValue
                Next
                Tables.Add(table)
            Next
            For Each relation As DataRelation In schema.Relations
                Relations.Add(New EddRelation(relation.RelationName,
                    Tables(relation.ParentTable.TableName).Columns(relation.ParentColumns(0).ColumnName),
                    Tables(relation.ChildTable.TableName).Columns(relation.ChildColumns(0).ColumnName)))
            Next
        End Sub

        ''' <summary>The format's name.</summary>
        Public ReadOnly Property Name As String
            Get
                Return DataSetName
            End Get
        End Property
    End Class

    Public Class EddTable
        Inherits DataTable

        Public Sub New(ByVal tableName As String)
            MyBase.New(tableName)
        End Sub

        ''' <summary>Opens a load of rows from the database; FinalizeLoad closes it.</summary>
        Public Sub InitializeLoad()
            BeginLoadData()
        End Sub

        Public Sub FinalizeLoad()
            EndLoadData()
        End Sub
    End Class

    Public Class EddRelation
        Inherits DataRelation

        Public Sub New(ByVal relationName As String, ByVal parentColumn As DataColumn, ByVal childColumn As DataColumn)
            MyBase.New(relationName, parentColumn, childColumn, False)
        End Sub

        Public Function GetParentRow(ByVal row As DataRow) As DataRow
            Return row.GetParentRow(Me)
        End Function

        Public Function GetChildRows(ByVal row As DataRow) As DataRow()
            Return row.GetChildRows(Me)
        End Function
    End Class
End Namespace
