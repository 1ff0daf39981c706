''' <summary>The checks that AddDataHandlers joins to the six tables, seen through the error store.</summary>
Public Class CheckTests
    ''' <summary>
    ''' xUnit builds a new CheckTests for each Fact, so each test starts with an empty format and a
    ''' fresh error store; Add writes each pair before and after Rows.Add, so checks on column
    ''' changes also run once the row is in its table.
    ''' </summary>
    Private ReadOnly edd As New Edd

    <Fact>
    Public Sub ClearingOneCodeOnAColumnLeavesTheOther()
        ' An N row of type TRG is expected to carry Error05 on detect_flag, and a Y row of type
        ' TIC Error06, each with no limit and no result value.
        Dim missingLimit As DataRow = edd.Add("Shell_TRSQC_v2", "detect_flag", "N", "result_type_code", "TRG")
        Dim missingValue As DataRow = edd.Add("Shell_TRSQC_v2", "detect_flag", "Y", "result_type_code", "TIC")
        Assert.Equal({EddErrors.Error05}, edd.Codes(missingLimit, "detect_flag"))
        Assert.Equal({EddErrors.Error06}, edd.Codes(missingValue, "detect_flag"))

        ' Filling the other row's column leaves each code in place: Error05 clears only with
        ' reporting_detection_limit, and Error06 only with result_value.
        edd.Edit(missingLimit, "result_value", "5")
        edd.Edit(missingValue, "reporting_detection_limit", "1")
        Assert.Equal({EddErrors.Error05}, edd.Codes(missingLimit, "detect_flag"))
        Assert.Equal({EddErrors.Error06}, edd.Codes(missingValue, "detect_flag"))

        edd.Edit(missingLimit, "reporting_detection_limit", "1")
        edd.Edit(missingValue, "result_value", "5")
        Assert.Empty(edd.Codes(missingLimit, "detect_flag"))
        Assert.Empty(edd.Codes(missingValue, "detect_flag"))
    End Sub

    <Fact>
    Public Sub SampleChecks()
        ' The lower-case fd still draws Error10 on parent_sample_code; at this point every
        ' expected code sits on a column, and none sits on the row itself.
        Dim sample As DataRow = edd.Add("Shell_SMP_v2", "sys_sample_code", "S-1", "sample_type_code", "fd", "sample_source", "lab")
        Assert.Equal({EddErrors.Error08}, edd.Codes(sample, "sys_loc_code"))
        Assert.Equal({EddErrors.Error10}, edd.Codes(sample, "parent_sample_code"))
        Assert.Equal({EddErrors.Error66}, edd.Codes(sample, "sample_date"))
        Assert.Empty(edd.Codes(sample))

        ' One Edit call writes its pairs in order, so a single call can settle three checks at
        ' once.
        edd.Edit(sample, "sys_loc_code", "MW-1", "parent_sample_code", "S-0", "sample_date", #3/5/2024#)
        Assert.Empty(edd.Codes(sample, "sys_loc_code"))
        Assert.Empty(edd.Codes(sample, "parent_sample_code"))
        Assert.Empty(edd.Codes(sample, "sample_date"))

        ' TB needs no location; ERR20 asks for a test only once the EDD has test rows.
        Dim blank As DataRow = edd.Add("Shell_SMP_v2", "sys_sample_code", "S-2", "sample_type_code", "TB")
        Assert.Empty(edd.Codes(blank, "sys_loc_code"))
        ' sample_source is written again after the test row for S-1 exists, so the sample rows are
        ' checked once more; only S-2, which has no test row, gets Error04 on the row itself.
        edd.Add("Shell_TRSQC_v2", "sys_sample_code", "S-1")
        edd.Edit(sample, "sample_source", "Field")
        edd.Edit(blank, "sample_source", "Field")
        Assert.Empty(edd.Codes(sample))
        Assert.Equal({EddErrors.Error04}, edd.Codes(blank))
    End Sub

    <Fact>
    Public Sub TestResultChecks()
        edd.Add("Shell_SMP_v2", "sys_sample_code", "S-1", "sample_date", #3/5/2024#)
        ' analysis_date falls a day before the sample's date and gives Error09; prep_date on the
        ' same day as the sample draws no code.
        Dim early As DataRow = edd.Add("Shell_TRSQC_v2", "sys_sample_code", "S-1", "analysis_date", #3/4/2024#, "prep_date", #3/5/2024#,
                                       "reportable_result", "yes", "lab_qualifiers", "g", "result_type_code", "SUR", "result_unit", "ug/l")
        Assert.Equal({EddErrors.Error09}, edd.Codes(early, "analysis_date"))
        Assert.Empty(edd.Codes(early, "prep_date"))
        Assert.Equal({EddErrors.Error02}, edd.Codes(early, "reportable_result"))
        Assert.Equal({EddErrors.Error12}, edd.Codes(early, "result_unit"))

        ' The reportable_result code clears here even though only lab_qualifiers and result_unit
        ' change; a % unit clears the Error12 that ug/l drew for a SUR row.
        edd.Edit(early, "analysis_date", #3/5/2024#, "lab_qualifiers", "BE", "result_unit", "%")
        Assert.Empty(edd.Codes(early, "analysis_date"))
        Assert.Empty(edd.Codes(early, "reportable_result"))
        Assert.Empty(edd.Codes(early, "result_unit"))

        ' With location LB, four lab columns get Error15, and a given test_batch_id makes
        ' test_batch_type required (Error66).
        Dim lab As DataRow = edd.Add("Shell_TRSQC_v2", "analysis_location", "LB", "lab_name_code", "ACME", "test_batch_id", "B-7")
        For Each column As String In {"qc_level", "lab_sample_id", "lab_matrix_code", "dilution_factor"}
            Assert.Equal({EddErrors.Error15}, edd.Codes(lab, column))
        Next
        Assert.Empty(edd.Codes(lab, "lab_name_code"))
        Assert.Equal({EddErrors.Error66}, edd.Codes(lab, "test_batch_type"))
        Assert.Empty(edd.Codes(lab, "test_batch_id"))

        ' Only FL and LB, as written, ask for the lab columns and the batch.
        edd.Edit(lab, "analysis_location", "lb")
        Assert.Empty(edd.Codes(lab, "qc_level"))
        Assert.Empty(edd.Codes(lab, "test_batch_type"))
    End Sub

    <Fact>
    Public Sub LocationAndWellChecks()
        ' A datum unit asks for datum_start_date (Error11), and the lower-case lat long asks for
        ' horz_datum_code (Error14); alt_x_coord asks for the other alternate columns but draws no
        ' code itself.
        Dim location As DataRow = edd.Add("Shell_LOC_v2", "datum_unit", "ft", "coord_sys_desc", "lat long", "alt_x_coord", "-96.8", "depth_to_bottom_of_screen", "20")
        Assert.Equal({EddErrors.Error11}, edd.Codes(location, "datum_start_date"))
        Assert.Equal({EddErrors.Error14}, edd.Codes(location, "horz_datum_code"))
        Assert.Equal({EddErrors.Error66}, edd.Codes(location, "depth_to_top_of_screen"))
        For Each column As String In {"alt_y_coord", "coord_type_code", "identifier"}
            Assert.Equal({EddErrors.Error66}, edd.Codes(location, column))
        Next
        Assert.Empty(edd.Codes(location, "alt_x_coord"))

        ' Passing Nothing stores DBNull, so the alternate coordinate is cleared and its Error66
        ' codes go with it.
        edd.Edit(location, "datum_start_date", #1/1/2024#, "horz_datum_code", "NAD83", "depth_to_top_of_screen", "10", "alt_x_coord", Nothing)
        For Each column As String In {"datum_start_date", "horz_datum_code", "depth_to_top_of_screen", "alt_y_coord", "coord_type_code", "identifier"}
            Assert.Empty(edd.Codes(location, column))
        Next
        ' Here an accuracy value alone asks for coord_type_code; naming the coordinate system in
        ' capitals clears that code.
        Dim accuracy As DataRow = edd.Add("Shell_LOC_v2", "horz_accuracy_value", "0.5")
        Assert.Equal({EddErrors.Error66}, edd.Codes(accuracy, "coord_type_code"))
        edd.Edit(accuracy, "coord_sys_desc", "LAT LONG")
        Assert.Empty(edd.Codes(accuracy, "coord_type_code"))
        Dim alternate As DataRow = edd.Add("Shell_LOC_v2", "alt_x_coord", "5")
        ' Writing every cell back, as LoadEdd does, leaves the Error66 that alt_x_coord asks for.
        For Each column As DataColumn In alternate.Table.Columns
            alternate(column) = alternate(column)
        Next
        Assert.Equal({EddErrors.Error66}, edd.Codes(alternate, "coord_type_code"))

        ' A step_or_linear value asks for datum_start_date, and clearing the value clears the
        ' code.
        Dim well As DataRow = edd.Add("Shell_WELL_v2", "step_or_linear", "step")
        Assert.Equal({EddErrors.Error11}, edd.Codes(well, "datum_start_date"))
        edd.Edit(well, "step_or_linear", Nothing)
        Assert.Empty(edd.Codes(well, "datum_start_date"))
    End Sub

    <Fact>
    Public Sub GroundwaterAndFieldResultChecks()
        ' 7:45 is expected back padded as 07:45, and a lower-case y still leaves Error13 on
        ' water_level_depth.
        Dim water As DataRow = edd.Add("Shell_GWTR_v2", "measurement_time", "7:45", "dry_indicator_yn", "y")
        Assert.Equal("07:45", CStr(water("measurement_time")))
        Assert.Equal({EddErrors.Error13}, edd.Codes(water, "water_level_depth"))
        edd.Edit(water, "dry_indicator_yn", "Y")
        Assert.Empty(edd.Codes(water, "water_level_depth"))

        Dim field As DataRow = edd.Add("Shell_FRES_v2", "sample_time", "8:15")
        Assert.Equal("08:15", CStr(field("sample_time")))
        ' A time without a colon is kept exactly as written, unpadded.
        edd.Edit(field, "sample_time", "815")
        Assert.Equal("815", CStr(field("sample_time")))
    End Sub

    <Fact>
    Public Sub ErrorMessages()
        Assert.Equal("Date cannot precede sample_date. (9)", edd.Handler.ErrorMessage(EddErrors.Error09))
        ' Error66 keeps the base handler's text, which is a sentence rather than the enum name.
        Assert.Equal(New EddCustomHandler().ErrorMessage(EddErrors.Error66), edd.Handler.ErrorMessage(EddErrors.Error66))
        Assert.NotEqual(EddErrors.Error66.ToString, edd.Handler.ErrorMessage(EddErrors.Error66))
    End Sub
End Class
