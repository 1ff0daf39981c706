Imports EarthSoft
Imports EarthSoft.EDP
Imports EarthSoft.EDP.Checks
Imports EarthSoft.Common.Utilities
Imports System.Collections.Specialized

Public Class EQEDD_ShellHandler
    Inherits EddCustomHandler

    'Data
    Private sampleTypeCode_for_ERR21 As New StringCollection
    Private sampleTypeCode_for_ERR19 As New StringCollection
    Private Shell_SMP_v2 As DataTable
    Private Shell_TRSQC_v2 As DataTable
    Private Shell_LOC_v2 As DataTable
    Private Shell_GWTR_v2 As DataTable
    Private Shell_FRES_v2 As DataTable
    Private Shell_WELL_v2 As DataTable

    'Relation
    Private Smp_TrsQc As EddRelation

    Private sampleRow As DataRow
    Dim resultChecker As Result

    Dim waterMatrix As New StringCollection()

    ''' <summary>
    ''' The template refers to {0} through {4} and {6}, so String.Format needs at least seven
    ''' arguments. The argument at index 5 is not placed.
    ''' </summary>
    Const TEST_CRITERIA As String = "sys_sample_code = '{0}' AND lab_anl_method_name = '{1}' AND analysis_date = '{2}' AND " & _
                                    "analysis_time = '{3}' AND total_or_dissolved = '{4}' AND test_type = '{6}'"

    Public Sub New()

        ' These codes are compared against the upper-cased sample_type_code, so entries must be
        ' upper case. This list drives ERR21, which reports ERR10.
        sampleTypeCode_for_ERR21.Add("BD")
        sampleTypeCode_for_ERR21.Add("FD")
        sampleTypeCode_for_ERR21.Add("FR")
        sampleTypeCode_for_ERR21.Add("FS")

        ' This list drives ERR19, which reports ERR08 on sys_loc_code. Entries must be upper case.
        sampleTypeCode_for_ERR19.Add("AB")
        sampleTypeCode_for_ERR19.Add("BD")
        sampleTypeCode_for_ERR19.Add("FD")
        sampleTypeCode_for_ERR19.Add("FDL")
        sampleTypeCode_for_ERR19.Add("FR")
        sampleTypeCode_for_ERR19.Add("FS")
        sampleTypeCode_for_ERR19.Add("FSL")
        sampleTypeCode_for_ERR19.Add("N")
        sampleTypeCode_for_ERR19.Add("RD")

        ' ConvertUnits matches these against lab_matrix_code case-sensitively, so "Water" matches
        ' only that exact spelling.
        waterMatrix.AddRange(New String() {"Water", "WC", "WD", "WE", "WG", "WH", "WL", "WLF", "WO", "WP", "WQ", "WS", "WV", "WW", "WZ"})

        resultChecker = New Result(Me)
    End Sub

    ''' <summary>
    ''' The number in parentheses does not follow the enum name, for example ERR04 reads "(20)".
    ''' Codes not listed here, such as ERR66 and ERR71, take their text from the base class.
    ''' </summary>
    Public Overrides Function ErrorMessage(ByVal err As EDP.EddErrors) As String
        Select Case err
            Case EDP.EddErrors.ERR01
                Return "Reportable_result cannot be 'Yes' where organic_yn=Y and lab_qualifiers=B. (1)"
            Case EDP.EddErrors.ERR02
                Return "Reportable_result cannot be 'Yes' where lab_qualifiers=E, G, P, or R. (2)"
            Case EDP.EddErrors.ERR03
                Return "Measurement_date cannot precede calibration_date. (3)"
            Case EDP.EddErrors.ERR04
                Return "Sample must have related test/result. (20)"
            Case EDP.EddErrors.ERR05
                Return "Reporting_detection_limit cannot be null when detect_flag=N. (5)"
            Case EDP.EddErrors.ERR06
                Return "Result_value is required where detect_flag=Y. (6)"
            Case EDP.EddErrors.ERR07
                Return "Cannot be less than the original concentration. (7)"
            Case EDP.EddErrors.ERR08
                Return "Sys_loc_code is required where sample_type_code=AB, BD, FD, FDL, FR, FS, FSL, N, RD. (8)"
            Case EDP.EddErrors.ERR09
                Return "Date cannot precede sample_date. (9)"
            Case EDP.EddErrors.ERR10
                Return "Parent_sample_code is required where sample_type_code=BD, FD, FR, FS. (10)"
            Case EDP.EddErrors.ERR11
                Return "Datum_start_date cannot be null"
            Case EDP.EddErrors.ERR12
                Return "If the result_type is SUR or SC, the result_unit should be '%' "
            Case EDP.EddErrors.ERR13
                Return "water_level_depth cannot be null if dry_indicator_yn not equal to 'Y'"
            Case EDP.EddErrors.ERR14
                Return "horz_datum_code is required when coord_sys_desc or coord_type_code=LAT LONG. (14)"
            Case EDP.EddErrors.ERR15
                Return "If analysis_location = FL or LB, then lab_name_code, qc_level, lab_sample_id, lab_matrix_code and dilution_factor are required. (15)"
            Case Else
                Return MyBase.ErrorMessage(err)
        End Select

    End Function

    Public Overrides Sub AddDataHandlers(ByRef Efd As EDP.EddFormatDefinition)

        'Populate tables with data
        Shell_SMP_v2 = CType(Efd, DataSet).Tables("Shell_SMP_v2")
        Shell_TRSQC_v2 = CType(Efd, DataSet).Tables("Shell_TRSQC_v2")
        Shell_LOC_v2 = CType(Efd, DataSet).Tables("Shell_LOC_v2")
        Shell_GWTR_v2 = CType(Efd, DataSet).Tables("Shell_GWTR_v2")
        Shell_FRES_v2 = CType(Efd, DataSet).Tables("Shell_FRES_v2")
        Shell_WELL_v2 = CType(Efd, DataSet).Tables("Shell_WELL_v2")

        ' Each handler reads the table fields set above, so those assignments must come first.
        ' Smp_TrsQc is fetched at the end of this method, and a relation of that name must exist
        ' in the format definition for the TRSQC date checks to run.
        AddHandler Shell_SMP_v2.ColumnChanged, AddressOf CheckShell_SMP_v2
        AddHandler Shell_TRSQC_v2.ColumnChanged, AddressOf CheckShell_TRSQC_v2
        AddHandler Shell_LOC_v2.ColumnChanged, AddressOf CheckShell_LOC_v2
        AddHandler Shell_FRES_v2.ColumnChanged, AddressOf CheckShell_FRES_v2
        AddHandler Shell_WELL_v2.ColumnChanged, AddressOf CheckShell_WELL_v2

        '*** create row events, ectected rows code
        AddHandler Shell_SMP_v2.RowChanged, AddressOf ERR20

        'define additional handlers here
        AddHandler Shell_GWTR_v2.ColumnChanged, AddressOf CheckShell_GWTR_v2

        'Relations
        Smp_TrsQc = CType(Shell_TRSQC_v2, EddTable).ParentRelations("FK_Shell_TRSQC_v2_Shell_SMP_v2")

    End Sub

    Private Sub CheckShell_SMP_v2(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        ' Column names are lower-cased before matching, so every Case label must be lower case.
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ERR19(e)

            ' sample_type_code drives both the location rule (ERR19) and the parent rule (ERR21),
            ' so both run again.
            Case "sample_type_code"
                ERR19(e)
                ERR21(e)

            Case "parent_sample_code"
                ERR21(e)

            Case "sample_date"
                ERR27(e)

            Case "sample_source"
                ERR27(e)

        End Select
    End Sub

    Private Sub CheckShell_TRSQC_v2(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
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

            Case "lab_name_code", "lab_sample_id", _
            "lab_matrix_code", "dilution_factor", "qc_level"
                ERR25(e)

            Case "result_type_code", "result_unit"
                ERR30(e)

        End Select

    End Sub

    Private Sub CheckShell_LOC_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", _
             "datum_desc", "step_or_linear", "datum_collection_method_code"
                ERR29(e)
            Case "horz_datum_code", "coord_sys_desc"
                ERR32(e)
            Case "coord_type_code"
                ERR32(e)
                ERR35(e)
            Case "alt_x_coord", "alt_y_coord", "identifier"
                ERR35(e)
            Case "depth_to_bottom_of_screen", "depth_to_top_of_screen"
                ERR28(e)

        End Select
    End Sub

    Private Sub CheckShell_WELL_v2(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", _
             "datum_desc", "step_or_linear", "datum_collection_method_code"
                ERR29(e)
        End Select
    End Sub

    Private Sub CheckShell_GWTR_v2(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "water_level_depth", "dry_indicator_yn"
                ERR31(e)

            Case "measurement_time"
                ERR36(e)

        End Select
    End Sub

    Private Sub CheckShell_FRES_v2(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sample_time"
                ERR33(e)
        End Select
    End Sub

    'If the lab_qualifiers equal E, G, P or R, then the reportable_result can not be Yes
    Private Sub ERR02(ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim err As String = "EGPR"

        With e.Row
            ' IndexOf is a substring test against "EGPR", so a multi-letter qualifier such as "EG"
            ' or "GP" also matches. reportable_result is compared to "YES" case-insensitively.
            If .Item("lab_qualifiers") IsNot DBNull.Value AndAlso _
                err.IndexOf(.Item("lab_qualifiers").ToUpper) >= 0 AndAlso _
                .Item("reportable_result") IsNot DBNull.Value AndAlso _
                .Item("reportable_result").ToUpper = "YES" Then
                AddError(e.Row, e.Row.Table.Columns("reportable_result"), EDP.EddErrors.ERR02)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("reportable_result"), EDP.EddErrors.ERR02)
            End If

        End With
    End Sub

    'Analysis date, prep date and leachate_date should not be less than the sample date
    Private Sub ERR08_09_10(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal date_field As String, ByVal relation As EddRelation)
        ' With no sample rows there is no parent to compare against, so the check is skipped and
        ' existing errors stay.
        If Shell_SMP_v2.Rows.Count <= 0 Then
            Exit Sub
        End If

        With e.Row
            ' Any exception is swallowed and leaves the existing error state unchanged. This
            ' includes a value that cannot be converted to Date, or a relation that has not been
            ' set yet.
            Try
                ' sampleRow caches the parent sample of the last result row checked. The relation
                ' lookup runs again only when sys_sample_code differs from the cached row's code.
                ' When no parent is found, the column's ERR09 state is left as it was.
                If sampleRow Is Nothing OrElse Not sampleRow("sys_sample_code").ToString.Equals(.Item("sys_sample_code")) Then
                    sampleRow = relation.GetParentRow(e.Row)

                    If sampleRow Is Nothing Then
                        Exit Sub
                    End If
                End If

                If Not .Item(date_field) Is DBNull.Value AndAlso _
                Not sampleRow("sample_date") Is DBNull.Value AndAlso _
                CType(.Item(date_field), Date) < CType(sampleRow("sample_date"), Date) Then
                    ' Analysis, prep and leachate dates all report ERR09, whose text is "Date
                    ' cannot precede sample_date". The method name does not follow the error
                    ' codes.
                    AddError(e.Row, .Table.Columns(date_field), EDP.EddErrors.ERR09)
                Else
                    RemoveError(e.Row, .Table.Columns(date_field), EDP.EddErrors.ERR09)
                End If
            Catch ex As Exception
            End Try
        End With
    End Sub

    ' If EQuIS has updated the data then we can validate just like EQuIS
    Friend Sub ERR08ForHistChem(ByVal e As System.Data.DataColumnChangeEventArgs)

        With e.Row
            Try
                ' Both dates come from the same row here, so no parent lookup is needed.
                ' Conversion errors are swallowed and leave the state unchanged.
                If .Item("sample_date") IsNot DBNull.Value AndAlso _
                .Item("analysis_date") IsNot DBNull.Value AndAlso _
                CType(.Item("analysis_date"), Date) < CType(.Item("sample_date"), Date) Then
                    AddError(e.Row, .Table.Columns("analysis_date"), EDP.EddErrors.ERR09)
                Else
                    RemoveError(e.Row, .Table.Columns("analysis_date"), EDP.EddErrors.ERR09)
                End If
            Catch ex As Exception
            End Try
        End With

    End Sub

    Friend Sub ERR19(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' sample_type_code is upper-cased before the lookup, and the error lands on
            ' sys_loc_code as ERR08.
            If .Item("sample_type_code") IsNot DBNull.Value AndAlso _
            sampleTypeCode_for_ERR19.Contains(.Item("sample_type_code").ToUpper) AndAlso _
            .Item("sys_loc_code") Is DBNull.Value Then
                AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), EDP.EddErrors.ERR08)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), EDP.EddErrors.ERR08)
            End If
        End With
    End Sub

    'A Shell_SMP_v2 row must have a Shell_TRSQC_v2 row under it
    Public Sub ERR20(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        ' Only the sample row's own RowChanged runs this rule. Adding or removing a result row
        ' does not re-evaluate its parent until the parent row changes again. When the result
        ' table is empty, the error is cleared rather than raised.
        If Shell_TRSQC_v2.Rows.Count = 0 Then
            RemoveError(e.Row, EddErrors.ERR04)
        Else
            If Smp_TrsQc.GetChildRows(e.Row).Length > 0 Then
                RemoveError(e.Row, EddErrors.ERR04)
            Else
                AddError(e.Row, EddErrors.ERR04)
            End If
        End If
    End Sub

    'If the sample type is a Field Blank(BD), Dup(FD), Rinsate(FR) or
    'Field Split(FS) then parent_sample_code should not be null

    Friend Sub ERR21(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' The error lands on parent_sample_code as ERR10.
            If .Item("parent_sample_code") Is DBNull.Value AndAlso _
            .Item("sample_type_code") IsNot DBNull.Value AndAlso _
            sampleTypeCode_for_ERR21.Contains(.Item("sample_type_code").ToUpper) Then
                AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), EDP.EddErrors.ERR10)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), EDP.EddErrors.ERR10)
            End If
        End With
    End Sub

    'If the detect_flag is "Y" and the result_value is Null, then a value must be provided
    Friend Sub ERR22(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Only TRG and TIC results need a value. The error is placed on detect_flag, not on
            ' result_value.
            If Not .IsNull("detect_flag") AndAlso _
                   ToUpper(.Item("detect_flag")) = "Y" AndAlso _
                .IsNull("result_value") AndAlso _
                    Not .IsNull("result_type_code") AndAlso _
                   (ToUpper(.Item("result_type_code")) = "TRG" Or _
                    ToUpper(.Item("result_type_code")) = "TIC") Then
                AddError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.ERR06)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.ERR06)
            End If
        End With
    End Sub

    'if detect_flag is equal to 'N' then the reporting detection limit needs to be provided
    Friend Sub ERR23(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim resultTypeCode As String = String.Empty

        With e.Row
            If Not .IsNull("result_type_code") Then
                resultTypeCode = ToUpper(.Item("result_type_code").ToString)
            End If

            ' TRG, TIC and SC results are covered here, and the error is placed on detect_flag.
            If Not .IsNull("detect_flag") AndAlso _
               ToUpper(.Item("detect_flag")) = "N" AndAlso _
               (resultTypeCode = "TRG" OrElse resultTypeCode = "TIC" _
                OrElse resultTypeCode = "SC") AndAlso _
               .IsNull("reporting_detection_limit") Then
                AddError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.ERR05)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("detect_flag"), EddErrors.ERR05)
            End If
        End With

    End Sub

    'lab_name_code, qc_level, lab_sample_id, lab_matrix_code, dilution_factor required when analysis_location is FIELD or LAB
    Friend Sub ERR25(ByVal e As System.Data.DataColumnChangeEventArgs)

        ' analysis_location is compared case-sensitively. A null value reads as "" and clears all
        ' five ERR15 flags.
        If e.Row("analysis_location").ToString.Equals("LB") OrElse e.Row("analysis_location").ToString.Equals("FL") Then
            If e.Row.IsNull("lab_name_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.ERR15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.ERR15)
            End If

            If e.Row.IsNull("qc_level") Then
                AddError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.ERR15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.ERR15)
            End If

            If e.Row.IsNull("lab_sample_id") Then
                AddError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.ERR15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.ERR15)
            End If

            If e.Row.IsNull("lab_matrix_code") Then
                AddError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.ERR15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.ERR15)
            End If

            If e.Row.IsNull("dilution_factor") Then
                AddError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.ERR15)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.ERR15)
            End If

        Else
            RemoveError(e.Row, e.Row.Table.Columns("lab_name_code"), EddErrors.ERR15)
            RemoveError(e.Row, e.Row.Table.Columns("qc_level"), EddErrors.ERR15)
            RemoveError(e.Row, e.Row.Table.Columns("lab_sample_id"), EddErrors.ERR15)
            RemoveError(e.Row, e.Row.Table.Columns("lab_matrix_code"), EddErrors.ERR15)
            RemoveError(e.Row, e.Row.Table.Columns("dilution_factor"), EddErrors.ERR15)

        End If

    End Sub

    'batch_id and batch_type are required for FIELD and LAB analysis_location.  
    'others may not have either
    Friend Sub ERR26(ByVal e As System.Data.DataColumnChangeEventArgs)

        ' A null and an empty test_batch_id both read as "" and are treated alike. The same holds
        ' for test_batch_type below.
        If (e.Row("analysis_location").ToString = "FL" _
            Or e.Row("analysis_location").ToString = "LB") _
            AndAlso e.Row("test_batch_id").ToString = "" Then
            AddError(e.Row, e.Row.Table.Columns("test_batch_id"), EddErrors.ERR66)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("test_batch_id"), EddErrors.ERR66)
        End If

        If (e.Row("analysis_location").ToString = "FL" _
            Or e.Row("analysis_location").ToString = "LB") _
            AndAlso e.Row("test_batch_type").ToString = "" Then
            AddError(e.Row, e.Row.Table.Columns("test_batch_type"), EddErrors.ERR66)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("test_batch_type"), EddErrors.ERR66)
        End If
    End Sub

    Friend Sub ERR27(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Lab samples must carry a sample_date. sample_source is compared with "LAB"
        ' case-insensitively.
        If Not e.Row("sample_source") Is DBNull.Value AndAlso e.Row("sample_source").ToString().ToUpper().Equals("LAB") Then
            If e.Row.IsNull(e.Row.Table.Columns("sample_date")) Then
                AddError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.ERR66)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.ERR66)
            End If
        Else

            RemoveError(e.Row, e.Row.Table.Columns("sample_date"), EddErrors.ERR66)
        End If

    End Sub

    'depth_to_top_of_screen required when depth_to_bottom_of_screen has a value
    Friend Sub ERR28(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            If .Item("depth_to_bottom_of_screen") IsNot DBNull.Value AndAlso _
            .Item("depth_to_top_of_screen") Is DBNull.Value Then
                AddError(e.Row, .Table.Columns("depth_to_top_of_screen"), EDP.EddErrors.ERR66)
            Else
                RemoveError(e.Row, .Table.Columns("depth_to_top_of_screen"), EDP.EddErrors.ERR66)
            End If
        End With
    End Sub

    ' relationships between datum_value, datum_unit, datum_start_date, datum_desc, and step_or_linear
    Friend Sub ERR29(ByVal e As System.Data.DataColumnChangeEventArgs)

        ' This rule serves both the location and well tables, so both must have all six datum
        ' columns.
        If (Not e.Row.IsNull("datum_value") OrElse Not e.Row.IsNull("datum_unit") OrElse _
           Not e.Row.IsNull("datum_desc") OrElse Not e.Row.IsNull("step_or_linear") OrElse _
           Not e.Row.IsNull("datum_collection_method_code")) AndAlso _
           e.Row.IsNull("datum_start_date") Then
            AddError(e.Row, e.Row.Table.Columns("datum_start_date"), EddErrors.ERR11)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("datum_start_date"), EddErrors.ERR11)
        End If

    End Sub

    'If the result_type is 'SUR', the result_unit should be '%'
    Friend Sub ERR30(ByVal e As System.Data.DataColumnChangeEventArgs)

        ' Only "SUR" is checked, and case-sensitively. A null result_unit reads as "", which is
        ' not "%", so it raises ERR12.
        If Not e.Row.IsNull("result_type_code") AndAlso e.Row("result_type_code").ToString.Equals("SUR") AndAlso _
            Not e.Row("result_unit").ToString.Equals("%") Then

            AddError(e.Row, e.Row.Table.Columns("result_unit"), EDP.EddErrors.ERR12)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("result_unit"), EDP.EddErrors.ERR12)
        End If
    End Sub

    ' Water_level_depth is mandatory if dry_indicator_y is not Y
    Friend Sub ERR31(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' A present depth always clears ERR13. A missing depth is accepted only when
        ' dry_indicator_yn is exactly upper-case "Y".
        If Not e.Row.IsNull("water_level_depth") Then
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.ERR13)
        ElseIf e.Row.IsNull("water_level_depth") AndAlso Not e.Row.IsNull("dry_indicator_yn") AndAlso e.Row("dry_indicator_yn").ToString.Equals("Y") Then
            RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.ERR13)
        Else
            AddError(e.Row, e.Row.Table.Columns("water_level_depth"), EddErrors.ERR13)
        End If
    End Sub

    ' REQUIRED IF coord_sys_desc = LAT LONG OR coord_type_code = LAT LONG 
    Friend Sub ERR32(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Either column reading "LAT LONG", compared case-insensitively, makes horz_datum_code
        ' required.
        If e.Row.Item("coord_sys_desc").ToString.ToUpper = "LAT LONG" OrElse e.Row.Item("coord_type_code").ToString.ToUpper = "LAT LONG" Then
            If e.Row.Item("horz_datum_code") Is DBNull.Value Then
                AddError(e.Row, e.Row.Table.Columns("horz_datum_code"), EDP.EddErrors.ERR14)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("horz_datum_code"), EDP.EddErrors.ERR14)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("horz_datum_code"), EDP.EddErrors.ERR14)
        End If
    End Sub

    ' sample_time should be colon delimited 99:99 
    Friend Sub ERR33(ByVal e As System.Data.DataColumnChangeEventArgs)

        With e.Row
            ' This method only ever clears ERR71 and never sets it. A time that fails isValidTime
            ' keeps whatever ERR71 state it already had, and a null sample_time clears nothing.
            If Not .IsNull("sample_time") AndAlso isValidTime(.Item("sample_time").ToString) Then
                Dim s() As String
                RemoveError(e.Row, e.Row.Table.Columns("sample_time"), EDP.EddErrors.ERR71)
                s = .Item("sample_time").ToString().Split(":")

                'prepend the time with a 0
                If s.Length = 2 AndAlso s(0).Length = 1 AndAlso s(1).Length = 2 Then
                    ' Writing the padded value raises ColumnChanged for sample_time again. On that
                    ' second pass the hour already has two digits, so nothing more is written and
                    ' it stops after one extra call. For example, "9:05" becomes "09:05".
                    .Item("sample_time") = "0" & .Item("sample_time")
                End If
            End If
        End With


    End Sub

    ''' <summary>
    ''' Only the lengths of the parts are checked. There must be exactly one colon, an hour part of
    ''' at most two characters (an empty hour part also passes) and a minute part of exactly two.
    ''' Digits are not checked, so "ab:cd" passes while "9:5" and "123:45" fail.
    ''' </summary>
    Private Function isValidTime(value As String) As Boolean
        Dim s() As String
        s = value.Split(":")
        If s.Length = 2 AndAlso s(0).Length <= 2 AndAlso s(1).Length = 2 Then
            Return True
        Else
            Return False
        End If
    End Function


    ' If any of the following fields are populated, then coord_type_code is required
    Friend Sub ERR34(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' coord_type_code is required when any listed field is set, unless coord_sys_desc is
            ' already "LAT LONG" (any case) or coord_type_code has a value.
            If .Item("coord_type_code") Is DBNull.Value AndAlso .Item("coord_sys_desc").ToString.ToUpper <> "LAT LONG" Then
                'LAT LONG appings in coord_sys_desc should be mapped to coord_type_code
                'horz_datum_code is a pass thru element
                If .Item("source_scale") IsNot DBNull.Value OrElse _
                .Item("horz_datum_code") IsNot DBNull.Value OrElse _
                .Item("horz_accuracy_value") IsNot DBNull.Value OrElse _
                .Item("horz_accuracy_unit") IsNot DBNull.Value OrElse _
                .Item("horz_collect_method_code") IsNot DBNull.Value OrElse _
                .Item("elev_accuracy_value") IsNot DBNull.Value OrElse _
                .Item("elev_accuracy_unit") IsNot DBNull.Value OrElse _
                .Item("elev_datum_code") IsNot DBNull.Value OrElse _
                .Item("elev_collect_method_code") IsNot DBNull.Value OrElse _
                .Item("verification_code") IsNot DBNull.Value OrElse _
                .Item("reference_point") IsNot DBNull.Value OrElse _
                .Item("geometric_type_code") IsNot DBNull.Value OrElse _
                .Item("rank") IsNot DBNull.Value Then
                    AddError(e.Row, .Table.Columns("coord_type_code"), EDP.EddErrors.ERR66)
                Else
                    RemoveError(e.Row, .Table.Columns("coord_type_code"), EDP.EddErrors.ERR66)
                End If
            Else
                RemoveError(e.Row, .Table.Columns("coord_type_code"), EDP.EddErrors.ERR66)
            End If
        End With
    End Sub

    ' If any of these fields are populated then all should be populated, 
    ' EDD Upload Checklist: alt_x_coord, alt_y_coord, coord_type_code, identifier required
    Friend Sub ERR35(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            ' Once any one of the four is set, all four are required. When none is set, every flag
            ' is cleared.
            If .Item("alt_x_coord") IsNot DBNull.Value OrElse .Item("alt_y_coord") IsNot DBNull.Value OrElse _
           .Item("coord_type_code") IsNot DBNull.Value OrElse .Item("identifier") IsNot DBNull.Value Then

                If e.Row.IsNull("alt_x_coord") Then
                    AddError(e.Row, e.Row.Table.Columns("alt_x_coord"), EddErrors.ERR66)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("alt_x_coord"), EddErrors.ERR66)
                End If

                If e.Row.IsNull("alt_y_coord") Then
                    AddError(e.Row, e.Row.Table.Columns("alt_y_coord"), EddErrors.ERR66)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("alt_y_coord"), EddErrors.ERR66)
                End If

                If e.Row.IsNull("coord_type_code") Then
                    AddError(e.Row, e.Row.Table.Columns("coord_type_code"), EddErrors.ERR66)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("coord_type_code"), EddErrors.ERR66)
                End If

                If e.Row.IsNull("identifier") Then
                    AddError(e.Row, e.Row.Table.Columns("identifier"), EddErrors.ERR66)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("identifier"), EddErrors.ERR66)
                End If
            Else

                RemoveError(e.Row, e.Row.Table.Columns("alt_x_coord"), EddErrors.ERR66)
                RemoveError(e.Row, e.Row.Table.Columns("alt_y_coord"), EddErrors.ERR66)
                RemoveError(e.Row, e.Row.Table.Columns("coord_type_code"), EddErrors.ERR66)
                RemoveError(e.Row, e.Row.Table.Columns("identifier"), EddErrors.ERR66)
            End If
        End With
    End Sub


    ' measurement_time should be colon delimited  as 99:99 or 9:99
    Friend Sub ERR36(ByVal e As System.Data.DataColumnChangeEventArgs)

        'measurement_time should be colon delimited as 99:99 or 9:99 
        With e.Row
            ' As with sample_time, ERR71 is only cleared here, never set. A time that fails the
            ' format test, or a null time, leaves the existing state alone.
            If Not .IsNull("measurement_time") AndAlso isValidTime(.Item("measurement_time").ToString) Then
                Dim s() As String
                RemoveError(e.Row, e.Row.Table.Columns("measurement_time"), EDP.EddErrors.ERR71)
                s = .Item("measurement_time").ToString().Split(":")
                'prepend the time with a 0
                If s.Length = 2 AndAlso s(0).Length = 1 AndAlso s(1).Length = 2 Then
                    ' Writing the padded value raises ColumnChanged for measurement_time again.
                    ' The second pass finds a two-digit hour and writes nothing, so it stops after
                    ' one extra call. For example, "7:45" becomes "07:45".
                    .Item("measurement_time") = "0" & .Item("measurement_time")
                End If
            End If
        End With

    End Sub

    Public Overrides Sub Grid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Picking a CAS number from the drop-down copies its chemical_name into the same row.
        ' Nothing is copied when no list row is selected.
        If e.Cell.Column.Key = "cas_rn" Then
            If e.Cell.Column.ValueList.SelectedRow IsNot Nothing Then
                With e.Cell.Column.ValueList.SelectedRow
                    e.Cell.Row.Cells("chemical_name").Value = .Cells("chemical_name").Value
                End With
            End If
        End If
    End Sub

    Public Overrides Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        Try

            ' A change in this column affects the rules on the listed cells, so each is passed
            ' through AfterCellUpdate again. Any exception is swallowed, for example a cell key
            ' that the current table does not have.
            Select Case e.Cell.Column.Key.ToLower
                Case "analysis_location"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("test_batch_type"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("test_batch_id"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("lab_name_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("qc_level"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("lab_sample_id"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("lab_matrix_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("dilution_factor"))

                Case "reportable_result"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("lab_qualifiers"))

                Case "lab_qualifiers"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("reportable_result"))

                Case "sys_loc_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_type_code"))

                Case "sample_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_loc_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("parent_sample_code"))

                Case "parent_sample_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_type_code"))

                Case "result_value"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("detect_flag"))

                Case "result_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("result_unit"))

                Case "detect_flag"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("result_value"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("reporting_detection_limit"))

                Case "reporting_detection_limit"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("detect_flag"))

                Case "sample_source"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sample_date"))

                Case "sample_date"
                    'do nothing

                Case "datum_value", "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("datum_start_date"))

                Case "depth_to_bottom_of_screen"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_to_top_of_screen"))

                Case "coord_sys_desc"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("horz_datum_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("coord_type_code"))

                Case "coord_type_code"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("horz_datum_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("alt_x_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("alt_y_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("identifier"))

                Case "alt_x_coord", "alt_y_coord", "identifier"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("coord_type_code"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("alt_x_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("alt_y_coord"))
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("identifier"))

                Case "source_scale", "horz_accuracy_value", _
                "horz_accuracy_unit", "horz_datum_code", "horz_collect_method_code", "elev_accuracy_value", _
                "elev_accuracy_unit", "elev_datum_code", "elev_collect_method_code", "verification_code", _
                "reference_point", "geometric_type_code", "rank"
                    edp.AfterCellUpdate(sender, e.Cell.Row.Cells("coord_type_code"))

            End Select

        Catch ex As Exception

        End Try
    End Sub

    Public Function GetTestID(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Integer

        Static TEST_CACHE_ID As Integer
        Static TEST_CACHE_ALTERNATE_KEY As EddCustomHandler.TestAlternateKey
        Dim tblTest As DataView
        Dim keys As EddCustomHandler.TestAlternateKey

        keys.sample_id = GetSampleId(eddRow, targetRow)
        If eddRow.Table.TableName = "Shell_FRES_v2" Then
            ' Field readings carry no lab method, so the key uses fixed values, and the sample
            ' date stands in for the analysis date.
            keys.analytic_method = "FIELD MEASURE"
            keys.analysis_date = GetSampleDate(eddRow)
            keys.fraction = "N"
            keys.test_type = "INITIAL"
        Else
            keys.analytic_method = eddRow.Item("lab_anl_method_name").ToString
            keys.analysis_date = GetAnalysisDate(eddRow)
            keys.fraction = eddRow.Item("total_or_dissolved").ToString
            keys.test_type = eddRow("test_type").ToString
        End If


        ' The last key and its test_id are kept in Static locals, one pair per handler instance. A
        ' row whose key equals the previous one gets the cached id without reading dt_test again.
        If Not TEST_CACHE_ALTERNATE_KEY.Equals(keys) Then
            TEST_CACHE_ALTERNATE_KEY = keys

            Dim sbFilter As New System.Text.StringBuilder(255)
            sbFilter.Append("sample_id = '" & keys.sample_id & "' AND analytic_method = '" & keys.analytic_method.Replace("'", "''") & "' ")
            ' Date.MinValue marks a missing analysis date. The date clause is then left out, so a
            ' test on any date can match.
            If Not keys.analysis_date.Equals(Date.MinValue) Then
                ' DataView filters take dates between # signs. The fixed yyyy-MM-dd HH:mm:ss
                ' pattern keeps the literal independent of the current culture.
                sbFilter.Append(" AND analysis_date = #" & keys.analysis_date.ToString("yyyy-MM-dd HH:mm:ss") & "# ")
            End If
            If keys.fraction.Length > 0 Then
                sbFilter.Append(" AND fraction = '" & keys.fraction.Replace("'", "''") & "' ")
            End If
            If keys.test_type.Length > 0 Then
                sbFilter.Append(" AND test_type = '" & keys.test_type.Replace("'", "''") & "' ")
            End If

            tblTest = targetRow.Table.DataSet.Tables("dt_test").DefaultView
            ' The filter is set on the DefaultView of dt_test and is left in place after the
            ' lookup.
            tblTest.RowFilter = sbFilter.ToString
            If tblTest.Count > 0 Then
                TEST_CACHE_ID = CInt(tblTest(0).Item("test_id"))
            Else
                ' -1 means no test row matched the key.
                TEST_CACHE_ID = -1
            End If
        End If


        Return TEST_CACHE_ID
    End Function

    Public Function PopulateFieldSample(ByVal eddRow As System.Data.DataRow) As Boolean
        ' A field sample record is created when either sampling_reason or sampling_company_code is
        ' set.
        Return Not eddRow.IsNull("sampling_reason") OrElse Not eddRow.IsNull("sampling_company_code")
    End Function

    'hook into has_task_code
    Public Function HasTaskCode(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("task_code")
    End Function

    'Hook into pk/fk
    Public Function HasSamplingMethod(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("sampling_method")
    End Function

    Public Function HasCOC(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("chain_of_custody")
    End Function

    Public Function HasSDG(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("sample_delivery_group")
    End Function

    '********************************************************************************************************************
    'Begin populate conditions
    '********************************************************************************************************************
    Public Function Populate_dt_measure_datum(ByVal eddRow As System.Data.DataRow) As Boolean
        If Not eddRow.IsNull("datum_start_date") Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function Populate_dt_static_props(ByVal eddRow As System.Data.DataRow) As Boolean
        ' Any one populated property creates the row, and geo_sample_code alone is enough.
        If eddRow("geo_sample_code") IsNot DBNull.Value OrElse eddRow("e") IsNot DBNull.Value OrElse _
           eddRow("e_max") IsNot DBNull.Value OrElse eddRow("e_min") IsNot DBNull.Value OrElse _
           eddRow("n") IsNot DBNull.Value OrElse eddRow("specific_gravity") IsNot DBNull.Value OrElse _
           eddRow("w") IsNot DBNull.Value OrElse eddRow("opt_w") IsNot DBNull.Value OrElse _
           eddRow("s") IsNot DBNull.Value OrElse eddRow("k") IsNot DBNull.Value OrElse _
           eddRow("k_unit") IsNot DBNull.Value OrElse eddRow("unit_wt") IsNot DBNull.Value OrElse _
           eddRow("sat_unit_wt") IsNot DBNull.Value OrElse eddRow("dry_unit_wt") IsNot DBNull.Value OrElse _
           eddRow("dry_unit_wt_max") IsNot DBNull.Value OrElse eddRow("dry_unit_wt_min") IsNot DBNull.Value OrElse _
           eddRow("density_unit") IsNot DBNull.Value OrElse eddRow("rel_density") IsNot DBNull.Value OrElse _
           eddRow("rel_compaction") IsNot DBNull.Value OrElse eddRow("consistency") IsNot DBNull.Value OrElse _
           eddRow("organic_carbon") IsNot DBNull.Value OrElse eddRow("organic_carbon_unit") IsNot DBNull.Value OrElse _
           eddRow("material_type") IsNot DBNull.Value OrElse eddRow("geologic_unit_code") IsNot DBNull.Value Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Populate_dt_atterberg(ByVal eddRow As System.Data.DataRow) As Boolean
        ' Any one populated limit or index creates the row, and geo_sample_code alone is enough.
        If eddRow("geo_sample_code") IsNot DBNull.Value OrElse eddRow("liquid_limit") IsNot DBNull.Value OrElse _
           eddRow("plastic_limit") IsNot DBNull.Value OrElse eddRow("shrinkage_limit") IsNot DBNull.Value OrElse _
           eddRow("flow_index") IsNot DBNull.Value OrElse eddRow("plasticity_index") IsNot DBNull.Value OrElse _
           eddRow("activity") IsNot DBNull.Value Then
            Return True
        Else
            Return False
        End If
    End Function

    'Compare the subcontractor_name_code  column for the different tables and remove the long subcontractor name
    Public Function HandleSubcontractorLongNames(ByVal eddRow As System.Data.DataRow) As Object
        Dim subcontractor_name_code As String

        ' Each table keeps the company name in a different column. Only these three tables are
        ' mapped.
        Select Case eddRow.Table.TableName.ToUpper

            Case "Shell_LOC_v2".ToUpper
                subcontractor_name_code = "subcontractor_name_code"

            Case "Shell_TRSQC_v2".ToUpper
                subcontractor_name_code = "lab_name_code"

            Case "Shell_WELL_v2".ToUpper
                subcontractor_name_code = "construct_contractor"

        End Select

        ' Names longer than 20 characters are cut to their first 20, so a 25-character name loses
        ' its last 5.
        If eddRow(subcontractor_name_code) IsNot DBNull.Value AndAlso eddRow(subcontractor_name_code).length > 20 Then
            Return CStr(eddRow(subcontractor_name_code)).Substring(0, 20)
        Else
            Return eddRow(subcontractor_name_code)
        End If

    End Function
    Public Function GetStartMeasurementDate(ByVal eddRow As System.Data.DataRow) As Date
        If eddRow.IsNull("start_measure_date") Then
            ' Returning Nothing from a Date function yields Date.MinValue, not a null.
            Return Nothing
        Else
            ' The date part is reformatted as yyyy-MM-dd and the time text is appended. A time of
            ' "09:30" gives 9:30 on that day, and a null time leaves a trailing space that parses
            ' as midnight. A time Date.Parse cannot read throws.
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("start_measure_date")).ToString("yyyy-MM-dd"), eddRow("start_measure_time")))
        End If
    End Function

    Public Function GetEndMeasurementDate(ByVal eddRow As System.Data.DataRow) As Date
        If eddRow.IsNull("end_measure_date") Then
            Return Nothing
        Else
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("end_measure_date")).ToString("yyyy-MM-dd"), eddRow("end_measure_time")))
        End If
    End Function

    Public Function GetMeasurementDate(ByVal eddRow As System.Data.DataRow) As Date
        If eddRow.IsNull("measurement_date") Then
            Return Nothing
        Else
            Return Date.Parse(String.Format("{0} {1}", CDate(eddRow("measurement_date")).ToString("yyyy-MM-dd"), eddRow("measurement_time")))
        End If
    End Function

    Public Function dt_equipment_size(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As String
        ' Target schemas name the size column either SIZE or EQUIP_SIZE. If neither exists, size
        ' is not written and only the remark is returned.
        If targetRow.Table.Columns.Contains("SIZE") Then
            targetRow("SIZE") = eddRow("size")
        ElseIf targetRow.Table.Columns.Contains("EQUIP_SIZE") Then
            targetRow("EQUIP_SIZE") = eddRow("size")
        End If

        If eddRow.IsNull("remark") Then
            Return String.Empty
        Else
            Return eddRow("remark")
        End If

    End Function

    Public Function Populate_dt_coordinate(ByVal eddRow As System.Data.DataRow) As Boolean
        ' Either coordinate alone is enough to create a coordinate row.
        If Not eddRow.IsNull("alt_x_coord") OrElse Not eddRow.IsNull("alt_y_coord") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Populate_rt_company(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("subcontractor_name_code")
    End Function

    Public Function Populate_construct_contractor(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("construct_contractor")
    End Function


    Public Function Populate_lab_name_code(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("lab_name_code")
    End Function

    Public Function Populate_dt_well_segment(ByVal eddRow As System.Data.DataRow) As Boolean
        ' This repeats the condition of Populate_dt_well, so a segment is only created for a row
        ' that also creates a well.
        Return Not eddRow.IsNull("depth_to_top_of_screen") AndAlso (Not eddRow.IsNull("depth_to_bedrock") OrElse Not eddRow.IsNull("top_casing_elev"))
    End Function

    'Populate the dt_well table only if depth_to_bedrock or top_casing_elev columns have value 
    'Primary key on dt_WELL has these two columns
    Public Function Populate_dt_well(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("depth_to_bedrock") OrElse Not eddRow.IsNull("top_casing_elev")
    End Function

    '********************************************************************************************************************
    'End populate conditions
    '********************************************************************************************************************

    '********************************************************************************************************************
    'Begin Import Presampling EDD code
    '********************************************************************************************************************

    Public Overrides Function PopulatePreSamplingEdd(ByVal Efd As EDP.EddFormatDefinition, ByVal Pkg As EDP.EddPackage, ByVal TaskCode As String, ByVal FieldOrLab As String) As String

        ' The inner join loads only samples that also have a dt_field_sample row. Quotes in the
        ' task code are doubled for the SQL literal.
        Dim s As String = String.Format("select s.sys_sample_code, s.sample_name, s.matrix_code as sample_matrix_code, s.sample_type_code, s.sample_source, s.sample_date, " & _
                                        "s.sys_loc_code, fs.sampler, fs.sampling_company_code, s.task_code, s.remark as comment " & _
                                        "from dt_sample s inner join dt_field_sample fs on s.facility_id = fs.facility_id and s.sample_id = fs.sample_id " & _
                                        "where s.facility_id = {0} and s.task_code = '{1}' ", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))

        Dim fsTable As EddTable

        ' Any value other than field or lab, in any case, loads nothing but still returns a
        ' package name.
        Select Case FieldOrLab.ToLower
            Case "field"
                fsTable = CType(Efd, DataSet).Tables("FieldSample_v1")
                fsTable.InitializeLoad()
                Pkg.Connection.Fill(Efd, fsTable.TableName, s)
                fsTable.FinalizeLoad()

            Case "lab"
                fsTable = CType(Efd, DataSet).Tables("Shell_SMP_v2")
                fsTable.InitializeLoad()
                ' Lab packages get a null sys_loc_code. The Replace relies on "s.sys_loc_code"
                ' appearing in the query exactly as written above.
                Pkg.Connection.Fill(Efd, fsTable.TableName, s.Replace("s.sys_loc_code", "null as sys_loc_code"))
                fsTable.FinalizeLoad()
        End Select

        ' Task "T1", FieldOrLab "Lab", facility code "F1" and format "FMT" give "T1_Lab.F1.FMT".
        ' FieldOrLab keeps the caller's case.
        Return String.Format("{0}_{1}.{2}.{3}", TaskCode, FieldOrLab, Pkg.Connection.SelectedFacility.Code, Efd.Name)

    End Function

    ''' <summary>
    ''' The reading is created only when the value has a non-zero length. Each conditional_ function
    ''' below follows the same rule for its own column.
    ''' </summary>
    Public Function conditional_temp(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("temperature").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function conditional_spcond(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("specific_conductance").length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function conditional_do(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("dissolved_oxygen").length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    Public Function conditional_ph(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("ph").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function conditional_orp(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("orp").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function conditional_turbidity(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("turbidity").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function conditional_h2s(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("headspace_h2s").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function conditional_lel(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("headspace_lel").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function conditional_co2(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow("headspace_co2").length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    'added per #23165
    Public Function ConvertUnits(ByVal eddrow As DataRow, ByVal targetRow As DataRow) As Object

        Dim methodDectionLimitDbl As Double
        Dim reportingDectionLimitDbl As Double
        Dim isResultValueDbl As Boolean

        Dim methodDectionLimitValue As Object
        Dim reportingDectionLimitValue As Object
        Dim resultValue As Object
        Dim resultValueDbl As Double
        Dim methodDectionDbl As Boolean
        Dim reportingDectionDbl As Boolean

        Dim resultUnit As String
        Dim detectionLimitUnit As String
        Dim labMatrixCode As String

        ' A value that does not parse, including a null result, is copied as it stands instead of
        ' being divided.
        isResultValueDbl = System.Double.TryParse(eddrow.Item("result_value").ToString, System.Globalization.NumberStyles.Float, Nothing, resultValueDbl)

        resultUnit = eddrow.Item("result_unit").ToString
        ' Units are matched case-sensitively, so "UG/L" or "mg/L" falls through to the final
        ' branch and is copied unchanged. For example, 250 ug/l becomes 0.25 mg/l.
        If resultUnit = "ug/l" Then
            If isResultValueDbl Then
                resultValue = resultValueDbl / 1000
            Else
                'cannot be converted so value remains same
                resultValue = eddrow.Item("result_value")
            End If
            targetRow.Item("result_numeric") = resultValue
            targetRow.Item("result_unit") = "mg/l"
        ElseIf resultUnit = "ug/kg" Then
            If isResultValueDbl Then
                resultValue = resultValueDbl / 1000
            Else
                'cannot be converted so value remains same
                resultValue = eddrow.Item("result_value")
            End If
            targetRow.Item("result_numeric") = resultValue
            targetRow.Item("result_unit") = "mg/kg"
        ElseIf resultUnit = "ppb" Then
            ' lab_matrix_code is matched case-sensitively against waterMatrix. For ppb in a water
            ' matrix the number is kept as is and only the unit becomes mg/l.
            labMatrixCode = eddrow.Item("lab_matrix_code").ToString
            'if the matrix code is in 'WATER' codes then convert to mg/l
            If waterMatrix.Contains(labMatrixCode) Then
                If isResultValueDbl Then
                    resultValue = resultValueDbl
                Else
                    'cannot be converted so value remains same
                    resultValue = eddrow.Item("result_value")
                End If
                targetRow.Item("result_numeric") = resultValue
                targetRow.Item("result_unit") = "mg/l"
                'if the matrix code is 'Soil' then convert to mg/kg
            ElseIf labMatrixCode.Equals("SO") Then
                If isResultValueDbl Then
                    resultValue = resultValueDbl
                Else
                    'cannot be converted so value remains same
                    resultValue = eddrow.Item("result_value")
                End If
                targetRow.Item("result_numeric") = resultValue
                targetRow.Item("result_unit") = "mg/kg"
            Else
                'any other matrix code keep it in "ppm",
                If isResultValueDbl Then
                    ' In any other matrix, 250 ppb becomes 0.25 ppm.
                    resultValue = resultValueDbl / 1000
                Else
                    'can not be converted so value remains same
                    resultValue = eddrow.Item("result_value")
                End If


                targetRow.Item("result_numeric") = resultValue
                targetRow.Item("result_unit") = "ppm"
            End If
        Else
            If isResultValueDbl Then
                resultValue = resultValueDbl
            Else
                'cannot be converted so value remains same
                resultValue = eddrow.Item("result_value")
            End If
            targetRow.Item("result_numeric") = resultValue
            targetRow.Item("result_unit") = eddrow.Item("result_unit")

        End If

        'convert the detection limits also
        methodDectionDbl = System.Double.TryParse(eddrow.Item("method_detection_limit").ToString, Globalization.NumberStyles.Any, Nothing, methodDectionLimitDbl)
        ' The detection limits parse with NumberStyles.Any, which also accepts thousands
        ' separators and currency symbols. The result value above uses NumberStyles.Float. Both
        ' use the current culture.
        reportingDectionDbl = System.Double.TryParse(eddrow.Item("reporting_detection_limit").ToString, Globalization.NumberStyles.Any, Nothing, reportingDectionLimitDbl)

        detectionLimitUnit = eddrow.Item("detection_limit_unit").ToString

        ' The same unit rules apply to both limits through detection_limit_unit, which is
        ' converted independently of result_unit.
        If detectionLimitUnit = "ug/l" Then
            If methodDectionDbl Then
                'convert to mg/l
                methodDectionLimitValue = methodDectionLimitDbl / 1000

            Else
                'cannot be convered so value remain same
                methodDectionLimitValue = eddrow.Item("method_detection_limit")
            End If

            If reportingDectionDbl Then
                'convert to mg/l
                reportingDectionLimitValue = reportingDectionLimitDbl / 1000

            Else
                'cannot be convered so value remain same
                reportingDectionLimitValue = eddrow.Item("reporting_detection_limit")
            End If

            'assign the values back to target row and the detection limit unit also needs to be changed to mg/l from 'ug/l'
            targetRow.Item("method_detection_limit") = methodDectionLimitValue
            targetRow.Item("reporting_detection_limit") = reportingDectionLimitValue
            targetRow.Item("detection_limit_unit") = "mg/l"

        ElseIf detectionLimitUnit = "ug/kg" Then

            If methodDectionDbl Then
                'convert to mg/kg
                methodDectionLimitValue = methodDectionLimitDbl / 1000

            Else
                'cannot be convered so value remain same
                methodDectionLimitValue = eddrow.Item("method_detection_limit")
            End If

            If reportingDectionDbl Then
                'convert to mg/kg
                reportingDectionLimitValue = reportingDectionLimitDbl / 1000

            Else
                'cannot be convered so value remain same
                reportingDectionLimitValue = eddrow.Item("reporting_detection_limit")
            End If

            'assign the values back to target row and the detection limit unit also needs to be changed to mg/kg from 'ug/kg'
            targetRow.Item("method_detection_limit") = methodDectionLimitValue
            targetRow.Item("reporting_detection_limit") = reportingDectionLimitValue
            targetRow.Item("detection_limit_unit") = "mg/kg"

        ElseIf detectionLimitUnit = "ppb" Then
            labMatrixCode = eddrow.Item("lab_matrix_code").ToString
            'if the matrix code is in 'WATER' codes then convert to mg/l
            If waterMatrix.Contains(labMatrixCode) Then
                If methodDectionDbl Then
                    'make it mg/l
                    methodDectionLimitValue = methodDectionLimitDbl

                Else
                    methodDectionLimitValue = eddrow.Item("method_detection_limit")
                End If
                If reportingDectionDbl Then
                    'make it mg/l
                    reportingDectionLimitValue = reportingDectionLimitDbl

                Else
                    reportingDectionLimitValue = eddrow.Item("reporting_detection_limit")
                End If

                targetRow.Item("method_detection_limit") = methodDectionLimitValue
                targetRow.Item("reporting_detection_limit") = reportingDectionLimitValue
                targetRow.Item("detection_limit_unit") = "mg/l"


            ElseIf labMatrixCode.Equals("SO") Then
                If methodDectionDbl Then
                    'make it mg/kg
                    methodDectionLimitValue = methodDectionLimitDbl

                Else
                    methodDectionLimitValue = eddrow.Item("method_detection_limit")
                End If
                If reportingDectionDbl Then
                    'make it mg/kg
                    reportingDectionLimitValue = reportingDectionLimitDbl

                Else
                    reportingDectionLimitValue = eddrow.Item("reporting_detection_limit")
                End If

                targetRow.Item("method_detection_limit") = methodDectionLimitValue
                targetRow.Item("reporting_detection_limit") = reportingDectionLimitValue
                targetRow.Item("detection_limit_unit") = "mg/kg"


            Else
                If methodDectionDbl Then
                    'convert to ppm
                    methodDectionLimitValue = methodDectionLimitDbl / 1000

                Else
                    'cannot be convered so value remain same
                    methodDectionLimitValue = eddrow.Item("method_detection_limit")
                End If

                If reportingDectionDbl Then
                    'convert to ppm
                    reportingDectionLimitValue = reportingDectionLimitDbl / 1000

                Else
                    'cannot be convered so value remain same
                    reportingDectionLimitValue = eddrow.Item("reporting_detection_limit")
                End If

                'with the converted values 
                targetRow.Item("method_detection_limit") = methodDectionLimitValue
                targetRow.Item("reporting_detection_limit") = reportingDectionLimitValue
                targetRow.Item("detection_limit_unit") = "ppm"


            End If

        Else
            'it is already in compostable unit so no conversion needed
            targetRow.Item("method_detection_limit") = eddrow.Item("method_detection_limit")
            targetRow.Item("reporting_detection_limit") = eddrow.Item("reporting_detection_limit")
            targetRow.Item("detection_limit_unit") = eddrow.Item("detection_limit_unit")

        End If

        ' Only the result value is returned. The units and both limits have already been written
        ' into targetRow.
        Return resultValue

    End Function

    Public Function GetReportableResult(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("reportable_result") Then
            ' A missing reportable_result defaults to "Yes".
            Return "Yes"
        Else
            Return eddRow("reportable_result")
        End If
    End Function

    Public Function ConditionalCreateTestBatch(ByVal eddrow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Boolean
        ' A test batch needs both batch fields non-null and non-empty, and an analysis_location of
        ' FL or LB.
        If eddrow.IsNull("test_batch_id") OrElse eddrow.IsNull("test_batch_type") Then
            Return False
        ElseIf eddrow.Item("test_batch_id").ToString.Length = 0 OrElse eddrow.Item("test_batch_type").ToString.Length = 0 Then
            Return False
        ElseIf eddrow.IsNull("analysis_location") Then
            Return False
        ElseIf eddrow.Item("analysis_location").ToString.ToUpper.Equals("FL") OrElse eddrow.Item("analysis_location").ToString.ToUpper.Equals("LB") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetTestBatchType(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("test_batch_type") Then
            ' A missing batch type defaults to "ANALYSIS".
            Return "ANALYSIS"
        Else
            Return eddRow("test_batch_type")
        End If
    End Function

    Public Function GetTestBatchID(ByVal eddRow As DataRow) As String
        If eddRow.IsNull("test_batch_id") Then
            ' A missing batch id defaults to "UNKNOWN".
            Return "UNKNOWN"
        Else
            Return eddRow("test_batch_id")
        End If
    End Function

    Public Function GetPrimaryElevUnit(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Object
        ' GetPrimaryElevUnit copies the lat-long fields unless coord_type_code is "LAT LONG" while
        ' coord_sys_desc is not. GetSecondaryElevUnit copies them only when coord_type_code is
        ' "LAT LONG". When both columns hold "LAT LONG", both target rows get the fields.
        If eddRow.Item("coord_sys_desc").ToString.ToUpper = "LAT LONG" OrElse _
           (eddRow.IsNull("coord_type_code") OrElse eddRow.Item("coord_type_code").ToString.ToUpper <> "LAT LONG") Then
            AddLatLongFields(eddRow, targetRow)
        End If
        Return eddRow.Item("elev_unit")
    End Function

    Public Function GetSecondaryElevUnit(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Object
        If eddRow.Item("coord_type_code").ToString.ToUpper = "LAT LONG" Then
            targetRow.Item("observation_date") = eddRow.Item("observation_date")
            AddLatLongFields(eddRow, targetRow)
        End If
        Return eddRow.Item("elev_unit")
    End Function

    ''' <summary>
    ''' targetRow must have all thirteen columns. Values are copied as they stand, nulls included.
    ''' </summary>
    Private Sub AddLatLongFields(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow)

        With eddRow
            targetRow.Item("source_scale") = .Item("source_scale")
            targetRow.Item("horz_accuracy_value") = .Item("horz_accuracy_value")
            targetRow.Item("horz_accuracy_unit") = .Item("horz_accuracy_unit")
            targetRow.Item("horz_datum_code") = .Item("horz_datum_code")
            targetRow.Item("horz_collect_method_code") = .Item("horz_collect_method_code")
            targetRow.Item("elev_accuracy_value") = .Item("elev_accuracy_value")
            targetRow.Item("elev_accuracy_unit") = .Item("elev_accuracy_unit")
            targetRow.Item("elev_datum_code") = .Item("elev_datum_code")
            targetRow.Item("elev_collect_method_code") = .Item("elev_collect_method_code")
            targetRow.Item("verification_code") = .Item("verification_code")
            targetRow.Item("reference_point") = .Item("reference_point")
            targetRow.Item("geometric_type_code") = .Item("geometric_type_code")
            targetRow.Item("rank") = .Item("rank")
        End With
    End Sub

End Class
