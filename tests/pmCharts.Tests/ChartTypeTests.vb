Imports ChartFX.WinForms

' The chart is a WinForms control: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Covers the chart-type list, each type's display string and the fallback to the empty chart.
''' </summary>
Public Class ChartTypeTests
    <Fact>
    Public Sub GetChartTypesListsEveryMemberByValueAndName()
        Dim charts As DataTable = New pmChart().GetChartTypes().Tables("Charts")
        Dim names As String() = [Enum].GetNames(GetType(pmChart.pexChartType))
        Assert.Equal(names.Length, charts.Rows.Count)
        For i = 0 To names.Length - 1
            ' Rows must follow declaration order, with Value equal to the index, so the enum's
            ' values must run 0, 1, 2 without gaps.
            Assert.Equal(i, charts.Rows(i)("Value"))
            Assert.Equal(names(i), charts.Rows(i)("Display"))
        Next
        ' Fixes VAMI as member 12, so adding a member before it fails here.
        Assert.Equal("VAMI", charts.Rows(12)("Display"))
    End Sub

    <Fact>
    Public Sub GetChartTypeStringNamesEveryTypeAndPutsTheSymbolIntoExcursions()
        Dim texts As New HashSet(Of String)
        For Each chartType As pmChart.pexChartType In [Enum].GetValues(GetType(pmChart.pexChartType))
            ' HashSet.Add returns False on a repeat, so two types sharing a string fail under that
            ' type's name.
            If chartType <> pmChart.pexChartType.EmptyChart Then Assert.True(texts.Add(pmChart.GetChartTypeString(chartType, "$")), chartType.ToString())
        Next
        Assert.Contains("€", pmChart.GetChartTypeString(pmChart.pexChartType.MaxAdvEx, "€"))
        Assert.Contains("€", pmChart.GetChartTypeString(pmChart.pexChartType.MaxFavEx, "€"))
        ' The symbol goes into both excursion amounts but not into the percentage.
        Assert.DoesNotContain("€", pmChart.GetChartTypeString(pmChart.pexChartType.MaxAdvExPct, "€"))
    End Sub

    <Fact>
    Public Sub GetChartTypeStringRejectsEmptyChartAndNonMembers()
        Assert.Equal("Unknown Chart Type", Assert.Throws(Of Exception)(Function() pmChart.GetChartTypeString(pmChart.pexChartType.EmptyChart, "$")).Message)
        ' Assert.Throws accepts only exactly Exception, for EmptyChart and for an undefined value
        ' like 99.
        Assert.Equal("Unknown Chart Type", Assert.Throws(Of Exception)(Function() pmChart.GetChartTypeString(CType(99, pmChart.pexChartType), "$")).Message)
    End Sub

    <Fact>
    Public Sub DisplayChartWithoutDataDrawsTheEmptyChart()
        Dim chart As New Chart
        Dim requested = pmChart.pexChartType.VAMI
        Call New pmChart().DisplayChart(requested, chart, Nothing)
        ' The type comes back rewritten to EmptyChart, so DisplayChart must take it by reference.
        Assert.Equal(pmChart.pexChartType.EmptyChart, requested)
        Assert.Equal(1, chart.Data.Series)
        Assert.False(chart.LegendBox.Visible)

        Dim ds As New DataSet
        ds.Tables.Add("VAMI").Columns.Add("VAMI", GetType(Double))
        requested = pmChart.pexChartType.VAMI
        ' A table with a column but no rows also counts as no data. Turning the legend on first
        ' shows that this path hides it.
        chart.LegendBox.Visible = True
        Call New pmChart().DisplayChart(requested, chart, ds)
        Assert.Equal(pmChart.pexChartType.EmptyChart, requested)
        Assert.False(chart.LegendBox.Visible)
    End Sub
End Class
