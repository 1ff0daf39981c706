' Finds the test that matches an EDD row, and reports which optional sample columns hold values.
' GetTestID builds a key from the EDD row and filters the dt_test view of the target data set by
' it. It returns the first matching test_id, or -1 when none match. Static locals keep the last
' key and its result, so consecutive rows with the same key skip the lookup.
Imports EarthSoft.EDP

Partial Public Class EQEDD_ShellHandler
    Inherits EddCustomHandler

    Public Function GetTestID(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Integer

        ' These static locals belong to each instance and hold the key and result of the previous
        ' call.
        Static TEST_CACHE_ID As Integer
        Static TEST_CACHE_ALTERNATE_KEY As EddCustomHandler.TestAlternateKey
        Dim tblTest As DataView
        Dim keys As EddCustomHandler.TestAlternateKey

        keys.sample_id = GetSampleId(eddRow, targetRow)
        ' Rows from Shell_FRES_v2 get a fixed method, fraction and test type, and the sample date
        ' takes the place of the analysis date.
        If eddRow.Table.TableName = "Shell_FRES_v2" Then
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


        If Not TEST_CACHE_ALTERNATE_KEY.Equals(keys) Then
            TEST_CACHE_ALTERNATE_KEY = keys

            Dim sbFilter As New System.Text.StringBuilder(255)
            sbFilter.Append("sample_id = '" & keys.sample_id & "' AND analytic_method = '" & keys.analytic_method.Replace("'", "''") & "' ")
            ' An optional criterion is left out when it is Date.MinValue or empty, so a blank
            ' fraction matches tests of any fraction.
            If Not keys.analysis_date.Equals(Date.MinValue) Then
                sbFilter.Append(" AND analysis_date = #" & keys.analysis_date.ToString("yyyy-MM-dd HH:mm:ss") & "# ")
            End If
            If keys.fraction.Length > 0 Then
                sbFilter.Append(" AND fraction = '" & keys.fraction.Replace("'", "''") & "' ")
            End If
            If keys.test_type.Length > 0 Then
                sbFilter.Append(" AND test_type = '" & keys.test_type.Replace("'", "''") & "' ")
            End If

            ' This replaces the filter on the table's shared default view, and when several tests
            ' match only the first is used.
            tblTest = targetRow.Table.DataSet.Tables("dt_test").DefaultView
            tblTest.RowFilter = sbFilter.ToString
            If tblTest.Count > 0 Then
                TEST_CACHE_ID = CInt(tblTest(0).Item("test_id"))
            Else
                TEST_CACHE_ID = -1
            End If
        End If


        Return TEST_CACHE_ID
    End Function

    Public Function PopulateFieldSample(ByVal eddRow As System.Data.DataRow) As Boolean
        ' True when either column has a value.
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

End Class
