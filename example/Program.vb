''' <summary>
''' Does the host's part for the handler: opens the Shell_v2 format, loads an EDD into its tables
''' and runs the handler's checks, record functions, grid handlers and pre-sampling load.
''' </summary>
Module Program
    Private efd As EDDFormatDefinition
    Private handler As EQEDD_ShellHandler

    Function Main(ByVal args() As String) As Integer
        efd = New EDDFormatDefinition(Path.Combine(AppContext.BaseDirectory, "Shell_v2.xsd"))
        handler = New EQEDD_ShellHandler
        handler.AddDataHandlers(efd)
        Select Case If(args.Length > 1, args(0), "")
            Case "check"
                LoadEdd(args(1))
                Dim count As Integer = 0
                For Each table As DataTable In efd.Tables
                    count += PrintRows(table, table.Rows.Cast(Of DataRow), True)
                Next
                Console.WriteLine("{0} errors", count)
            Case "create"
                LoadEdd(args(1))
                Create(efd.Tables(args(2)), args(3), If(args.Length > 5, New EDDPackage(args(4)).Connection.ReadTables.Tables(args(5)), Nothing))
            Case "presample"
                Console.WriteLine(handler.PopulatePreSamplingEdd(efd, New EDDPackage(args(1), CInt(args(2))), args(3), args(4)))
                For Each table As DataTable In efd.Tables
                    PrintRows(table, table.Rows.Cast(Of DataRow), False)
                Next
            Case "edit"
                LoadEdd(args(1))
                Dim row As DataRow = efd.Tables(args(2)).Rows(CInt(args(3)) - 1)
                Edit(row, args(4), args(5), If(args.Length > 6, args(6), Nothing))
                PrintRows(row.Table, {row}, True)
            Case Else
                Console.Error.WriteLine("usage: check <folder>" & vbLf &
                    "       create <folder> <table> <function> [<database> <target-table>]" & vbLf &
                    "       presample <database> <facility_id> <task_code> <Field|Lab>" & vbLf &
                    "       edit <folder> <table> <row> <column> <value> [<database>]")
                Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Loads each table from folder/table.txt (tab-delimited, column names on the first line; an
    ''' empty field stays null), then writes every cell back once so that each
    ''' check runs on complete rows.
    ''' </summary>
    Private Sub LoadEdd(ByVal folder As String)
        For Each table As DataTable In efd.Tables
            Dim file As String = Path.Combine(folder, table.TableName & ".txt")
            If Not IO.File.Exists(file) Then Continue For
            Dim lines() As String = IO.File.ReadAllLines(file)
            Dim names() As String = lines(0).Split(vbTab)
            For Each line As String In lines.Skip(1).Where(Function(l) l <> "")
                Dim fields() As String = line.Split(vbTab)
                Dim row As DataRow = table.NewRow
                For i As Integer = 0 To Math.Min(names.Length, fields.Length) - 1
                    If fields(i) <> "" Then row(names(i)) = fields(i)
                Next
                table.Rows.Add(row)
            Next
        Next
        For Each table As DataTable In efd.Tables
            For Each row As DataRow In table.Rows
                For Each column As DataColumn In table.Columns
                    row(column) = row(column)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Calls the handler's function of that name for each row of the table, late bound, as the host
    ''' calls the format's functions by name, with a new target row where the function takes one;
    ''' prints what came back and the target row's filled columns.
    ''' </summary>
    Private Sub Create(ByVal table As DataTable, ByVal name As String, ByVal target As DataTable)
        Dim takesTarget As Boolean = handler.GetType.GetMethod(name).GetParameters.Length = 2
        For i As Integer = 0 To table.Rows.Count - 1
            Dim targetRow As DataRow = If(takesTarget, target.NewRow, Nothing)
            Dim arguments() As Object = If(takesTarget, {table.Rows(i), targetRow}, {table.Rows(i)})
            Console.WriteLine("{0}: {1}", i + 1, Text(CallByName(handler, name, CallType.Method, arguments)))
            If Not takesTarget Then Continue For
            For Each column As DataColumn In target.Columns
                If Not targetRow.IsNull(column) Then Console.WriteLine("  {0} = {1}", column.ColumnName, Text(targetRow(column)))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes value into the row's cell through the grid, as a user's edit, then calls the handler's
    ''' grid events. With a database, cas_rn offers rt_analyte's rows, of which the user picks the
    ''' one with that cas_rn, and the list's close-up comes first.
    ''' </summary>
    Private Sub Edit(ByVal row As DataRow, ByVal key As String, ByVal value As String, ByVal database As String)
        Dim column As New GridColumn(key)
        If key = "cas_rn" AndAlso database IsNot Nothing Then
            column.ValueList = New ValueList(New EDDPackage(database).Connection.ReadTables.Tables("rt_analyte"))
            column.ValueList.SelectedRow = column.ValueList.Rows.Find(Function(r) r.Cells("cas_rn").Value.Equals(value))
        End If
        Dim e As New CellEventArgs(New GridCell(New GridRow(row), column))
        e.Cell.Value = If(value = "", DBNull.Value, value)
        If column.ValueList IsNot Nothing Then handler.Grid_AfterCellListCloseUp(Nothing, e, New GridHost)
        handler.Grid_AfterCellUpdate(Nothing, e, New GridHost)
    End Sub

    ''' <summary>Prints rows of a table tab-delimited under its column names, each followed by its errors where asked; returns how many.</summary>
    Private Function PrintRows(ByVal table As DataTable, ByVal rows As IEnumerable(Of DataRow), ByVal withErrors As Boolean) As Integer
        Dim count As Integer = 0
        If Not rows.Any Then Return 0
        Console.WriteLine("{0}:", table.TableName)
        Console.WriteLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        For Each row As DataRow In rows
            Console.WriteLine(String.Join(vbTab, row.ItemArray.Select(AddressOf Text)))
            If Not withErrors Then Continue For
            For Each column As DataColumn In table.Columns.Cast(Of DataColumn).Prepend(Nothing)
                For Each code As EddErrors In handler.Errors(row, column)
                    Console.WriteLine("  {0}  {1}  {2}", If(column Is Nothing, "(row)", column.ColumnName), code, handler.ErrorMessage(code))
                    count += 1
                Next
            Next
        Next
        Return count
    End Function

    Private Function Text(ByVal value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString(If(CDate(value).TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm"))
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
