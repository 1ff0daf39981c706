' Stand-in for the host's library (EarthSoft.EDP): the base of a format's custom handler, with the
' error codes that its checks put on the EDD's rows and the look-ups it offers while target records
' are built.
Namespace EarthSoft.EDP

    Public Enum EddErrors
        Error01
        Error02
        Error03
        Error04
        Error05
        Error06
        Error07
        Error08
        Error09
        Error10
        Error11
        Error12
        Error13
        Error14
        Error15
        Error66
        Error71
    End Enum

    Public Class EddCustomHandler

        ''' <summary>The key that identifies a dt_test row.</summary>
        Public Structure TestAlternateKey
            Public sample_id As Integer
            Public analytic_method As String
            Public analysis_date As Date
            Public fraction As String
            Public test_type As String
        End Structure

        ' The codes of each row, by column name; the row's own codes are kept under the empty name.
        Private ReadOnly store As New Dictionary(Of DataRow, Dictionary(Of String, List(Of EddErrors)))

        Public Overridable Function ErrorMessage(ByVal err As EddErrors) As String
            Select Case err
                Case EddErrors.Error66
                    Return "A required value is missing."
                Case EddErrors.Error71
                    Return "The time must be in the form HH:MM."
                Case Else
                    Return err.ToString
            End Select
        End Function

        Public Overridable Sub AddDataHandlers(ByRef Efd As EDDFormatDefinition)
        End Sub

        Public Overridable Sub Grid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        End Sub

        Public Overridable Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        End Sub

        Public Overridable Function PopulatePreSamplingEdd(ByVal Efd As EDDFormatDefinition, ByVal Pkg As EDDPackage, ByVal TaskCode As String, ByVal FieldOrLab As String) As String
            Return String.Empty
        End Function

        Public Sub AddError(ByVal row As DataRow, ByVal column As DataColumn, ByVal code As EddErrors)
            Dim codes As List(Of EddErrors) = Errors(row, column)
            If Not codes.Contains(code) Then codes.Add(code)
        End Sub

        Public Sub AddError(ByVal row As DataRow, ByVal code As EddErrors)
            AddError(row, Nothing, code)
        End Sub

        Public Sub RemoveError(ByVal row As DataRow, ByVal column As DataColumn, ByVal code As EddErrors)
            Errors(row, column).Remove(code)
        End Sub

        Public Sub RemoveError(ByVal row As DataRow, ByVal code As EddErrors)
            RemoveError(row, Nothing, code)
        End Sub

        ''' <summary>The codes on one column of a row, or on the row itself where column is Nothing.</summary>
        Public Function Errors(ByVal row As DataRow, Optional ByVal column As DataColumn = Nothing) As List(Of EddErrors)
            Dim columns As Dictionary(Of String, List(Of EddErrors)) = Nothing
            If Not store.TryGetValue(row, columns) Then
                columns = New Dictionary(Of String, List(Of EddErrors))
                store.Add(row, columns)
            End If
            Dim name As String = If(column Is Nothing, String.Empty, column.ColumnName)
            Dim codes As List(Of EddErrors) = Nothing
            If Not columns.TryGetValue(name, codes) Then
                codes = New List(Of EddErrors)
                columns.Add(name, codes)
            End If
            Return codes
        End Function

        ''' <summary>The sample_id of the dt_sample row beside targetRow that has the EDD row's sys_sample_code, or -1.</summary>
        Public Function GetSampleId(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
            For Each sample As DataRow In targetRow.Table.DataSet.Tables("dt_sample").Rows
                If sample("sys_sample_code").Equals(eddRow("sys_sample_code")) Then Return CInt(sample("sample_id"))
            Next
            Return -1
        End Function

        Public Function GetSampleDate(ByVal eddRow As DataRow) As Date
            Return DateWithTime(eddRow, "sample_date", "sample_time")
        End Function

        Public Function GetAnalysisDate(ByVal eddRow As DataRow) As Date
            Return DateWithTime(eddRow, "analysis_date", "analysis_time")
        End Function

        ' The date with the row's time added where it has one; Date.MinValue where the date is null.
        Private Shared Function DateWithTime(ByVal row As DataRow, ByVal dateColumn As String, ByVal timeColumn As String) As Date
            If row.IsNull(dateColumn) Then Return Date.MinValue
            Dim value As Date = CDate(row(dateColumn)).Date
            If row.Table.Columns.Contains(timeColumn) AndAlso Not row.IsNull(timeColumn) Then
                value = value.Add(TimeSpan.Parse(row(timeColumn).ToString, CultureInfo.InvariantCulture))
            End If
            Return value
        End Function
    End Class
End Namespace
