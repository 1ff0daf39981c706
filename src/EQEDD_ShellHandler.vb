Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports EarthSoft.EDP
Imports EarthSoft.Common
Imports EarthSoft.EDP.Checks
Imports System.Text.RegularExpressions

''' <summary>
''' Checks Shell sample, test/result, location, well, groundwater and field-result EDD tables as
''' their cells change, and supplies the helper functions the format calls while it builds target
''' records. AddDataHandlers must run first. It caches the six tables and the sample-to-test
''' relation, then wires ColumnChanged handlers that dispatch on the lower-cased column name to the
''' ERRnn checks, plus one RowChanged handler for the rule that a sample needs a test. Each check
''' works its rule out afresh from the whole row and then adds or removes one EddErrors code on one
''' column, so running a check again is harmless and clears stale flags. Grid_AfterCellUpdate
''' re-fires the update on dependent cells, so a rule that spans several columns is rechecked
''' whenever any of them changes. The remaining public functions run once per EDD row: they decide
''' whether a target row is created, supply defaults, convert units and load pre-sampling rows from
''' the database.
''' </summary>
Partial Public Class EQEDD_ShellHandler
    Inherits EddCustomHandler

#Region " General Correlations "
    ''' <summary>
    ''' Sample type codes for which ERR21 requires parent_sample_code. The constructor fills this
    ''' list, and ERR21 matches the upper-cased sample_type_code against it with
    ''' StringCollection.Contains, which is an exact, case-sensitive comparison.
    ''' </summary>
    Private sampleTypeCode_for_ERR21 As New StringCollection
    ''' <summary>
    ''' Sample type codes for which ERR19 requires sys_loc_code. Entries are upper-case, so the
    ''' check upper-cases the row value before testing membership.
    ''' </summary>
    Private sampleTypeCode_for_ERR19 As New StringCollection
    ' Related to the EDDErrorState table
    Private Shell_SMP_v2 As DataTable
    ''' <summary>
    ''' Like the other table fields here, this is set only by AddDataHandlers and stays Nothing
    ''' until that call. ERR20 reads its row count to decide whether a sample without tests counts
    ''' as an error at all.
    ''' </summary>
    Private Shell_TRSQC_v2 As DataTable
    Private Shell_LOC_v2 As DataTable
    Private Shell_GWTR_v2 As DataTable
    Private Shell_FRES_v2 As DataTable
    Private Shell_WELL_v2 As DataTable

    ''' <summary>
    ''' Parent relation from test/result rows to their sample row, looked up by name in
    ''' AddDataHandlers. ERR20 uses it to find a sample's child tests, and ERR08_09_10 uses it to
    ''' find a test's sample.
    ''' </summary>
    Private Smp_TrsQc As EddRelation
    ''' <summary>
    ''' Last sample row found for a test row, shared across calls. ERR08_09_10 reuses it while
    ''' successive test rows carry the same sys_sample_code and fetches a new parent when the code
    ''' differs. Nothing ever resets it apart from that lookup.
    ''' </summary>
    Private sampleRow As DataRow
    Private resultChecker As Result
#End Region

#Region " SSF for GWM "
    ''' <summary>
    ''' Lab matrix codes that ConvertUnits treats as water when a unit is ppb, which makes the
    ''' converted unit mg/l. Matching is exact and case-sensitive.
    ''' </summary>
    Private waterMatrix As New StringCollection
#End Region

    Private Const TEST_CRITERIA As String = "sys_sample_code = '{0}' AND lab_anl_method_name = '{1}' AND analysis_date = '{2}' AND analysis_time = '{3}' AND total_or_dissolved = '{4}' AND test_type = '{6}'"

#Region " Constructor - Added code to initialize Grid Datasource "

    ''' <summary>
    ''' Fills the code lists used by ERR19, ERR21 and ConvertUnits. They are ready before any column
    ''' check can run, because the handlers are wired only later, in AddDataHandlers.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' BD appears in both lists, so a BD sample needs both sys_loc_code and parent_sample_code,
        ' and a missing value is flagged on each column separately.
        sampleTypeCode_for_ERR21.Add("BD")
        sampleTypeCode_for_ERR21.Add("FD")
        sampleTypeCode_for_ERR21.Add("FR")
        sampleTypeCode_for_ERR21.Add("FS")
        sampleTypeCode_for_ERR19.Add("AB")
        sampleTypeCode_for_ERR19.Add("BD")
        sampleTypeCode_for_ERR19.Add("FD")
        sampleTypeCode_for_ERR19.Add("FDL")
        sampleTypeCode_for_ERR19.Add("FR")
        sampleTypeCode_for_ERR19.Add("FS")
        sampleTypeCode_for_ERR19.Add("FSL")
        sampleTypeCode_for_ERR19.Add("N")
        sampleTypeCode_for_ERR19.Add("RD")

        waterMatrix.AddRange(New String() {"Water", "WC", "WD", "WE", "WG", "WH", "WL", "WLF", "WO", "WP", "WQ", "WS", "WV", "WW", "WZ"})
        resultChecker = New EarthSoft.EDP.Checks.Result(Me)
    End Sub

#End Region
#Region "Error Messages"


    ''' <summary>
    ''' Returns an error message associated with the passed error code.
    ''' </summary>
    ''' <param name="err">EDDErrors value indicating an error message to return.</param>
    ''' <returns>An error message or an empty string if no message available.</returns>
    ''' <remarks>This function is called when the EDD is being stored to the database.</remarks>
    Public Overrides Function ErrorMessage(ByVal err As EddErrors) As String
        ' Maps this handler's own error codes to message text. Any other code, including Error66
        ' and Error71 used by the checks below, falls through to the base class message.
        Select Case err
            Case EddErrors.Error01
                Return "Reportable_result cannot be 'Yes' where organic_yn=Y and lab_qualifiers=B. (1)"
            Case EddErrors.Error02
                Return "Reportable_result cannot be 'Yes' where lab_qualifiers=E, G, P, or R. (2)"
            Case EddErrors.Error03
                Return "Measurement_date cannot precede calibration_date. (3)"
            Case EddErrors.Error04
                Return "Sample must have related test/result. (20)"
            Case EddErrors.Error05
                Return "Reporting_detection_limit cannot be null when detect_flag=N. (5)"
            Case EddErrors.Error06
                Return "Result_value is required where detect_flag=Y. (6)"
            Case EddErrors.Error07
                Return "Cannot be less than the original concentration. (7)"
            Case EddErrors.Error08
                Return "Sys_loc_code is required where sample_type_code=AB, BD, FD, FDL, FR, FS, FSL, N, RD. (8)"
            Case EddErrors.Error09
                Return "Date cannot precede sample_date. (9)"
            Case EddErrors.Error10
                Return "Parent_sample_code is required where sample_type_code=BD, FD, FR, FS. (10)"
            Case EddErrors.Error11
                Return "Datum_start_date cannot be null"
            Case EddErrors.Error12
                Return "If the result_type is SUR or SC, the result_unit should be '%' "
            Case EddErrors.Error13
                Return "water_level_depth cannot be null if dry_indicator_yn not equal to 'Y'"
            Case EddErrors.Error14
                Return "horz_datum_code is required when coord_sys_desc or coord_type_code=LAT LONG. (14)"
            Case EddErrors.Error15
                Return "If analysis_location = FL or LB, then lab_name_code, qc_level, lab_sample_id, lab_matrix_code and dilution_factor are required. (15)"
            Case Else
                Return MyBase.ErrorMessage(err)
        End Select
    End Function
#End Region

#Region "AddDataHandlers"
    ''' <summary>
    ''' Gets the EDD tables and joins the check handlers to their events.
    ''' </summary>
    Public Overrides Sub AddDataHandlers(ByRef Efd As EDDFormatDefinition)
        ' Each name must match a table in the format definition, because every handler below
        ' dereferences these fields.
        Shell_SMP_v2 = Efd.Tables("Shell_SMP_v2")
        Shell_TRSQC_v2 = Efd.Tables("Shell_TRSQC_v2")
        Shell_LOC_v2 = Efd.Tables("Shell_LOC_v2")
        Shell_GWTR_v2 = Efd.Tables("Shell_GWTR_v2")
        Shell_FRES_v2 = Efd.Tables("Shell_FRES_v2")
        Shell_WELL_v2 = Efd.Tables("Shell_WELL_v2")



        ' add the error handlers for reporting purposes
        AddHandler Shell_SMP_v2.ColumnChanged, AddressOf CheckShell_SMP_v2
        ' Each table gets a single ColumnChanged handler that picks the checks to run from the
        ' changed column's name.
        AddHandler Shell_TRSQC_v2.ColumnChanged, AddressOf CheckShell_TRSQC_v2
        AddHandler Shell_LOC_v2.ColumnChanged, AddressOf CheckShell_LOC_v2
        AddHandler Shell_FRES_v2.ColumnChanged, AddressOf CheckShell_FRES_v2
        AddHandler Shell_WELL_v2.ColumnChanged, AddressOf CheckShell_WELL_v2
        ' ERR20 runs on RowChanged rather than ColumnChanged because its rule depends on the child
        ' test rows, not on any one sample column.
        AddHandler Shell_SMP_v2.RowChanged, AddressOf ERR20

        AddHandler Shell_GWTR_v2.ColumnChanged, AddressOf CheckShell_GWTR_v2

        ' ERR20 and ERR08_09_10 both dereference this relation, so its name must match the foreign
        ' key defined between the test/result and sample tables.
        Smp_TrsQc = CType(Shell_TRSQC_v2, EddTable).ParentRelations("FK_Shell_TRSQC_v2_Shell_SMP_v2")

    End Sub


    ''' <summary>
    ''' Sends a sample column change to every check whose rule reads that column. sample_type_code
    ''' feeds two rules, so both run. Column names are lower-cased first, so matching does not
    ''' depend on the case used in the format definition.
    ''' </summary>
    Private Sub CheckShell_SMP_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ERR19(e)
            Case "sample_type_code"
                ERR19(e)
                ERR21(e)
            Case "parent_sample_code"
                ERR21(e)
            Case "sample_date"
                ERR27(e)
            Case "sample_source"
                ERR27(e)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Sends a test/result column change to its checks. The three date columns share one check and
    ''' pass their own name so it knows which date to compare with sample_date. organic_yn is
    ''' matched but runs no check, the same as an unlisted column. analysis_location feeds both the
    ''' lab-field rule and the batch rule.
    ''' </summary>
    Private Sub CheckShell_TRSQC_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "reportable_result"
                ERR02(e)
            Case "lab_qualifiers"
                ERR02(e)
            Case "organic_yn"
            Case "analysis_date"
                ERR08_09_10(e, e.Column.ColumnName, Smp_TrsQc)
            Case "prep_date"
                ERR08_09_10(e, e.Column.ColumnName, Smp_TrsQc)
            Case "leachate_date"
                ERR08_09_10(e, e.Column.ColumnName, Smp_TrsQc)
            Case "result_value"
                ERR22(e)
            Case "detect_flag"
                ERR22(e)
                ERR23(e)
            Case "reporting_detection_limit"
                ERR23(e)
            Case "test_batch_id", "test_batch_type"
                ERR26(e)
            Case "analysis_location"
                ERR25(e)
                ERR26(e)
            Case "lab_name_code", "lab_sample_id", "lab_matrix_code", "dilution_factor", "qc_level"
                ERR25(e)
            Case "result_type_code", "result_unit"
                ERR30(e)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Location column changes. coord_type_code belongs to three rules, the LAT LONG datum rule, the
    ''' alternate coordinate group and the accuracy columns, so ERR32, ERR35 and ERR34 run for it.
    ''' </summary>
    Private Sub CheckShell_LOC_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", "datum_desc", "step_or_linear", "datum_collection_method_code"
                ERR29(e)
            Case "horz_datum_code", "coord_sys_desc"
                ERR32(e)
                ERR34(e)
            Case "coord_type_code"
                ERR32(e)
                ERR35(e)
                ERR34(e)
            Case "source_scale", "horz_accuracy_value", "horz_accuracy_unit", "horz_collect_method_code", "elev_accuracy_value", "elev_accuracy_unit", "elev_datum_code", "elev_collect_method_code", "verification_code", "reference_point", "geometric_type_code", "rank"
                ERR34(e)
            Case "alt_x_coord", "alt_y_coord", "identifier"
                ERR35(e)
            Case "depth_to_bottom_of_screen", "depth_to_top_of_screen"
                ERR28(e)

            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Well rows carry the same datum columns as location rows, so the same ERR29 check serves both
    ''' tables.
    ''' </summary>
    Private Sub CheckShell_WELL_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        '       Check Error 11
        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", "datum_desc", "step_or_linear", "datum_collection_method_code"
                ERR29(e)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' ERR31 pairs water_level_depth with dry_indicator_yn. ERR36 may write a padded
    ''' measurement_time back to the row, which raises ColumnChanged again and returns here once
    ''' more for the same column.
    ''' </summary>
    Private Sub CheckShell_GWTR_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "water_level_depth", "dry_indicator_yn"
                ERR31(e)
            Case "measurement_time"
                ERR36(e)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Only sample_time is checked on field-result rows, through the padding check ERR33.
    ''' </summary>
    Private Sub CheckShell_FRES_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sample_time"
                ERR33(e)
            Case Else
        End Select
    End Sub

#End Region

#Region " AddHandler "
    ''' <summary>
    ''' Flags reportable_result with Error02 when it is Yes in any case and lab_qualifiers is E, G,
    ''' P or R. Every other state clears the flag, so one call both raises and withdraws the error.
    ''' The grid handler refreshes each of the two cells when the other changes.
    ''' </summary>
    Private Sub ERR02(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' lab_qualifiers can't be E, G, P or R
        Const localQuals As String = "EGPR"
        With e.Row
            If Not IsDBNull(.Item("lab_qualifiers")) Then
                ' IndexOf looks for the upper-cased qualifier text inside EGPR. A single letter
                ' such as e matches, and so does a contiguous run such as GP, but BE does not
                ' because it is not a substring of EGPR.
                If localQuals.IndexOf(.Item("lab_qualifiers").ToUpper) >= 0 Then
                    ' Upper-casing before comparing with YES means yes, Yes and YES are all
                    ' treated as reportable.
                    If Not IsDBNull(.Item("reportable_result")) AndAlso .Item("reportable_result").ToUpper = "YES" Then
                        AddError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Error02)
                        ' Exit Sub is the only way past the removal below, which every
                        ' non-matching path reaches.
                        Exit Sub
                    End If
                End If
            End If
        End With
        RemoveError(e.Row, e.Row.Table.Columns("reportable_result"), EddErrors.Error02)
    End Sub

    ''' <summary>
    ''' Compares one test-row date (analysis_date, prep_date or leachate_date, named by date_field)
    ''' with the parent sample's sample_date and puts Error09 on that column when the test date is
    ''' earlier. The comparison is strictly less than, so a test dated the same day as its sample is
    ''' not flagged, while one a day earlier is.
    ''' </summary>
    Private Sub ERR08_09_10(ByVal e As DataColumnChangeEventArgs, ByVal date_field As String, ByVal relation As EddRelation)
        ' Skip if smp table has no rows. FK_check will assert.
        If Shell_SMP_v2.Rows.Count <= 0 Then Exit Sub
        With e.Row
            Try
                ' If we were called with an incorrect e.row value for the field, 
                ' we need to get the parent row for the parent table manually. 
                If sampleRow Is Nothing OrElse Not sampleRow.Item("sys_sample_code").ToString.Equals(.Item("sys_sample_code")) Then
                    ' The cached sampleRow is reused only when its sys_sample_code equals the test
                    ' row's. Otherwise the parent is fetched through the relation and cached for
                    ' later calls.
                    sampleRow = relation.GetParentRow(e.Row)
                    ' When no parent exists, the check stops without touching Error09. The cache
                    ' is now Nothing, so the next call looks the parent up again.
                    If sampleRow Is Nothing Then Exit Sub
                End If

                ' Both dates must be present; a null on either side takes the else branch and
                ' clears the error. If CDate cannot convert a stored value it throws into the
                ' Catch below, and the flag stays as it was.
                If Not IsDBNull(.Item(date_field)) AndAlso Not IsDBNull(sampleRow.Item("sample_date")) AndAlso CDate(.Item(date_field)) < CDate(sampleRow.Item("sample_date")) Then
                    AddError(e.Row, .Table.Columns(date_field), EddErrors.Error09)
                Else
                    RemoveError(e.Row, .Table.Columns(date_field), EddErrors.Error09)
                End If
            Catch ex As Exception
                'leaving because this will throw an error during nested processing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Applies the same strictly-earlier date rule as ERR08_09_10, but to a row that holds both
    ''' sample_date and analysis_date itself, so no parent lookup or shared cache is involved.
    ''' </summary>
    Friend Sub ERR08ForHistChem(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            Try
                If Not IsDBNull(.Item("sample_date")) AndAlso _
                   Not IsDBNull(.Item("analysis_date")) AndAlso _
                    CDate(.Item("analysis_date")) < CDate(.Item("sample_date")) Then
                    AddError(e.Row, .Table.Columns("analysis_date"), EddErrors.Error09)
                Else
                    RemoveError(e.Row, .Table.Columns("analysis_date"), EddErrors.Error09)
                End If
            Catch ex As Exception
                'Leaving blank to avoid exceptions during nested processing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Raises Error08 on sys_loc_code when the upper-cased sample_type_code is in the ERR19 list
    ''' and sys_loc_code is null. For example, type fd with no location is flagged, while type TB is
    ''' never flagged whatever its location.
    ''' </summary>
    Friend Sub ERR19(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' sys_loc_code is required when sample type in ("AB","BD","FD","FDL","FR", "FS","FSL","N","RD")
            If Not IsDBNull(.Item("sample_type_code")) AndAlso sampleTypeCode_for_ERR19.Contains(.Item("sample_type_code").ToUpper) AndAlso IsDBNull(.Item("sys_loc_code")) Then
                AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.Error08)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EddErrors.Error08)
            End If
        End With
    End Sub

    ''' <summary>
    ''' A sample must have a related test/result when test/result rows exist.
    ''' </summary>
    Public Sub ERR20(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        ' If there is no trs or qc parent, do not flag error here
        If Shell_TRSQC_v2.Rows.Count = 0 Then
            ' With no test/result rows at all the rule is not applied, so a sample file loaded on
            ' its own carries no Error04.
            RemoveError(e.Row, EddErrors.Error04)
        Else
            ' Attempt to get the child row for the current row
            If Smp_TrsQc.GetChildRows(e.Row).Length > 0 Then
                ' Child rows exist so we can remove the error.
                RemoveError(e.Row, EddErrors.Error04)
            Else
                ' No child rows so we need to add the error
                AddError(e.Row, EddErrors.Error04)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises Error10 on parent_sample_code when that column is null and the upper-cased sample
    ''' type is BD, FD, FR or FS. Filling the parent, or changing the type to one outside the list,
    ''' clears it. The grid handler refreshes each of the two cells when the other changes.
    ''' </summary>
    Friend Sub ERR21(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' parent_sample_code is required when sample type in ("BD","FD","FR","FS")
            If IsDBNull(.Item("parent_sample_code")) AndAlso Not IsDBNull(.Item("sample_type_code")) AndAlso sampleTypeCode_for_ERR21.Contains(.Item("sample_type_code").ToUpper) Then
                AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Error10)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EddErrors.Error10)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Puts Error06 on detect_flag, not on result_value, when detect_flag is Y, result_value is
    ''' null and result_type_code is TRG or TIC, all compared after upper-casing. Because the flag
    ''' sits on detect_flag, Grid_AfterCellUpdate refreshes detect_flag whenever result_value
    ''' changes.
    ''' </summary>
    Friend Sub ERR22(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            'result_value is required when detect_flag = "Y" and result_type_code = "TRG" or "TIC"
            If Not .IsNull("detect_flag") AndAlso Utilities.String.ToUpper(.Item("detect_flag")) = "Y" AndAlso _
            .IsNull("result_value") AndAlso Not .IsNull("result_type_code") AndAlso _
            (Utilities.String.ToUpper(.Item("result_type_code")) = "TRG" Or Utilities.String.ToUpper(.Item("result_type_code")) = "TIC") Then
                AddError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.Error06)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.Error06)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Puts Error05 on detect_flag when detect_flag is N, the result type is TRG, TIC or SC, and
    ''' reporting_detection_limit is null. A null result_type_code leaves sCode empty, which matches
    ''' none of the three, so the error is cleared.
    ''' </summary>
    Friend Sub ERR23(ByVal e As DataColumnChangeEventArgs)
        Dim sCode As String = String.Empty
        With e.Row
            If Not .IsNull("result_type_code") Then
                sCode = Utilities.String.ToUpper(.Item("result_type_code").ToString)
            End If

            'reporting_detection_limit is required when detect_flag is equal to "N" and when result_type_code = "TRG" or "TIC" or "SC"
            If Not .IsNull("detect_flag") AndAlso Utilities.String.ToUpper(.Item("detect_flag")) = "N" Then
                If (sCode = "TRG") OrElse (sCode = "TIC") OrElse (sCode = "SC") Then
                    If .IsNull("reporting_detection_limit") Then
                        AddError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.Error05)
                        ' Exit Sub is the only path that keeps the flag. Every other outcome
                        ' reaches the removal at the end.
                        Exit Sub
                    End If
                End If
            End If
        End With
        RemoveError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.Error05)
    End Sub

    ' check analysis_location = FL or LB then lab_name_code, qc_level, lab_sample_id, lab_matrix_code and dilution_factor are required. (15)

    Friend Sub ERR25(ByVal e As DataColumnChangeEventArgs)
        ' analysis_location is compared exactly, so fl or Lb do not count. A null location becomes
        ' an empty string through ToString and takes the else branch, which clears all five flags.
        If e.Row.Item("analysis_location").ToString.Equals("LB") OrElse e.Row.Item("analysis_location").ToString.Equals("FL") Then
            ' Each required column is flagged or cleared on its own, so one row can carry Error15
            ' on several columns at once, for example on both qc_level and dilution_factor.
            If e.Row.IsNull("lab_name_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Error15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Error15)
            End If

            If e.Row.IsNull("qc_level") Then
                AddError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Error15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Error15)
            End If

            If e.Row.IsNull("lab_sample_id") Then
                AddError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Error15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Error15)
            End If

            If e.Row.IsNull("lab_matrix_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Error15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Error15)
            End If

            If e.Row.IsNull("dilution_factor") Then
                AddError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Error15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Error15)
            End If
        Else
            ' Clearing all five stops old flags from lingering after analysis_location changes
            ' away from FL or LB.
            RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.Error15)
            RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.Error15)
            RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.Error15)
            RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.Error15)
            RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.Error15)
        End If
    End Sub

    ''' <summary>
    ''' Requires test_batch_id and test_batch_type when analysis_location is exactly FL or LB,
    ''' reporting Error66 on each missing column. ToString turns DBNull into an empty string, so a
    ''' null and a blank value both count as missing.
    ''' </summary>
    Friend Sub ERR26(ByVal e As DataColumnChangeEventArgs)
        ' test_batch_id is required when analysis_location = FL or LB.
        If (e.Row.Item("analysis_location").ToString = "FL" Or e.Row.Item("analysis_location").ToString = "LB") AndAlso e.Row.Item("test_batch_id").ToString = "" Then
            AddError(e.Row, e.Row.Table.Columns("test_batch_id"), EddErrors.Error66)
        Else : RemoveError(e.Row, e.Row.Table.Columns("test_batch_id"), EddErrors.Error66)
        End If

        ' test_batch_type is required when analysis_location = FL or LB.
        If (e.Row.Item("analysis_location").ToString = "FL" Or e.Row.Item("analysis_location").ToString = "LB") AndAlso e.Row.Item("test_batch_type").ToString = "" Then
            AddError(e.Row, e.Row.Table.Columns("test_batch_type"), EddErrors.Error66)
        Else : RemoveError(e.Row, e.Row.Table.Columns("test_batch_type"), EddErrors.Error66)
        End If
    End Sub

    ''' <summary>
    ''' sample_source is upper-cased before comparison, so lab or Lab also makes sample_date
    ''' required. The Error66 flag goes on sample_date, which the grid handler refreshes when
    ''' sample_source changes.
    ''' </summary>
    Friend Sub ERR27(ByVal e As DataColumnChangeEventArgs)
        ' sample_date is required where sample_source=LAB
        If Not e.Row.Item("sample_source") Is DBNull.Value AndAlso e.Row.Item("sample_source").ToString.ToUpper.Equals("LAB") Then
            ' sample_source equals "lab"
            If e.Row.IsNull(e.Row.Table.Columns("sample_date")) Then
                AddError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.Error66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.Error66)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.Error66)
        End If
    End Sub
    ''' <summary>
    ''' Flags depth_to_top_of_screen with Error66 when depth_to_bottom_of_screen is filled and the
    ''' top depth is null. The check runs on a change to either column, and the grid handler
    ''' refreshes the top cell when the bottom changes.
    ''' </summary>
    Friend Sub ERR28(ByVal e As DataColumnChangeEventArgs)
        With e.Row
            ' depth_to_bottom_of_screen
            If Not .Item("depth_to_bottom_of_screen") Is DBNull.Value AndAlso .Item("depth_to_top_of_screen") Is DBNull.Value Then
                AddError(e.Row, .Table.Columns("depth_to_top_of_screen"), EddErrors.Error66)
            Else
                RemoveError(e.Row, .Table.Columns("depth_to_top_of_screen"), EddErrors.Error66)
            End If
        End With
    End Sub

    ''' <summary>
    ''' When all five companion datum columns are null, no start date is needed. When any of them
    ''' holds a value, a null datum_start_date gets Error11; for example, setting only datum_unit
    ''' with no start date is flagged.
    ''' </summary>
    Friend Sub ERR29(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' datum_start_date is required when datum_value, datum_unit, datum_desc, step_or_linear or datum_collection_method_code contain valid values.
        If e.Row.IsNull("datum_value") AndAlso _
           e.Row.IsNull("datum_unit") AndAlso _
           e.Row.IsNull("datum_desc") AndAlso _
           e.Row.IsNull("step_or_linear") AndAlso _
           e.Row.IsNull("datum_collection_method_code") Then
            RemoveError(e.Row, e.Row.Table.Columns("datum_start_date"), EddErrors.Error11)
        Else
            If e.Row.IsNull("datum_start_date") Then
                AddError(e.Row, e.Row.Table.Columns("datum_start_date"), EddErrors.Error11)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("datum_start_date"), EddErrors.Error11)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags result_unit with Error12 when result_type_code equals SUR (case-sensitive) and
    ''' result_unit is not exactly %. A null result_unit becomes an empty string and is flagged.
    ''' </summary>
    Friend Sub ERR30(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' if the result_type is SUR, the result_unit should be '%'
        If Not e.Row.IsNull("result_type_code") AndAlso e.Row.Item("result_type_code").ToString.Equals("SUR") AndAlso Not e.Row.Item("result_unit").ToString.Equals("%") Then
            AddError(e.Row, e.Row.Table.Columns("result_unit"), EddErrors.Error12)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("result_unit"), EddErrors.Error12)
        End If
    End Sub
    ''' <summary>
    ''' Error13 on water_level_depth is cleared when a depth is given, or when dry_indicator_yn is
    ''' exactly Y. A null depth is flagged when the indicator is null, N, or lower-case y.
    ''' </summary>
    Friend Sub ERR31(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' 1. water_level_depth is required when dry_indicator_yn is not "Y"
        ' first check: if water_level_depth is NOT null
        If Not e.Row.IsNull("water_level_depth") Then
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.Error13)
            ' if water_level_depth is NULL
        Else
            ' 2. water_level_depth is NULL and dry_indicator_yn is not null and equal to "Y", then remove the error
            If e.Row.IsNull("water_level_depth") AndAlso Not e.Row.IsNull("dry_indicator_yn") AndAlso e.Row.Item("dry_indicator_yn").ToString.Equals("Y") Then
                RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.Error13)
            Else
                AddError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.Error13)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both coordinate columns are upper-cased and compared with LAT LONG, so either one set to lat
    ''' long makes horz_datum_code required with Error14. A null in either becomes an empty string
    ''' and does not match.
    ''' </summary>
    Friend Sub ERR32(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' if coord_sys_desc or coord_type_code = LAT LONG then horz_datum_code is required
        If e.Row.Item("coord_sys_desc").ToString.ToUpper = "LAT LONG" OrElse e.Row.Item("coord_type_code").ToString.ToUpper = "LAT LONG" Then
            If e.Row.Item("horz_datum_code") Is DBNull.Value Then
                AddError(e.Row, e.Row.Table.Columns("horz_datum_code"), EddErrors.Error14)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("horz_datum_code"), EddErrors.Error14)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("horz_datum_code"), EddErrors.Error14)
        End If
    End Sub

    ''' <summary>
    ''' Checks that the string value of the parameter is a time of the form [H]H:MM.
    ''' </summary>
    ''' <param name="value">The value to test for validity</param>
    ''' <returns>True if the provided value is a valid time string; otherwise, false.</returns>
    ''' <remarks>This function assumes the time is in a military time format such as 00:00 - 23:59</remarks>
    Private Function isValidTime(ByVal value As String) As Boolean
        ' Only the shape of the value is tested: two parts around one colon, an hour part of at
        ' most two characters and a minute part of exactly two. So 9:30 and 23:59 pass, while 930,
        ' 9:3 and 1:2:3 fail.
        Dim timeParts() As String = value.Split(":")
        If timeParts.Length = 2 AndAlso timeParts(0).Length <= 2 AndAlso timeParts(1).Length = 2 Then
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Prefixes the stored value in the column of the current row with a '0' character if
    ''' the column is populated with a string value in the format [H]H:MM.
    ''' </summary>
    Friend Sub ERR33(ByVal e As DataColumnChangeEventArgs)
        ' Error71 is only ever removed here, never added. A null or badly shaped sample_time
        ' leaves any existing Error71 as it was.
        With e.Row
            If Not .IsNull("sample_time") AndAlso isValidTime(.Item("sample_time").ToString) Then
                RemoveError(e.Row, e.Row.Table.Columns("sample_time"), EddErrors.Error71)
                Dim timeParts() As String = .Item("sample_time").ToString.Split(":")
                If timeParts.Length = 2 AndAlso timeParts(0).Length = 1 AndAlso timeParts(1).Length = 2 Then
                    ' Writing the padded value raises ColumnChanged again and reaches this method
                    ' a second time. For example, 7:45 becomes 07:45; on the second pass the hour
                    ' has two digits, so nothing further is written and the recursion stops.
                    .Item("sample_time") = "0" & .Item("sample_time")
                End If

            End If
        End With
    End Sub


    ''' <summary>
    ''' coord_sys_desc is upper-cased, and a null one becomes an empty string. So lat long in any
    ''' case switches the requirement off, while a null system leaves it on whenever coord_type_code
    ''' is null and any listed column is filled. Where it is off, ERR35 decides coord_type_code's
    ''' Error66, which both rules report.
    ''' </summary>
    Friend Sub ERR34(ByVal e As System.Data.DataColumnChangeEventArgs)
        '----------------------------------------------------------------
        ' if coord_type_code is null and coord_sys_desc is not LAT LONG, coord_type_code is required when
        ' source_scale, horz_accuracy_value, horz_accuracy_unit, horz_datum_code, horz_collect_method_code, elev_accuracy_value, elev_accuracy_unit, elev_datum_code, elev_collect_method_code, verification_code, reference_point, geometric_type_code or rank is populated.

        With e.Row
            If .Item("coord_type_code") Is DBNull.Value AndAlso .Item("coord_sys_desc").ToString.ToUpper <> "LAT LONG" Then
                ' check if one of the second group of fields is not null
                If .Item("source_scale") Is DBNull.Value AndAlso _
                    .Item("horz_datum_code") Is DBNull.Value AndAlso _
                    .Item("horz_accuracy_value") Is DBNull.Value AndAlso _
                    .Item("horz_accuracy_unit") Is DBNull.Value AndAlso _
                    .Item("horz_collect_method_code") Is DBNull.Value AndAlso _
                    .Item("elev_accuracy_value") Is DBNull.Value AndAlso _
                    .Item("elev_accuracy_unit") Is DBNull.Value AndAlso _
                    .Item("elev_datum_code") Is DBNull.Value AndAlso _
                    .Item("elev_collect_method_code") Is DBNull.Value AndAlso _
                    .Item("verification_code") Is DBNull.Value AndAlso _
                    .Item("reference_point") Is DBNull.Value AndAlso _
                    .Item("geometric_type_code") Is DBNull.Value AndAlso _
                    .Item("rank") Is DBNull.Value Then
                    ERR35(e)
                Else
                    AddError(e.Row, .Table.Columns("coord_type_code"), EddErrors.Error66)
                End If
            Else
                ERR35(e)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The four columns form an all-or-nothing group: when all are null every flag clears,
    ''' otherwise each null member gets Error66. For example, entering only alt_x_coord flags
    ''' alt_y_coord, coord_type_code and identifier.
    ''' </summary>
    Friend Sub ERR35(ByVal e As System.Data.DataColumnChangeEventArgs)
        '       alt_x_coord,  alt_y_coord, coord_type_code and identifier are required when any of them is populated.
        With e.Row
            If .Item("alt_x_coord") Is DBNull.Value AndAlso .Item("alt_y_coord") Is DBNull.Value AndAlso .Item("coord_type_code") Is DBNull.Value AndAlso .Item("identifier") Is DBNull.Value Then
                RemoveError(e.Row, .Table.Columns("alt_x_coord"), EddErrors.Error66)
                RemoveError(e.Row, .Table.Columns("alt_y_coord"), EddErrors.Error66)
                RemoveError(e.Row, .Table.Columns("coord_type_code"), EddErrors.Error66)
                RemoveError(e.Row, .Table.Columns("identifier"), EddErrors.Error66)
            Else
                If .IsNull("alt_x_coord") Then
                    AddError(e.Row, .Table.Columns("alt_x_coord"), EddErrors.Error66)
                Else
                    RemoveError(e.Row, .Table.Columns("alt_x_coord"), EddErrors.Error66)
                End If
                If .IsNull("alt_y_coord") Then
                    AddError(e.Row, .Table.Columns("alt_y_coord"), EddErrors.Error66)
                Else
                    RemoveError(e.Row, .Table.Columns("alt_y_coord"), EddErrors.Error66)
                End If
                If .IsNull("coord_type_code") Then
                    AddError(e.Row, .Table.Columns("coord_type_code"), EddErrors.Error66)
                Else
                    RemoveError(e.Row, .Table.Columns("coord_type_code"), EddErrors.Error66)
                End If
                If .IsNull("identifier") Then
                    AddError(e.Row, .Table.Columns("identifier"), EddErrors.Error66)
                Else
                    RemoveError(e.Row, .Table.Columns("identifier"), EddErrors.Error66)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Prefixes the stored value in the column of the current row with a '0' character if
    ''' the column is populated with a string value in the format [H]H:MM.
    ''' </summary>
    Friend Sub ERR36(ByVal e As DataColumnChangeEventArgs)
        ' Mirrors ERR33 for measurement_time: 6:05 is written back as 06:05, and the re-raised
        ' ColumnChanged then finds a two-digit hour and stops.
        With e.Row
            If Not .IsNull("measurement_time") AndAlso isValidTime(.Item("measurement_time").ToString) Then
                RemoveError(e.Row, e.Row.Table.Columns("measurement_time"), EddErrors.Error71)
                Dim timeParts() As String = .Item("measurement_time").ToString.Split(":")
                If timeParts.Length = 2 AndAlso timeParts(0).Length = 1 AndAlso timeParts(1).Length = 2 Then
                    .Item("measurement_time") = "0" & .Item("measurement_time")
                End If
            End If
        End With
    End Sub
#End Region

#Region " Grid Handlers "
    ''' <summary>
    ''' After a value is selected from the list in the column "cas_rn", the chemical name of the
    ''' selected list row will be copied to the column "chemical_name".
    ''' </summary>
    Public Overrides Sub Grid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' e is late bound, so Cell, Column, ValueList and SelectedRow are resolved at run time.
        ' Both the selected list row and the edited grid row must have a chemical_name cell.
        If e.Cell.Column.Key = "cas_rn" AndAlso e.Cell.Column.ValueList.SelectedRow IsNot Nothing Then
            Dim row As Object = e.Cell.Column.ValueList.SelectedRow
            e.Cell.Row.Cells.Item("chemical_name").Value = row.Cells.Item("chemical_name").Value
        End If
    End Sub

    ''' <summary>
    ''' After a cell is edited, edp.AfterCellUpdate runs for each cell whose rule reads the edited
    ''' column, so the error shown on that dependent cell is refreshed too. For example, clearing
    ''' result_value re-runs the update for detect_flag, where ERR22 reports. Any exception raised
    ''' while refreshing is caught and ignored, and the refreshes left in that case are skipped.
    ''' </summary>
    Public Overrides Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        Try
            Select Case e.Cell.Column.Key.ToLower
                Case "analysis_location"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("test_batch_type"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("test_batch_id"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_name_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("qc_level"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_sample_id"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_matrix_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("dilution_factor"))
                    Exit Sub
                Case "reportable_result"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("lab_qualifiers"))
                    Exit Sub
                Case "lab_qualifiers"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reportable_result"))
                    Exit Sub
                ' sys_loc_code and sample_type_code refresh each other because ERR19 reads both
                ' and reports on sys_loc_code.
                Case "sys_loc_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
                    Exit Sub
                Case "sample_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_sample_code"))
                    Exit Sub
                Case "parent_sample_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_type_code"))
                    Exit Sub
                Case "result_value"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detect_flag"))
                    Exit Sub
                Case "result_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_unit"))
                    Exit Sub
                Case "detect_flag"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("reporting_detection_limit"))
                    Exit Sub
                Case "reporting_detection_limit"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("detect_flag"))
                    Exit Sub
                Case "sample_source"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sample_date"))
                    Exit Sub
                Case "sample_date"
                    ' sample_date refreshes no other cell; its own rule is rechecked through the
                    ' column-change dispatch.
                    Exit Sub
                Case "datum_value", "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("datum_start_date"))
                    Exit Sub
                Case "depth_to_bottom_of_screen"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_to_top_of_screen"))
                    Exit Sub
                ' This case has no Exit Sub, which is harmless: a VB Select Case never falls
                ' through into the next case, so control simply leaves the Select.
                Case "coord_sys_desc"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("horz_datum_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_type_code"))
                Case "coord_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("horz_datum_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_x_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_y_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("identifier"))
                    Exit Sub
                ' Editing one alternate coordinate refreshes the whole group, including the edited
                ' cell itself, because ERR35 may add or remove flags on all four columns.
                Case "alt_x_coord", "alt_y_coord", "identifier"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_type_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_x_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("alt_y_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("identifier"))
                    Exit Sub
                ' These are the columns ERR34 inspects, so a change to any of them refreshes
                ' coord_type_code, where that rule reports.
                Case "source_scale", "horz_accuracy_value", "horz_accuracy_unit", "horz_datum_code", "horz_collect_method_code", "elev_accuracy_value", "elev_accuracy_unit", "elev_datum_code", "elev_collect_method_code", "verification_code", "reference_point", "geometric_type_code", "rank"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("coord_type_code"))
                    Exit Sub
                Case Else
            End Select
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "PopulatePostLab/Meas/Well and Creation code. "
    ''' <summary>
    ''' Decides whether a datum record is created. It returns True exactly when datum_start_date is
    ''' filled.
    ''' </summary>
    Public Function Populate_dt_measure_datum(ByVal eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("datum_start_date") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A target row is made when geo_sample_code is filled. Failing that, one is made when any of
    ''' the listed property columns holds a value. Every column named here must exist in the EDD
    ''' row, or DataRow.Item throws.
    ''' </summary>
    Public Function Populate_dt_static_props(ByVal eddRow As DataRow) As Boolean
        If Not eddRow.Item("geo_sample_code") Is DBNull.Value Then
            Return True
        Else
            If Not eddRow.Item("e") Is DBNull.Value OrElse _
            Not eddRow.Item("e_max") Is DBNull.Value OrElse _
            Not eddRow.Item("e_min") Is DBNull.Value OrElse _
            Not eddRow.Item("n") Is DBNull.Value OrElse _
            Not eddRow.Item("specific_gravity") Is DBNull.Value OrElse _
            Not eddRow.Item("w") Is DBNull.Value OrElse _
            Not eddRow.Item("opt_w") Is DBNull.Value OrElse _
            Not eddRow.Item("s") Is DBNull.Value OrElse _
            Not eddRow.Item("k") Is DBNull.Value OrElse _
            Not eddRow.Item("k_unit") Is DBNull.Value OrElse _
            Not eddRow.Item("unit_wt") Is DBNull.Value OrElse _
            Not eddRow.Item("sat_unit_wt") Is DBNull.Value OrElse _
            Not eddRow.Item("dry_unit_wt") Is DBNull.Value OrElse _
            Not eddRow.Item("dry_unit_wt_max") Is DBNull.Value OrElse _
            Not eddRow.Item("dry_unit_wt_min") Is DBNull.Value OrElse _
            Not eddRow.Item("density_unit") Is DBNull.Value OrElse _
            Not eddRow.Item("rel_density") Is DBNull.Value OrElse _
            Not eddRow.Item("rel_compaction") Is DBNull.Value OrElse _
            Not eddRow.Item("consistency") Is DBNull.Value OrElse _
            Not eddRow.Item("organic_carbon") Is DBNull.Value OrElse _
            Not eddRow.Item("organic_carbon_unit") Is DBNull.Value OrElse _
            Not eddRow.Item("material_type") Is DBNull.Value OrElse _
            Not eddRow.Item("geologic_unit_code") Is DBNull.Value Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Same pattern as Populate_dt_static_props: geo_sample_code alone is enough, or else any one
    ''' of the six limit and index columns.
    ''' </summary>
    Public Function Populate_dt_atterberg(ByVal eddRow As DataRow) As Boolean
        If Not eddRow.Item("geo_sample_code") Is DBNull.Value Then
            Return True
        Else
            If Not eddRow.Item("liquid_limit") Is DBNull.Value OrElse _
            Not eddRow.Item("plastic_limit") Is DBNull.Value OrElse _
            Not eddRow.Item("shrinkage_limit") Is DBNull.Value OrElse _
            Not eddRow.Item("flow_index") Is DBNull.Value OrElse _
            Not eddRow.Item("plasticity_index") Is DBNull.Value OrElse _
            Not eddRow.Item("activity") Is DBNull.Value Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks the company column from the table name, compared upper-cased, and returns its value
    ''' cut to the first 20 characters. For example, a 25-character lab_name_code comes back as its
    ''' first 20 characters; a null or shorter value is returned as stored.
    ''' </summary>
    Public Function HandleSubcontractorLongNames(ByVal eddRow As DataRow)
        Dim columnName As String
        Dim source As String = eddRow.Table.TableName.ToUpper

        Select Case source
            Case "Shell_LOC_v2".ToUpper
                columnName = "subcontractor_name_code"
            Case "Shell_TRSQC_v2".ToUpper
                columnName = "lab_name_code"
            Case "Shell_WELL_v2".ToUpper
                columnName = "construct_contractor"
        End Select
        ' AndAlso keeps the run-time length call from being made on DBNull.
        If Not eddRow.Item(columnName) Is DBNull.Value AndAlso eddRow(columnName).length() > 20 Then
            Return CStr(eddRow.Item(columnName)).Substring(0, 20)
        End If
        Return eddRow.Item(columnName)
    End Function

    ''' <summary>
    ''' Joins the date part, formatted yyyy-MM-dd, with the text of start_measure_time and parses
    ''' the result. A time of 14:30 therefore gives that date at 14:30. A null date returns Nothing,
    ''' which for DateTime is its default value.
    ''' </summary>
    Public Function GetStartMeasurementDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("start_measure_date") Then
            Return Nothing
        Else
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("start_measure_date")).ToString("yyyy-MM-dd"), eddRow("start_measure_time")))
        End If
    End Function

    ''' <summary>
    ''' Same date-and-time join as GetStartMeasurementDate, using end_measure_date and
    ''' end_measure_time.
    ''' </summary>
    Public Function GetEndMeasurementDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("end_measure_date") Then
            Return Nothing
        Else
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("end_measure_date")).ToString("yyyy-MM-dd"), eddRow("end_measure_time")))
        End If
    End Function


    ''' <summary>
    ''' Same join for the single measurement_date and measurement_time pair used by groundwater
    ''' rows.
    ''' </summary>
    Public Function GetMeasurementDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("measurement_date") Then
            Return Nothing
        Else
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("measurement_date")).ToString("yyyy-MM-dd"), eddRow("measurement_time")))
        End If
    End Function

#Region "Construction Event"
    ''' <summary>
    ''' Has a side effect: copies size into whichever size column the target has, SIZE first and
    ''' then EQUIP_SIZE. It returns remark for its own mapped column, with a null remark returned as
    ''' an empty string.
    ''' </summary>
    Public Function dt_equipment_size(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        If targetRow.Table.Columns.Contains("SIZE") Then
            targetRow.Item("SIZE") = eddRow.Item("size")
        ElseIf targetRow.Table.Columns.Contains("EQUIP_SIZE") Then
            targetRow.Item("EQUIP_SIZE") = eddRow.Item("size")
        End If
        If eddRow.IsNull("remark") Then
            Return String.Empty
        Else
            Return CStr(eddRow("remark"))
        End If
    End Function
#End Region

    ''' <summary>
    ''' A coordinate record is created when either alternate coordinate is filled; the other may be
    ''' null.
    ''' </summary>
    Public Function Populate_dt_coordinate(ByVal eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("alt_x_coord") OrElse Not eddRow.IsNull("alt_y_coord") Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Creates the company record only when a subcontractor name is given.
    ''' </summary>
    Public Function Populate_rt_company(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("subcontractor_name_code")
    End Function

    ''' <summary>
    ''' Same rule for the well construction contractor.
    ''' </summary>
    Function Populate_construct_contractor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("construct_contractor")
    End Function

    ''' <summary>
    ''' Same rule for the lab name on test/result rows.
    ''' </summary>
    Public Function Populate_lab_name_code(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_name_code")
    End Function
    ''' <summary>
    ''' Needs depth_to_top_of_screen plus at least one of depth_to_bedrock or top_casing_elev. A
    ''' screen depth with only top_casing_elev returns True; a bedrock depth with no screen depth
    ''' returns False.
    ''' </summary>
    Public Function Populate_dt_well_segment(ByVal eddRow As DataRow) As Boolean
        If eddRow.IsNull("depth_to_top_of_screen") OrElse (eddRow.IsNull("depth_to_bedrock") AndAlso eddRow.IsNull("top_casing_elev")) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' A well record is created when at least one of depth_to_bedrock or top_casing_elev is filled.
    ''' </summary>
    Public Function Populate_dt_well(ByVal eddRow As DataRow) As Boolean
        If eddRow.IsNull("depth_to_bedrock") AndAlso eddRow.IsNull("top_casing_elev") Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region " Macro Integration "
    ''' <summary>
    ''' Generates and returns the data in a format readable by the field macro.
    ''' </summary>
    ''' <param name="Efd">The EDD Format Definition</param>
    ''' <param name="Pkg">The EDDPackage containing the current connection to the database.</param>
    ''' <param name="TaskCode">The task code to match against the database.</param>
    ''' <param name="FieldOrLab">A string indicating whether to collect for the 'Field' macro or the 'Lab' macro.</param>
    ''' <returns>Returns the file name for the GUI to copy to the user's clipboard.</returns>
    Public Overrides Function PopulatePreSamplingEdd(ByVal Efd As EDDFormatDefinition, ByVal Pkg As EDDPackage, ByVal TaskCode As String, ByVal FieldOrLab As String) As String
        ' Selects the task's samples, joined to their field-sample rows, for the connected
        ' facility. Single quotes in the task code are doubled so the value stays inside its
        ' string literal.
        Dim sql As String = String.Format("select s.sys_sample_code, s.sample_name, s.matrix_code as sample_matrix_code, s.sample_type_code, s.sample_source, s.sample_date, " & _
            "s.sys_loc_code, fs.sampler, fs.sampling_company_code, s.task_code, s.remark as comment " & _
            "from dt_sample s inner join dt_field_sample fs on s.facility_id = fs.facility_id and s.sample_id = fs.sample_id " & _
            "where s.facility_id = {0} and s.task_code = '{1}' ", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))
        Dim Table As EddTable
        ' FieldOrLab is compared lower-cased. Any value other than field or lab loads nothing but
        ' still returns a file name.
        Select Case FieldOrLab.ToLower
            Case "field"
                Table = Efd.Tables("FieldSample_v1")
                ' Fill runs between InitializeLoad and FinalizeLoad, in the same order in both
                ' branches.
                Table.InitializeLoad()
                Pkg.Connection.Fill(Efd, Table.TableName, sql)
                Table.FinalizeLoad()
            Case "lab"
                Table = Efd.Tables("Shell_SMP_v2")
                Table.InitializeLoad()
                ' The lab load replaces s.sys_loc_code in the query text with a null column, so
                ' lab pre-sampling rows arrive with no location.
                Pkg.Connection.Fill(Efd, Table.TableName, sql.Replace("s.sys_loc_code", "null as sys_loc_code"))
                Table.FinalizeLoad()
        End Select

        ' The name joins the task code, FieldOrLab as passed in, the facility code and the format
        ' name, giving the form TASK_Lab.FACILITY.FORMAT.
        Return String.Format("{0}_{1}.{2}.{3}", TaskCode, FieldOrLab, Pkg.Connection.SelectedFacility.Code, Efd.Name)
    End Function
#End Region

#Region "specific logic for lookups and static files"
    ''' <summary>
    ''' Each conditional_ function decides whether one field-measurement record is created from its
    ''' source column. An empty or null value gives False and any other value gives True; the length
    ''' is read on the value's text.
    ''' </summary>
    Public Function conditional_temp(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("temperature").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_spcond(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("specific_conductance").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_do(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("dissolved_oxygen").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_ph(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("ph").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_orp(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("orp").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_turbidity(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("turbidity").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The three headspace_ columns follow the same empty-versus-filled rule as the functions
    ''' above.
    ''' </summary>
    Public Function conditional_h2s(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("headspace_h2s").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_lel(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("headspace_lel").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Function conditional_co2(ByVal eddRow As DataRow) As Boolean
        If eddRow.Item("headspace_co2").ToString.Length = 0 Then
            Return False
        End If
        Return True
    End Function

#End Region


#Region " Air "

    ''' <summary>
    ''' Converts the result and detection limit to MG/KG or MG/L
    ''' </summary>
    ''' <param name="eddrow">the data row from the EDD containing result, detection limit fields</param>
    ''' <param name="targetRow">the data row to be converted.  Contains result, detection limit fields</param>
    ''' <returns>The converted result_numeric</returns>
    Public Function ConvertUnits(ByVal eddrow As DataRow, ByVal targetRow As DataRow) As Object
        ' Writes the converted result and detection limits into targetRow and returns the
        ' converted result for the mapped column. ug/l and ug/kg are divided by 1000 into mg/l and
        ' mg/kg. ppb is divided by 1000 and labelled mg/l for a water matrix, mg/kg for SO and ppm
        ' otherwise. Any other unit passes through. For example, 250 ug/l becomes 0.25 mg/l.
        Dim resultUnit, detectionLimitUnit, labMatrixCode As String
        Dim resultValueIsNumeric, methodDetectionLimitIsNumeric, reportingDetectionLimitIsNumeric As Boolean
        Dim result_value, method_detection_limit, reporting_detection_limit As Double
        Dim converted_result_numeric, converted_mdl, converted_rdl As Object

        ' Getting original values
        resultValueIsNumeric = Double.TryParse(eddrow("result_value").ToString, Globalization.NumberStyles.Float, Nothing, result_value)
        ' The detection limits are parsed with NumberStyles.Any, which also accepts currency
        ' symbols and thousands separators; the result uses Float.
        methodDetectionLimitIsNumeric = Double.TryParse(eddrow("method_detection_limit").ToString, Globalization.NumberStyles.Any, Nothing, method_detection_limit)
        reportingDetectionLimitIsNumeric = Double.TryParse(eddrow("reporting_detection_limit").ToString, Globalization.NumberStyles.Any, Nothing, reporting_detection_limit)

        ' Converting Result Unit
        resultUnit = eddrow("result_unit").ToString
        ' Unit matching is exact and case-sensitive, so UG/L is not converted and falls to Case
        ' Else unchanged.
        Select Case resultUnit
            Case "ug/l"
                If resultValueIsNumeric Then
                    converted_result_numeric = result_value / 1000
                Else
                    converted_result_numeric = eddrow("result_value")
                End If
                targetRow("result_numeric") = converted_result_numeric
                targetRow("result_unit") = "mg/l"
            Case "ug/kg"
                If resultValueIsNumeric Then
                    converted_result_numeric = result_value / 1000
                Else
                    converted_result_numeric = eddrow("result_value")
                End If
                targetRow("result_numeric") = converted_result_numeric
                targetRow("result_unit") = "mg/kg"
            Case "ppb"
                labMatrixCode = eddrow("lab_matrix_code").ToString
                ' For example, 500 ppb with lab matrix WG becomes 0.5 mg/l; with SO it becomes 0.5
                ' mg/kg; with any other matrix it becomes 0.5 ppm.
                If (waterMatrix.Contains(labMatrixCode)) Then
                    If resultValueIsNumeric Then
                        converted_result_numeric = result_value / 1000
                    Else
                        converted_result_numeric = eddrow("result_value")
                    End If
                    targetRow("result_numeric") = converted_result_numeric
                    targetRow("result_unit") = "mg/l"
                ElseIf labMatrixCode.Equals("SO") Then
                    If resultValueIsNumeric Then
                        converted_result_numeric = result_value / 1000
                    Else
                        converted_result_numeric = eddrow("result_value")
                    End If
                    targetRow("result_numeric") = converted_result_numeric
                    targetRow("result_unit") = "mg/kg"
                Else
                    If resultValueIsNumeric Then
                        converted_result_numeric = result_value / 1000
                    Else
                        converted_result_numeric = eddrow("result_value")
                    End If
                    targetRow("result_numeric") = converted_result_numeric
                    targetRow("result_unit") = "ppm"
                End If
            ' An unknown unit keeps the parsed number, or the original value if it did not parse,
            ' together with the original unit.
            Case Else

                If resultValueIsNumeric Then
                    converted_result_numeric = result_value
                Else
                    converted_result_numeric = eddrow("result_value")
                End If
                targetRow("result_numeric") = converted_result_numeric
                targetRow("result_unit") = eddrow("result_unit")
        End Select

        ' Converting Detection Limit Unit
        detectionLimitUnit = eddrow("detection_limit_unit").ToString
        ' The detection limit unit is handled independently of the result unit, so a row can end
        ' with its result in mg/l while its limits stay in their own unit. For example, ug/kg
        ' limits of 5 and 10 become 0.005 and 0.01 mg/kg.
        Select Case detectionLimitUnit
            Case "ug/l"
                If methodDetectionLimitIsNumeric Then
                    converted_mdl = method_detection_limit / 1000
                Else
                    converted_mdl = eddrow("method_detection_limit")
                End If

                If reportingDetectionLimitIsNumeric Then
                    converted_rdl = reporting_detection_limit / 1000
                Else
                    converted_rdl = eddrow("reporting_detection_limit")
                End If

                targetRow("method_detection_limit") = converted_mdl
                targetRow("reporting_detection_limit") = converted_rdl
                targetRow("detection_limit_unit") = "mg/l"
            Case "ug/kg"
                If methodDetectionLimitIsNumeric Then
                    converted_mdl = method_detection_limit / 1000
                Else
                    converted_mdl = eddrow("method_detection_limit")
                End If

                If reportingDetectionLimitIsNumeric Then
                    converted_rdl = reporting_detection_limit / 1000
                Else
                    converted_rdl = eddrow("reporting_detection_limit")
                End If

                targetRow("method_detection_limit") = converted_mdl
                targetRow("reporting_detection_limit") = converted_rdl
                targetRow("detection_limit_unit") = "mg/kg"
            Case "ppb"
                labMatrixCode = eddrow("lab_matrix_code").ToString
                If (waterMatrix.Contains(labMatrixCode)) Then
                    If methodDetectionLimitIsNumeric Then
                        converted_mdl = method_detection_limit / 1000
                    Else
                        converted_mdl = eddrow("method_detection_limit")
                    End If

                    If reportingDetectionLimitIsNumeric Then
                        converted_rdl = reporting_detection_limit / 1000
                    Else
                        converted_rdl = eddrow("reporting_detection_limit")
                    End If

                    targetRow("method_detection_limit") = converted_mdl
                    targetRow("reporting_detection_limit") = converted_rdl
                    targetRow("detection_limit_unit") = "mg/l"
                ElseIf labMatrixCode.Equals("SO") Then
                    If methodDetectionLimitIsNumeric Then
                        converted_mdl = method_detection_limit / 1000
                    Else
                        converted_mdl = eddrow("method_detection_limit")
                    End If

                    If reportingDetectionLimitIsNumeric Then
                        converted_rdl = reporting_detection_limit / 1000
                    Else
                        converted_rdl = eddrow("reporting_detection_limit")
                    End If

                    targetRow("method_detection_limit") = converted_mdl
                    targetRow("reporting_detection_limit") = converted_rdl
                    targetRow("detection_limit_unit") = "mg/kg"
                Else
                    If methodDetectionLimitIsNumeric Then
                        converted_mdl = method_detection_limit / 1000
                    Else
                        converted_mdl = eddrow("method_detection_limit")
                    End If

                    If reportingDetectionLimitIsNumeric Then
                        converted_rdl = reporting_detection_limit / 1000
                    Else
                        converted_rdl = eddrow("reporting_detection_limit")
                    End If

                    targetRow("method_detection_limit") = converted_mdl
                    targetRow("reporting_detection_limit") = converted_rdl
                    targetRow("detection_limit_unit") = "ppm"

                End If

            ' An unrecognised unit copies both limits and the unit across as stored, with no
            ' parsing.
            Case Else
                targetRow("method_detection_limit") = eddrow("method_detection_limit")
                targetRow("reporting_detection_limit") = eddrow("reporting_detection_limit")
                targetRow("detection_limit_unit") = eddrow("detection_limit_unit")

        End Select
        ' The returned value is the same one written to result_numeric above.
        Return converted_result_numeric
    End Function

#End Region

#Region " Lab "
    ''' <summary>
    ''' A null reportable_result defaults to Yes; any stored text, including an empty string, is
    ''' returned as it is.
    ''' </summary>
    Public Function GetReportableResult(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("reportable_result") Then
            Return "Yes"
        Else
            Return eddRow("reportable_result")
        End If
    End Function

    ''' <summary>
    ''' A test batch is created only when both id and type are non-empty and analysis_location,
    ''' upper-cased, is FL or LB. So fl counts, while a null location returns False.
    ''' </summary>
    Public Function ConditionalCreateTestBatch(ByVal eddrow As DataRow, ByVal targetRow As DataRow) As Boolean
        If eddrow.IsNull("test_batch_id") OrElse eddrow.IsNull("test_batch_type") OrElse eddrow("test_batch_id").ToString.Length = 0 OrElse eddrow("test_batch_type").ToString.Length = 0 Then
            Return False
        ElseIf eddrow.IsNull("analysis_location") Then
            Return False
        ElseIf eddrow.Item("analysis_location").ToString.ToUpper.Equals("FL") OrElse eddrow.Item("analysis_location").ToString.ToUpper.Equals("LB") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A null test_batch_type becomes ANALYSIS; an empty string is returned unchanged.
    ''' </summary>
    Public Function GetTestBatchType(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("test_batch_type") Then
            Return "ANALYSIS"
        Else
            Return eddRow("test_batch_type")
        End If
    End Function

    ''' <summary>
    ''' A null test_batch_id becomes UNKNOWN; an empty string is returned unchanged.
    ''' </summary>
    Public Function GetTestBatchID(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("test_batch_id") Then
            Return "UNKNOWN"
        Else
            Return eddRow("test_batch_id")
        End If
    End Function

#End Region

#Region " Survey "
    ''' <summary>
    ''' Copies the accuracy and datum group through AddLatLongFields when coord_sys_desc is LAT
    ''' LONG, or when coord_type_code is null or anything other than LAT LONG. Only a
    ''' coord_type_code of LAT LONG with a different system skips the copy. elev_unit is returned
    ''' either way.
    ''' </summary>
    Public Function GetPrimaryElevUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If eddRow("coord_sys_desc").ToString.ToUpper = "LAT LONG" OrElse _
           eddRow.IsNull("coord_type_code") OrElse _
           eddRow("coord_type_code").ToString.ToUpper <> "LAT LONG" Then
            AddLatLongFields(eddRow, targetRow)
        End If

        Return eddRow("elev_unit")
    End Function

    ''' <summary>
    ''' Fills the secondary coordinate's group, plus observation_date, only when coord_type_code is
    ''' LAT LONG in any case. A null code becomes an empty string and skips the copy.
    ''' </summary>
    Public Function GetSecondaryElevUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If eddRow("coord_type_code").ToString.ToUpper = "LAT LONG" Then
            targetRow("observation_date") = eddRow("observation_date")
            AddLatLongFields(eddRow, targetRow)
        End If
        Return eddRow("elev_unit")
    End Function

    ''' <summary>
    ''' Copies thirteen columns by name, the same set ERR34 inspects, carrying values and DBNull
    ''' across as stored. Both rows must have every one of these columns.
    ''' </summary>
    Private Sub AddLatLongFields(ByVal eddRow As DataRow, ByVal targetRow As DataRow)

        With eddRow
            targetRow("source_scale") = .Item("source_scale")
            targetRow("horz_accuracy_value") = .Item("horz_accuracy_value")
            targetRow("horz_accuracy_unit") = .Item("horz_accuracy_unit")
            targetRow("horz_datum_code") = .Item("horz_datum_code")
            targetRow("horz_collect_method_code") = .Item("horz_collect_method_code")
            targetRow("elev_accuracy_value") = .Item("elev_accuracy_value")
            targetRow("elev_accuracy_unit") = .Item("elev_accuracy_unit")
            targetRow("elev_datum_code") = .Item("elev_datum_code")
            targetRow("elev_collect_method_code") = .Item("elev_collect_method_code")
            targetRow("verification_code") = .Item("verification_code")
            targetRow("reference_point") = .Item("reference_point")
            targetRow("geometric_type_code") = .Item("geometric_type_code")
            targetRow("rank") = .Item("rank")
        End With
    End Sub
#End Region

End Class
