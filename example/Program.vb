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
                    count += PrintRows(table)
                Next
                Console.WriteLine("{0} errors", count)
            Case "create"
                LoadEdd(args(1))
                Create(efd.Tables(args(2)), args(3), If(args.Length > 5, New EDDPackage(args(4)).Connection.ReadTables.Tables(args(5)), Nothing))
            Case "presample"
                Console.WriteLine(handler.PopulatePreSamplingEdd(efd, New EDDPackage(args(1), CInt(args(2))), args(3), args(4)))
                For Each table As DataTable In efd.Tables
                    PrintRows(table, False)
                Next
            Case Else
                Console.Error.WriteLine("usage: check <folder>" & vbLf &
                    "       create <folder> <table> <function> [<database> <target-table>]" & vbLf &
                    "       presample <database> <facility_id> <task_code> <Field|Lab>")
                Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Loads each table from folder/table.txt (tab-delimited, column names on the first line; an
    ''' empty field keeps the column's default), then writes every cell back once so that each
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

    ''' <summary>Prints a table's rows tab-delimited under its column names, each row followed by its errors; returns how many.</summary>
    Private Function PrintRows(ByVal table As DataTable, Optional ByVal withErrors As Boolean = True) As Integer
        Dim count As Integer = 0
        If table.Rows.Count = 0 Then Return 0
        Console.WriteLine("{0}:", table.TableName)
        Console.WriteLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        For Each row As DataRow In table.Rows
            Console.WriteLine(String.Join(vbTab, row.ItemArray.Select(AddressOf Text)))
            If withErrors Then count += PrintErrors(row)
        Next
        Return count
    End Function

    Private Function PrintErrors(ByVal row As DataRow) As Integer
        Dim count As Integer = 0
        For Each column As DataColumn In row.Table.Columns.Cast(Of DataColumn).Prepend(Nothing)
            For Each code As EddErrors In handler.Errors(row, column)
                Console.WriteLine("  {0}  {1}  {2}", If(column Is Nothing, "(row)", column.ColumnName), code, handler.ErrorMessage(code))
                count += 1
            Next
        Next
        Return count
    End Function

    Private Function Text(ByVal value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString(If(CDate(value).TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm"))
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
