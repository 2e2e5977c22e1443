Imports ChartFX.WinForms

''' <summary>Builds the tables a caller hands to pmChart and reads back what the chart holds.</summary>
Friend Module ChartData
    Friend ReadOnly Day1 As Date = #1/31/2024#
    Friend ReadOnly Day2 As Date = #2/29/2024#

    ''' <summary>Adds a table whose columns take their types from their first value that is not null.</summary>
    Function AddTable(ds As DataSet, name As String, columns As String(), ParamArray rows As Object()()) As DataTable
        Dim table = ds.Tables.Add(name)
        For c = 0 To columns.Length - 1
            table.Columns.Add(columns(c), rows.Select(Function(r) r(c)).First(Function(v) v IsNot DBNull.Value).GetType())
        Next
        For Each row In rows
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>Adds the one-row Config table from name, value pairs.</summary>
    Function AddConfig(ds As DataSet, ParamArray pairs As Object()) As DataTable
        Dim names = Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) CStr(pairs(2 * i))).ToArray()
        Dim values = Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) pairs(2 * i + 1)).ToArray()
        Return AddTable(ds, "Config", names, values)
    End Function

    Function Draw(chartType As pmChart.pexChartType, ds As DataSet) As Chart
        Dim chart As New Chart
        Call New pmChart().DisplayChart(chartType, chart, ds)
        Return chart
    End Function

    Function SeriesTexts(chart As Chart) As String()
        Return Enumerable.Range(0, chart.Data.Series).Select(Function(i) chart.Series(i).Text).ToArray()
    End Function

    Function SeriesValues(chart As Chart, series As Integer) As Double()
        Return Enumerable.Range(0, chart.Data.Points).Select(Function(p) chart.Data(series, p)).ToArray()
    End Function

    Function SeriesX(chart As Chart, series As Integer) As Double()
        Return Enumerable.Range(0, chart.Data.Points).Select(Function(p) chart.Data.X(series, p)).ToArray()
    End Function
End Module
