''' <summary>The grid events, called with the grid stand-in's cells as the host calls them.</summary>
Public Class GridTests
    Private ReadOnly edd As New Edd

    ''' <summary>
    ''' Wraps the row in a GridRow and then a GridCell with the column, so the handlers receive a
    ''' cell built the same way the grid builds one.
    ''' </summary>
    Private Shared Function Cell(ByVal row As DataRow, ByVal column As GridColumn) As CellEventArgs
        Return New CellEventArgs(New GridCell(New GridRow(row), column))
    End Function

    <Theory>
    <InlineData("Shell_TRSQC_v2", "analysis_location", "test_batch_type test_batch_id lab_name_code qc_level lab_sample_id lab_matrix_code dilution_factor")>
    <InlineData("Shell_SMP_v2", "sample_type_code", "sys_loc_code parent_sample_code")>
    <InlineData("Shell_LOC_v2", "rank", "coord_type_code")>
    Public Sub AfterCellUpdateRefreshesTheCellsThatARuleReportsOn(ByVal table As String, ByVal key As String, ByVal refreshed As String)
        Dim row As DataRow = edd.Add(table)
        Dim written As New List(Of String)
        ' The listener is attached before the event fires so it records every column the handler
        ' writes, in the order they are written.
        AddHandler row.Table.ColumnChanged, Sub(sender, e) written.Add(e.Column.ColumnName)
        edd.Handler.Grid_AfterCellUpdate(Nothing, Cell(row, New GridColumn(key)), New GridHost)
        ' The space-separated list is split into names and compared in order and count. A rule
        ' that writes a column twice, skips one, or writes them in another order fails, even if
        ' the final values are right.
        Assert.Equal(refreshed.Split(" "), written)
    End Sub

    <Fact>
    Public Sub CasRnPickFillsChemicalName()
        Dim database As String = Edd.NewDatabase
        Edd.Insert(database, "rt_analyte", "71-43-2", "Benzene")
        Edd.Insert(database, "rt_analyte", "108-88-3", "Toluene")
        ' The value list reads rt_analyte through the package. The test relies on Rows(0) being
        ' Benzene and Rows(1) being Toluene, the order in which they were inserted.
        Dim column As New GridColumn("cas_rn") With {.ValueList = New ValueList(New EDDPackage(database).Connection.ReadTables.Tables("rt_analyte"))}
        ' chemical_name starts as Benzene, which does not match cas_rn 108-88-3, so a fill from
        ' the list shows up as a change.
        Dim result As DataRow = edd.Add("Shell_TRSQC_v2", "cas_rn", "108-88-3", "chemical_name", "Benzene")

        column.ValueList.SelectedRow = column.ValueList.Rows(1)
        edd.Handler.Grid_AfterCellListCloseUp(Nothing, Cell(result, column), New GridHost)
        Assert.Equal("Toluene", CStr(result("chemical_name")))

        edd.Edit(result, "cas_rn", "999-99-9")
        ' With no selected row, close-up must leave chemical_name alone, even though cas_rn now
        ' holds a code that is not in the list.
        column.ValueList.SelectedRow = Nothing
        edd.Handler.Grid_AfterCellListCloseUp(Nothing, Cell(result, column), New GridHost)
        Assert.Equal("Toluene", CStr(result("chemical_name")))

        ' Only the list of cas_rn fills chemical_name.
        column.ValueList.SelectedRow = column.ValueList.Rows(0)
        edd.Handler.Grid_AfterCellListCloseUp(Nothing, Cell(result, New GridColumn("lab_sample_id") With {.ValueList = column.ValueList}), New GridHost)
        Assert.Equal("Toluene", CStr(result("chemical_name")))
    End Sub
End Class
