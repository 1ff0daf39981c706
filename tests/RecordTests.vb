''' <summary>The functions that the format calls by name while the host builds target records.</summary>
Public Class RecordTests
    Private ReadOnly edd As New Edd
    Private ReadOnly handler As EQEDD_ShellHandler = edd.Handler

    ' The target tables, read from a database made from stubs/database.sql as the host reads them.
    Private Function Target(ByVal table As String, Optional ByVal database As String = Nothing) As DataRow
        ' Without a database, each call makes a fresh one, so the new row has the target table's
        ' columns but nothing to look up. GetTestID passes its own database so that lookups find
        ' the rows it inserted.
        Return New EDDPackage(If(database, Edd.NewDatabase)).Connection.ReadTables.Tables(table).NewRow
    End Function

    <Fact>
    Public Sub CreationConditions()
        ' An activity value without a geo_sample_code qualifies for an Atterberg record and a
        ' field sample, but not for static properties. Of the four Has checks, only HasTaskCode is
        ' true.
        Dim sample As DataRow = edd.Add("Shell_SMP_v2", "activity", "0.4", "task_code", "T1", "sampling_company_code", "ACME")
        Assert.True(handler.Populate_dt_atterberg(sample))
        Assert.False(handler.Populate_dt_static_props(sample))
        Assert.True(handler.PopulateFieldSample(sample))
        Assert.True(handler.HasTaskCode(sample))
        ' One OrElse assertion fails if any of the three checks is true, but does not say which
        ' one.
        Assert.False(handler.HasSamplingMethod(sample) OrElse handler.HasCOC(sample) OrElse handler.HasSDG(sample))
        ' A geo_sample_code reverses the sample-level results. Static properties and Atterberg are
        ' both created, while the field sample and task code checks are false. The method, chain
        ' of custody and delivery group columns make their checks true.
        Dim geo As DataRow = edd.Add("Shell_SMP_v2", "geo_sample_code", "G-1", "sampling_method", "grab", "chain_of_custody", "C-1", "sample_delivery_group", "D-1")
        Assert.True(handler.Populate_dt_static_props(geo) AndAlso handler.Populate_dt_atterberg(geo))
        Assert.False(handler.PopulateFieldSample(geo) OrElse handler.HasTaskCode(geo))
        Assert.True(handler.HasSamplingMethod(geo) AndAlso handler.HasCOC(geo) AndAlso handler.HasSDG(geo))

        ' Screen depth, casing elevation and an alternate coordinate each lead to their own
        ' record. Without a subcontractor or datum date, no company or measure datum record is
        ' made.
        Dim screen As DataRow = edd.Add("Shell_LOC_v2", "depth_to_top_of_screen", "10", "top_casing_elev", "101.2", "alt_y_coord", "32.7")
        Assert.True(handler.Populate_dt_well_segment(screen) AndAlso handler.Populate_dt_well(screen) AndAlso handler.Populate_dt_coordinate(screen))
        Assert.False(handler.Populate_rt_company(screen) OrElse handler.Populate_dt_measure_datum(screen))
        ' Bedrock depth alone still creates a well record, but no segment or coordinate. The
        ' subcontractor and datum date create the company and measure datum records.
        Dim bedrock As DataRow = edd.Add("Shell_LOC_v2", "depth_to_bedrock", "40", "subcontractor_name_code", "ACME", "datum_start_date", #1/1/2024#)
        Assert.False(handler.Populate_dt_well_segment(bedrock) OrElse handler.Populate_dt_coordinate(bedrock))
        Assert.True(handler.Populate_dt_well(bedrock) AndAlso handler.Populate_rt_company(bedrock) AndAlso handler.Populate_dt_measure_datum(bedrock))
        Assert.True(handler.Populate_construct_contractor(edd.Add("Shell_WELL_v2", "construct_contractor", "ACME")))
        Assert.False(handler.Populate_lab_name_code(edd.Add("Shell_TRSQC_v2")))

        ' Each entry is "method suffix:field column". For example, "h2s:headspace_h2s" calls
        ' conditional_h2s on a row whose headspace_h2s is set. An empty string and Nothing must
        ' both give False, and "1" gives True. Passing the name as the assertion message
        ' identifies which reading failed.
        For Each reading As String In {"temp:temperature", "spcond:specific_conductance", "do:dissolved_oxygen", "ph:ph", "orp:orp",
                                       "turbidity:turbidity", "h2s:headspace_h2s", "lel:headspace_lel", "co2:headspace_co2"}
            Dim name As String = "conditional_" & reading.Split(":")(0)
            Assert.False(CallByName(handler, name, CallType.Method, edd.Add("Shell_FRES_v2", reading.Split(":")(1), "")), name)
            Assert.False(CallByName(handler, name, CallType.Method, edd.Add("Shell_FRES_v2", reading.Split(":")(1), Nothing)), name)
            Assert.True(CallByName(handler, name, CallType.Method, edd.Add("Shell_FRES_v2", reading.Split(":")(1), "1")), name)
        Next
    End Sub

    <Fact>
    Public Sub TargetValues()
        Dim location As DataRow = edd.Add("Shell_LOC_v2", "subcontractor_name_code", "Northern Drilling and Geoprobe")
        ' The 30-character name is cut to its first 20 characters. ACME, at 4 characters, passes
        ' through unchanged. The location row is read from subcontractor_name_code and the well
        ' row from construct_contractor.
        Assert.Equal("Northern Drilling an", CStr(handler.HandleSubcontractorLongNames(location)))
        Dim well As DataRow = edd.Add("Shell_WELL_v2", "construct_contractor", "ACME", "size", "2in", "start_measure_date", #3/1/2024#,
                                      "start_measure_time", "9:30", "end_measure_date", #3/2/2024#, "end_measure_time", "16:45")
        Assert.Equal("ACME", CStr(handler.HandleSubcontractorLongNames(well)))
        ' The date column and the text time are combined. For example, 3/1 with "9:30" gives 9:30
        ' AM, and 3/2 with "16:45" gives 4:45 PM.
        Assert.Equal(#3/1/2024 9:30:00 AM#, handler.GetStartMeasurementDate(well))
        Assert.Equal(#3/2/2024 4:45:00 PM#, handler.GetEndMeasurementDate(well))
        Assert.Equal(#3/5/2024 7:45:00 AM#, handler.GetMeasurementDate(edd.Add("Shell_GWTR_v2", "measurement_date", #3/5/2024#, "measurement_time", "7:45")))
        ' With no measurement_date the result is Date.MinValue, even when a time is present.
        Assert.Equal(Date.MinValue, handler.GetMeasurementDate(edd.Add("Shell_GWTR_v2", "measurement_time", "7:45")))

        Dim equipment As DataRow = Target("dt_equipment")
        ' While remark is empty, the function returns "" and copies size into EQUIP_SIZE on the
        ' target row. Once remark is set, the remark is returned instead.
        Assert.Equal("", handler.dt_equipment_size(well, equipment))
        Assert.Equal("2in", CStr(equipment("EQUIP_SIZE")))
        edd.Edit(well, "remark", "PVC riser")
        Assert.Equal("PVC riser", handler.dt_equipment_size(well, equipment))

        Dim defaults As DataRow = edd.Add("Shell_TRSQC_v2", "analysis_location", "fl", "test_batch_id", "B-7")
        ' Unset reportable_result and test_batch_type default to "Yes" and "ANALYSIS". With those
        ' defaults no test batch is created, even with analysis_location and test_batch_id set.
        Assert.Equal("Yes", handler.GetReportableResult(defaults))
        Assert.Equal("ANALYSIS", handler.GetTestBatchType(defaults))
        Assert.False(handler.ConditionalCreateTestBatch(defaults, Nothing))
        edd.Edit(defaults, "reportable_result", "No", "test_batch_type", "PREP")
        Assert.Equal("No", handler.GetReportableResult(defaults))
        Assert.Equal("PREP", handler.GetTestBatchType(defaults))
        Assert.Equal("B-7", handler.GetTestBatchID(defaults))
        Assert.True(handler.ConditionalCreateTestBatch(defaults, Nothing))
        ' Clearing analysis_location and test_batch_id stops batch creation again, and the batch
        ' ID falls back to "UNKNOWN".
        edd.Edit(defaults, "analysis_location", Nothing, "test_batch_id", Nothing)
        Assert.False(handler.ConditionalCreateTestBatch(defaults, Nothing))
        Assert.Equal("UNKNOWN", handler.GetTestBatchID(defaults))
    End Sub

    <Theory>
    <InlineData("250", "ug/l", "WG", "0.25", "mg/l")>
    <InlineData("500", "ppb", "WG", "0.5", "mg/l")>
    <InlineData("500", "ppb", "SO", "0.5", "mg/kg")>
    <InlineData("500", "ppb", "AIR", "0.5", "ppm")>
    <InlineData("7", "mg/l", "WG", "7", "mg/l")>
    <InlineData("ND", "ug/kg", "SO", "ND", "mg/kg")>
    Public Sub ConvertUnits(ByVal value As String, ByVal unit As String, ByVal matrix As String, ByVal converted As String, ByVal convertedUnit As String)
        ' ug/l and ppb are divided by 1000 into mg/l, or into mg/kg for SO and ppm for AIR. For
        ' example, 250 ug/l becomes 0.25 mg/l. mg/l stays as it is. "ND" is not numeric and passes
        ' through, but its unit is still converted.
        Dim result As DataRow = edd.Add("Shell_TRSQC_v2", "result_value", value, "result_unit", unit, "lab_matrix_code", matrix,
                                        "method_detection_limit", "5", "reporting_detection_limit", "10", "detection_limit_unit", unit)
        Dim targetRow As DataRow = Target("dt_result")
        ' The invariant culture makes 0.25 print with a point whatever the machine's locale is.
        Assert.Equal(converted, Convert.ToString(handler.ConvertUnits(result, targetRow), Globalization.CultureInfo.InvariantCulture))
        Dim divided As Boolean = unit <> "mg/l"
        ' ItemArray pins the dt_result target to exactly these five columns in this order. The
        ' limits 5 and 10 are divided along with the result, becoming 0.005 and 0.01, whenever the
        ' unit is not mg/l.
        Assert.Equal({converted, convertedUnit, If(divided, "0.005", "5"), If(divided, "0.01", "10"), convertedUnit}, targetRow.ItemArray)
    End Sub

    <Fact>
    Public Sub ElevUnits()
        Dim latLong As DataRow = edd.Add("Shell_LOC_v2", "coord_type_code", "lat long", "rank", "1", "elev_unit", "ft", "observation_date", #6/1/2024#)
        Dim primary As DataRow = Target("dt_coordinate"), secondary As DataRow = Target("dt_coordinate")
        ' Both functions return elev_unit. For rank "1", only the secondary row receives rank and
        ' observation_date, and the primary row's rank stays null.
        Assert.Equal("ft", CStr(handler.GetPrimaryElevUnit(latLong, primary)))
        Assert.Equal("ft", CStr(handler.GetSecondaryElevUnit(latLong, secondary)))
        Assert.True(primary.IsNull("rank"))
        Assert.Equal({"1", #6/1/2024#}, {secondary("rank"), secondary("observation_date")})

        Dim other As DataRow = edd.Add("Shell_LOC_v2", "rank", "2")
        ' For rank "2", the primary row receives the rank, and the secondary row keeps the "1"
        ' written by the earlier call.
        handler.GetPrimaryElevUnit(other, primary)
        handler.GetSecondaryElevUnit(other, secondary)
        Assert.Equal(New Object() {"2", "1"}, {primary("rank"), secondary("rank")})
    End Sub

    <Fact>
    Public Sub GetTestID()
        Dim database As String = Edd.NewDatabase
        Edd.Insert(database, "dt_sample", 1, 10, "S-1", Nothing, Nothing, Nothing, Nothing, "2024-03-05", Nothing, Nothing, Nothing)
        Edd.Insert(database, "dt_test", 1, 100, 10, "8260B", "2024-03-06 11:00:00", "T", "INITIAL")
        Edd.Insert(database, "dt_test", 1, 101, 10, "FIELD MEASURE", "2024-03-05 08:15:00", "N", "INITIAL")
        Dim result As DataRow = edd.Add("Shell_TRSQC_v2", "sys_sample_code", "S-1", "lab_anl_method_name", "8260B", "analysis_date", #3/6/2024#,
                                        "analysis_time", "11:00", "total_or_dissolved", "T", "test_type", "INITIAL")
        ' The analysis date and time must combine to exactly the stored 2024-03-06 11:00 together
        ' with the method, fraction and test type. Moving the time to 10:30 finds no test, which
        ' is reported as -1.
        Assert.Equal(100, handler.GetTestID(result, Target("dt_result", database)))
        edd.Edit(result, "analysis_time", "10:30")
        Assert.Equal(-1, handler.GetTestID(result, Target("dt_result", database)))
        ' A field reading has no analysis columns. Its sample date and time, 3/5 8:15, match the
        ' FIELD MEASURE test, so the ID is 101.
        Dim reading As DataRow = edd.Add("Shell_FRES_v2", "sys_sample_code", "S-1", "sample_date", #3/5/2024#, "sample_time", "8:15")
        Assert.Equal(101, handler.GetTestID(reading, Target("dt_result", database)))
    End Sub

    <Theory>
    <InlineData("Field", "FieldSample_v1", "MW-1")>
    <InlineData("lab", "Shell_SMP_v2", Nothing)>
    Public Sub PopulatePreSamplingEdd(ByVal fieldOrLab As String, ByVal table As String, ByVal location As String)
        Dim database As String = Edd.NewDatabase
        Edd.Insert(database, "dt_facility", 1, "SITE-A")
        Edd.Insert(database, "dt_sample", 1, 10, "S-1", "MW-1-0305", "WG", "N", "Field", "2024-03-05", "MW-1", "T'1", "first round")
        Edd.Insert(database, "dt_sample", 1, 11, "S-2", "MW-2-0305", "WG", "N", "Field", "2024-03-05", "MW-2", "T'1", Nothing)
        Edd.Insert(database, "dt_sample", 2, 12, "S-3", "MW-3-0305", "WG", "N", "Field", "2024-03-05", "MW-3", "T'1", Nothing)
        Edd.Insert(database, "dt_field_sample", 1, 10, "J. Smith", "ACME")
        Edd.Insert(database, "dt_field_sample", 2, 12, "J. Smith", "ACME")

        ' The returned name joins the task code, "_", the field-or-lab value, the facility code
        ' and ".Shell_v2". The apostrophe in T'1 must survive both the lookup and the returned
        ' name.
        Assert.Equal("T'1_" & fieldOrLab & ".SITE-A.Shell_v2", handler.PopulatePreSamplingEdd(edd.Format, New EDDPackage(database, 1), "T'1", fieldOrLab))
        ' Only S-1 qualifies. S-2 has no field-sample row and S-3 belongs to facility 2, so
        ' exactly one row is written, to a table chosen by fieldOrLab.
        Dim row As DataRow = Assert.Single(edd.Format.Tables(table).Rows.Cast(Of DataRow))
        ' The stored text date 2024-03-05 arrives as a Date. sys_loc_code is filled only for the
        ' Field table and stays null for the lab table.
        Assert.Equal({"S-1", "MW-1-0305", "WG", #3/5/2024#, If(location, DBNull.Value), "J. Smith", "ACME", "first round"},
                     {row("sys_sample_code"), row("sample_name"), row("sample_matrix_code"), row("sample_date"), row("sys_loc_code"), row("sampler"), row("sampling_company_code"), row("comment")})
    End Sub
End Class
