' Stand-in for the host's grid: a plain model of the cells, columns and value lists that the grid
' hands to a handler's Grid_ events, and of the host object (edp) that rechecks a cell.
Namespace EarthSoft.EDP

    ''' <summary>A grid row over one DataRow: a row of the EDD, or of a value list.</summary>
    Public Class GridRow
        Public ReadOnly Property DataRow As DataRow
        Public ReadOnly Property Cells As GridCells

        Public Sub New(ByVal dataRow As DataRow)
            Me.DataRow = dataRow
            Cells = New GridCells(Me)
        End Sub
    End Class

    Public Class GridCells
        Private ReadOnly row As GridRow

        Public Sub New(ByVal row As GridRow)
            Me.row = row
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As GridCell
            Get
                Return New GridCell(row, New GridColumn(key))
            End Get
        End Property
    End Class

    Public Class GridColumn
        Public ReadOnly Property Key As String
        Public Property ValueList As ValueList

        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
    End Class

    ''' <summary>The list that a column offers: its rows, and the one the user picked, or Nothing.</summary>
    Public Class ValueList
        Public ReadOnly Property Rows As List(Of GridRow)
        Public Property SelectedRow As GridRow

        Public Sub New(ByVal table As DataTable)
            Rows = table.Rows.Cast(Of DataRow).Select(Function(row) New GridRow(row)).ToList
        End Sub
    End Class

    ''' <summary>One column of a grid row: Value reads and writes the row's column.</summary>
    Public Class GridCell
        Public ReadOnly Property Row As GridRow
        Public ReadOnly Property Column As GridColumn

        Public Sub New(ByVal row As GridRow, ByVal column As GridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        Public Property Value As Object
            Get
                Return Row.DataRow(Column.Key)
            End Get
            Set(ByVal value As Object)
                Row.DataRow(Column.Key) = value
            End Set
        End Property
    End Class

    Public Class CellEventArgs
        Public ReadOnly Property Cell As GridCell

        Public Sub New(ByVal cell As GridCell)
            Me.Cell = cell
        End Sub
    End Class

    ''' <summary>The host's side of a grid edit, handed to the Grid_ events as edp.</summary>
    Public Class GridHost
        ''' <summary>Runs the cell's checks again by writing its value back to its row.</summary>
        Public Sub AfterCellUpdate(ByVal sender As Object, ByVal cell As GridCell)
            cell.Value = cell.Value
        End Sub
    End Class
End Namespace
