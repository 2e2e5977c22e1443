Imports ChartFX.WinForms
Imports R = pmResources.Properties.Resources

''' <summary>Each chart family drawn from two rows through DisplayChart, then the error paths.</summary>
Public Class ChartBuilderTests
    ''' <summary>
    ''' The chart holds X values as doubles, so date-keyed series are compared against Day1 and Day2
    ''' in OLE Automation form.
    ''' </summary>
    Private ReadOnly Dates As Double() = {Day1.ToOADate(), Day2.ToOADate()}

    <Theory>
    <InlineData(pmChart.pexChartType.EquityCurvePerSymbol)>
    <InlineData(pmChart.pexChartType.EquityCurvePerSystemGroup)>
    Public Sub EquityPerSymbolHasOneSeriesPerLegendInAlphabeticalOrder(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' The value columns are e1 and e2, and Legends gives ID 1 to ZN and ID 2 to ES, so legend
        ' ID n names column en.
        AddTable(ds, "ChartValues", {R.STR_DATE, "e1", "e2"}, {Day1, 10.0, 20.0}, {Day2, 11.0, 22.0})
        AddTable(ds, "Legends", {"ID", "Legend"}, {1, "ZN"}, {2, "ES"})
        AddConfig(ds, "ChartTitle", "Equity", "CurrencySymbol", "€")
        Dim chart = Draw(chartType, ds)
        ' Series come out sorted by legend name, not by ID. ES (ID 2, column e2) is first with 20
        ' and 22, and ZN (ID 1, column e1) is second with 10 and 11.
        Assert.Equal({"ES", "ZN"}, SeriesTexts(chart))
        Assert.Equal({20.0, 22.0}, SeriesValues(chart, 0))
        Assert.Equal({10.0, 11.0}, SeriesValues(chart, 1))
        ' The dates end up as X labels in their default ToString form, while the axis label format
        ' is set to the date format resource.
        Assert.Equal({Day1.ToString(), Day2.ToString()}, chart.AxisX.Labels)
        Assert.Equal(R.STR_DATE_FORMAT, chart.AxisX.LabelsFormat.CustomFormat)
        Assert.Contains("€", chart.AxisY.LabelsFormat.CustomFormat)
        Assert.Equal("Equity", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub TotalPnlPerSymbolIsOneBarPerSymbolSortedBySymbol()
        Dim ds As New DataSet
        ' The rows arrive as ZN then ES.
        AddTable(ds, "ChartValues", {"Symbol", "PNL"}, {"ZN", -50.0}, {"ES", 100.0})
        AddConfig(ds, "ChartTitle", "P&L")
        Dim chart = Draw(pmChart.pexChartType.PNLPerSymbol, ds)
        Assert.Equal(1, chart.Data.Series)
        ' After the sort by symbol, each value stays with its own symbol: ES gets 100 and ZN gets
        ' -50. So whole rows are sorted, not only the label column.
        Assert.Equal({"ES", "ZN"}, chart.AxisX.Labels)
        Assert.Equal({100.0, -50.0}, SeriesValues(chart, 0))
        Assert.Equal(Gallery.Bar, chart.Gallery)
        Assert.Equal("P&L", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub DetailedEquityCurveHasCloseAndTradeMarkers()
        Dim ds As New DataSet
        ' Each trade column holds a value only on the rows where that event happened. The other
        ' cells are DBNull and are read as NaN, so those rows get no marker.
        AddTable(ds, "Equity", {R.STR_DATE, "Close", "TradeOpen", "TradeCloseWin", "TradeCloseLose"},
                 {Day1, 1000.0, 1000.0, DBNull.Value, 1000.0}, {Day2, 1100.0, DBNull.Value, 1100.0, DBNull.Value})
        ' CurrencySymbol is configured empty here.
        AddConfig(ds, "ChartTitle", "Equity", "InitialCapital", 1000.0, "CurrencySymbol", "")
        Dim chart = Draw(pmChart.pexChartType.DetailEquityCurve, ds)
        Assert.Equal({R.STR_CLOSING_EQUITY, R.STR_TRADE_OPEN, R.STR_WINNING_TRADE_CLOSE, R.STR_LOSING_TRADE_CLOSE}, SeriesTexts(chart))
        Assert.Equal({1000.0, 1100.0}, SeriesValues(chart, 0))
        ' Series 2 is the winning-close column: DBNull on the first row gives NaN, and the second
        ' row gives 1100.
        Assert.Equal({Double.NaN, 1100.0}, SeriesValues(chart, 2))
        Assert.Equal({1000.0, Double.NaN}, SeriesValues(chart, 3))
        Assert.Equal(2, chart.AxisX.Labels.Count)
        ' Even with the empty CurrencySymbol, the expected Y format is built with "$" in both
        ' places, so an empty symbol falls back to "$".
        Assert.Equal(String.Format(R.STR_CURRENCY_FORMAT, "$", "$"), chart.AxisY.LabelsFormat.CustomFormat)
        Assert.Equal("Equity", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.UnderwaterEquityWeekly)>
    <InlineData(pmChart.pexChartType.UnderwaterEquityMonthly)>
    <InlineData(pmChart.pexChartType.UnderwaterEquityDaily)>
    Public Sub UnderwaterEquityShowsDrawdownAndNewPeaksByPeriod(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' The same Underwater table serves the weekly, monthly and daily types. Its Period strings
        ' become the X labels as given.
        AddTable(ds, "Underwater", {"Period", R.STR_UNDERWATERPCT, R.STR_NEWPEAK}, {"2024-01", -0.05, 0.0}, {"2024-02", 0.0, 0.02})
        AddConfig(ds, "ChartTitle", "Underwater", "TimePeriod", "month", "MinimumX", 1.0, "MaximumX", 2.0)
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_DRAWDOWN, R.STR_NEW_EQUITY_PEAK}, SeriesTexts(chart))
        Assert.Equal({-0.05, 0.0}, SeriesValues(chart, 0))
        Assert.Equal({0.0, 0.02}, SeriesValues(chart, 1))
        Assert.Equal({"2024-01", "2024-02"}, chart.AxisX.Labels)
        ' The tooltip takes its period word from the TimePeriod config value, not from the chart
        ' type, so all three cases expect "month".
        Assert.Equal(String.Format(R.STR_EQUITY_PEAK_TOOLTIP, "month"), chart.ToolTipFormat)
        ' The X axis shows period labels, so MinimumX and MaximumX are not applied.
        Assert.True(Double.IsNaN(chart.AxisX.Min) AndAlso Double.IsNaN(chart.AxisX.Max))
        Assert.Equal("Underwater", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.TradeEfficiency)>
    <InlineData(pmChart.pexChartType.TradeEntryEfficiency)>
    <InlineData(pmChart.pexChartType.TradeExitEfficiency)>
    <InlineData(pmChart.pexChartType.TradeProfit)>
    Public Sub TradeDistributionCountsTradesPerRange(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' All four trade distribution types read the same Trades table: VRange gives the labels
        ' and VCount the bar heights. The integer counts 3 and 5 come back as the doubles 3.0 and
        ' 5.0.
        AddTable(ds, "Trades", {"VRange", "VCount"}, {"0-10%", 3}, {"10-20%", 5})
        AddConfig(ds, "ChartTitle", "Trades")
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_FREQUENCY}, SeriesTexts(chart))
        Assert.Equal({3.0, 5.0}, SeriesValues(chart, 0))
        Assert.Equal({"0-10%", "10-20%"}, chart.AxisX.Labels)
        Assert.Equal("Trades", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.OpenPositionNet)>
    <InlineData(pmChart.pexChartType.OpenPositionShort)>
    <InlineData(pmChart.pexChartType.OpenPositionLong)>
    <InlineData(pmChart.pexChartType.OpenPositionGross)>
    Public Sub OpenPositionIsAnAmountPerDate(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' The second date is Day1 plus one day, which is the gap the time format is expected for
        ' below.
        AddTable(ds, "OpenPos", {R.STR_DATE, "Open"}, {Day1, 5000.0}, {Day1.AddDays(1), -2500.0})
        AddConfig(ds, "ChartTitle", "Open", "CurrencySymbol", "£")
        Dim chart = Draw(chartType, ds)
        ' All four open-position variants share the OpenPos table and one series name, so only the
        ' data decides what is shown.
        Assert.Equal({R.STR_OPEN_POSITION}, SeriesTexts(chart))
        Assert.Equal({5000.0, -2500.0}, SeriesValues(chart, 0))
        Assert.Equal(2, chart.AxisX.Labels.Count)
        ' Two dates a day apart: times are shown.
        Assert.Equal(R.STR_DATE_TIME_FORMAT, chart.AxisX.LabelsFormat.CustomFormat)
        Assert.Equal(String.Format(R.STR_CURRENCY_FORMAT, "£", "£"), chart.AxisY.LabelsFormat.CustomFormat)
        Assert.Equal("Open", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.OpenPositionNetInitCap)>
    <InlineData(pmChart.pexChartType.OpenPositionShortInitCap)>
    <InlineData(pmChart.pexChartType.OpenPositionLongInitCap)>
    <InlineData(pmChart.pexChartType.OpenPositionGrossInitCap)>
    Public Sub OpenPositionPctIsAFractionOfInitialCapital(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' Here the dates are Day1 and Day2 rather than a one-day gap, and the date-only format is
        ' expected.
        AddTable(ds, "OpenPos", {R.STR_DATE, "Open"}, {Day1, 0.125}, {Day2, 1.5})
        AddConfig(ds, "ChartTitle", "Open %")
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_OPEN_POSITION}, SeriesTexts(chart))
        Assert.Equal({0.125, 1.5}, SeriesValues(chart, 0))
        Assert.Equal(R.STR_DATE_FORMAT, chart.AxisX.LabelsFormat.CustomFormat)
        ' The .NET "%" custom format multiplies by 100, so the fractions 0.125 and 1.5 display as
        ' 12.50% and 150.00%.
        Assert.Equal("##0.00%", chart.AxisY.LabelsFormat.CustomFormat)
        Assert.Equal(AxisFormat.Percentage, chart.AxisY.LabelsFormat.Format)
        Assert.Equal("Open %", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub MonthlyReturnDrawdownPlotsReturnAndDrawdownByDate()
        Dim ds As New DataSet
        ' Both series are keyed by the date column, so series 1 shares the X values of series 0.
        AddTable(ds, "ReturnDraw", {R.STR_DATE, R.STR_RETURN, R.STR_DRAWDOWN}, {Day1, 0.02, 0.0}, {Day2, -0.01, -0.01})
        AddConfig(ds, "ChartTitle", "Monthly")
        Dim chart = Draw(pmChart.pexChartType.MonthlyReturnDrawdown, ds)
        Assert.Equal({R.STR_REPORT_MONTHLY_RETURNS, R.STR_MONTHLY_DRAWDOWN}, SeriesTexts(chart))
        Assert.Equal({0.02, -0.01}, SeriesValues(chart, 0))
        Assert.Equal({0.0, -0.01}, SeriesValues(chart, 1))
        Assert.Equal(Dates, SeriesX(chart, 1))
        Assert.Equal("Monthly", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.MaxAdvEx, "STR_DRAWDOWN")>
    <InlineData(pmChart.pexChartType.MaxFavEx, "STR_RUNUP")>
    Public Sub MaxExcursionPlotsProfitAndLossAgainstTheExcursion(chartType As pmChart.pexChartType, xTitle As String)
        Dim ds As New DataSet
        ' A winning trade fills only Profit and a losing trade only Loss, with DBNull in the other
        ' cell. Each trade therefore appears in one series and is NaN in the other. RU/DD supplies
        ' the X value of both series.
        AddTable(ds, "X", {R.STR_PROFIT, R.STR_LOSS, "RU/DD", "TradeNum"}, {150.0, DBNull.Value, 40.0, 1}, {DBNull.Value, -80.0, 120.0, 2})
        AddConfig(ds, "ChartTitle", "Excursion", "CurrencySymbol", "$")
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_PROFIT, R.STR_LOSS}, SeriesTexts(chart))
        Assert.Equal({150.0, Double.NaN}, SeriesValues(chart, 0))
        Assert.Equal({Double.NaN, -80.0}, SeriesValues(chart, 1))
        Assert.Equal({40.0, 120.0}, SeriesX(chart, 0))
        Dim title = R.ResourceManager.GetString(xTitle)
        Assert.Equal(title, chart.AxisX.Title.Text)
        Assert.Equal(String.Format(R.STR_MAX_EQUITY_GRAPH_TOOLTIP, title), chart.ToolTipFormat)
        ' The excursion is an amount of money on the X axis, so the currency format goes on AxisX
        ' here rather than on AxisY.
        Assert.Equal(String.Format(R.STR_CURRENCY_FORMAT, "$", "$"), chart.AxisX.LabelsFormat.CustomFormat)
        Assert.Equal("Excursion", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.MaxAdvExPct, "STR_DRAWDOWN")>
    <InlineData(pmChart.pexChartType.MaxFavExPct, "STR_RUNUP")>
    Public Sub MaxExcursionPctPlotsFractions(chartType As pmChart.pexChartType, xTitle As String)
        Dim ds As New DataSet
        ' The percentage variants have no CurrencySymbol in Config. Their X values are fractions,
        ' shown under the Percentage format.
        AddTable(ds, "X", {R.STR_PROFIT, R.STR_LOSS, "RU/DD"}, {0.03, DBNull.Value, 0.01}, {DBNull.Value, -0.02, 0.04})
        AddConfig(ds, "ChartTitle", "Excursion %")
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_PROFIT, R.STR_LOSS}, SeriesTexts(chart))
        Assert.Equal({Double.NaN, -0.02}, SeriesValues(chart, 1))
        Assert.Equal({0.01, 0.04}, SeriesX(chart, 1))
        Assert.Equal(R.ResourceManager.GetString(xTitle), chart.AxisX.Title.Text)
        Assert.Equal(AxisFormat.Percentage, chart.AxisX.LabelsFormat.Format)
        Assert.Equal("Excursion %", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub CumulativePctPlotsTheReturnByDate()
        Dim ds As New DataSet
        ' The value column is named STR_REPORT_PCT but the series is expected to be called
        ' STR_RETURN, so the series name is set apart from the column name.
        AddTable(ds, "CumulativePct", {R.STR_DATE, R.STR_REPORT_PCT}, {Day1, 0.01}, {Day2, 0.035})
        AddConfig(ds, "ChartTitle", "Cumulative")
        Dim chart = Draw(pmChart.pexChartType.CumulativePct, ds)
        Assert.Equal({R.STR_RETURN}, SeriesTexts(chart))
        Assert.Equal({0.01, 0.035}, SeriesValues(chart, 0))
        Assert.Equal(Dates, SeriesX(chart, 0))
        Assert.Equal("Cumulative", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub CumulativeReturnAndDailyDrawdownShareOnePercentAxis()
        Dim ds As New DataSet
        AddTable(ds, "ReturnDraw", {R.STR_DATE, R.STR_RETURN, R.STR_DRAWDOWN}, {Day1, 0.01, 0.0}, {Day2, 0.005, -0.005})
        AddConfig(ds, "ChartTitle", "Daily")
        Dim chart = Draw(pmChart.pexChartType.CumulativeReturnDailyDraw, ds)
        Assert.Equal({R.STR_RETURN, R.STR_DRAWDOWN}, SeriesTexts(chart))
        Assert.Equal({0.01, 0.005}, SeriesValues(chart, 0))
        Assert.Equal({0.0, -0.005}, SeriesValues(chart, 1))
        Assert.Equal(Dates, SeriesX(chart, 0))
        ' Both series stay on the one percent Y axis. Only the drawdown series switches its
        ' gallery to Area, drawn under the return line.
        Assert.Equal(Gallery.Area, chart.Series(1).Gallery)
        Assert.Equal("Daily", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.VAMIandMonthlyDrawdown, "month", "MMM, yyyy")>
    <InlineData(pmChart.pexChartType.VAMIandWeeklyDrawdown, "week", "MM/dd/yyyy")>
    Public Sub VamiAndDrawdownPutsTheDrawdownOnTheSecondAxis(chartType As pmChart.pexChartType, period As String, dateFormat As String)
        Dim ds As New DataSet
        AddTable(ds, "VAMI", {R.STR_DATE, "VAMI", R.STR_DRAWDOWN}, {Day1, 1000.0, 0.0}, {Day2, 980.0, -0.02})
        ' TimePeriod chooses both the X date format and the period word in the tooltip: month
        ' gives "MMM, yyyy" and week gives "MM/dd/yyyy".
        AddConfig(ds, "ChartTitle", "VAMI", "TimePeriod", period)
        Dim chart = Draw(chartType, ds)
        Assert.Equal({"VAMI", R.STR_DRAWDOWN}, SeriesTexts(chart))
        Assert.Equal({1000.0, 980.0}, SeriesValues(chart, 0))
        Assert.Equal({0.0, -0.02}, SeriesValues(chart, 1))
        Assert.Equal(Dates, SeriesX(chart, 0))
        ' Assert.Same checks that the drawdown series uses the chart's own AxisY2 object, not a
        ' copy of it.
        Assert.Same(chart.AxisY2, chart.Series(1).AxisY)
        Assert.True(chart.AxisY2.Visible)
        Assert.Equal(dateFormat, chart.AxisX.LabelsFormat.CustomFormat)
        Assert.Equal(String.Format(R.STR_VAMI_UD_GRAPH_TOOLTIP, period), chart.ToolTipFormat)
    End Sub

    <Fact>
    Public Sub VamiPlotsOneLine()
        Dim ds As New DataSet
        AddTable(ds, "VAMI", {R.STR_DATE, "VAMI"}, {Day1, 1000.0}, {Day2, 1020.0})
        AddConfig(ds, "ChartTitle", "VAMI only", "CurrencySymbol", "$")
        Dim chart = Draw(pmChart.pexChartType.VAMI, ds)
        Assert.Equal({"VAMI"}, SeriesTexts(chart))
        Assert.Equal({1000.0, 1020.0}, SeriesValues(chart, 0))
        Assert.Equal(Dates, SeriesX(chart, 0))
        Assert.Equal(Gallery.Lines, chart.Series(0).Gallery)
        Assert.Equal("VAMI only", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub RollingChartsReadReturnsOrSharpeByType()
        Dim ds As New DataSet
        ' Both rolling tables are in one DataSet, so each assertion block below shows that its
        ' chart type picks its own table and ignores the other.
        AddTable(ds, "RollingReturns", {R.STR_DATE, "RollingReturnPct"}, {Day1, 0.12}, {Day2, 0.1})
        AddTable(ds, "RollingSharpe", {R.STR_DATE, "RollingSharpeRatio"}, {Day1, 1.25}, {Day2, 0.9})
        AddConfig(ds, "ChartTitle", "Rolling")

        Dim chart = Draw(pmChart.pexChartType.MonthRollingReturn24, ds)
        ' The window length 24 comes from the chart type and is formatted into the series name.
        ' The Sharpe type below expects 36 instead.
        Assert.Equal({String.Format(R.STR_MONTH_ROLLING_RETURN, 24)}, SeriesTexts(chart))
        Assert.Equal({0.12, 0.1}, SeriesValues(chart, 0))
        Assert.Equal(Dates, SeriesX(chart, 0))
        Assert.Equal(AxisFormat.Percentage, chart.AxisY.LabelsFormat.Format)
        Assert.Equal("Rolling", chart.Titles(0).Text)

        chart = Draw(pmChart.pexChartType.MonthRollingSharp36, ds)
        Assert.Equal({String.Format(R.STR_MONTH_ROLLING_SHARPE_RATIO, 36)}, SeriesTexts(chart))
        Assert.Equal({1.25, 0.9}, SeriesValues(chart, 0))
        ' Rolling returns are percentages, whereas the Sharpe ratio is a plain number, so the Y
        ' label format differs between the two types.
        Assert.Equal(AxisFormat.Number, chart.AxisY.LabelsFormat.Format)
        Assert.Equal(String.Format(R.STR_MONTH_ROLLING_SHARPE_RATIO_TOOLTIP, 36), chart.ToolTipFormat)
    End Sub

    <Fact>
    Public Sub MonthlyPctReturnIsOneBarPerMonth()
        Dim ds As New DataSet
        AddTable(ds, "MonthlyRTN", {R.STR_DATE, R.STR_REPORT_PCT}, {Day1, 0.02}, {Day2, -0.01})
        AddConfig(ds, "ChartTitle", "Monthly %")
        Dim chart = Draw(pmChart.pexChartType.MonthlyPercentReturn, ds)
        ' The series takes the display name of the chart type, not the STR_REPORT_PCT column name.
        Assert.Equal({R.DISPLAY_CHART_TYPE_MONTHLY_RETURN_PCT}, SeriesTexts(chart))
        Assert.Equal({0.02, -0.01}, SeriesValues(chart, 0))
        Assert.Equal(Dates, SeriesX(chart, 0))
        Assert.Equal(Gallery.Bar, chart.Gallery)
        Assert.Equal("Monthly %", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub PortfolioProfitNamesItsSeriesFromTheTitle()
        Dim ds As New DataSet
        AddTable(ds, "PortProfit", {"Label", "Value"}, {"ES", 300.0}, {"ZN", 100.0})
        ' The Config table is kept so that its title can be changed and the chart drawn again from
        ' the same DataSet.
        Dim config = AddConfig(ds, "ChartTitle", "Profit by Symbol")
        Dim chart = Draw(pmChart.pexChartType.PortProfit, ds)
        Assert.Equal({R.STR_NET_PROFIT}, SeriesTexts(chart))
        Assert.Equal({300.0, 100.0}, SeriesValues(chart, 0))
        ' For the pie chart the Label column fills KeyLabels, not Labels.
        Assert.Equal({"ES", "ZN"}, chart.AxisX.KeyLabels)
        Assert.Equal(Gallery.Pie, chart.Gallery)
        Assert.Equal(String.Format(R.STR_PORTFOLIO_PROFIT_TOOLTIP, R.STR_NET_PROFIT), chart.ToolTipFormat)

        ' Changing only the title from Profit to Loss changes the series name to STR_NET_LOSS, so
        ' that name follows the title text.
        config.Rows(0)("ChartTitle") = "Loss by Symbol"
        chart = Draw(pmChart.pexChartType.PortProfit, ds)
        Assert.Equal({R.STR_NET_LOSS}, SeriesTexts(chart))
        Assert.Equal("Loss by Symbol", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub CumulativeEquityPlotsEquityAndItsPeaks()
        Dim ds As New DataSet
        ' The peak column is DBNull on rows that set no new peak. It reads as NaN, so the Scatter
        ' series marks only the peak rows.
        AddTable(ds, "CumulativeEquity", {R.STR_DATE, R.STR_EQUITY, R.STR_EQUITY_PEAK}, {Day1, 1000.0, 1000.0}, {Day2, 950.0, DBNull.Value})
        AddConfig(ds, "ChartTitle", "Realized")
        Dim chart = Draw(pmChart.pexChartType.CumulativeEquity, ds)
        Assert.Equal({R.STR_EQUITY, R.STR_EQUITY_PEAK}, SeriesTexts(chart))
        Assert.Equal({1000.0, 950.0}, SeriesValues(chart, 0))
        Assert.Equal({1000.0, Double.NaN}, SeriesValues(chart, 1))
        Assert.Equal(2, chart.AxisX.Labels.Count)
        Assert.Equal(Gallery.Scatter, chart.Series(1).Gallery)
        Assert.Equal("Realized", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.DailyReturn)>
    <InlineData(pmChart.pexChartType.WeeklyReturn)>
    <InlineData(pmChart.pexChartType.MonthlyReturn)>
    <InlineData(pmChart.pexChartType.AnnualReturn)>
    Public Sub ReturnDistributionCountsReturnsPerInterval(chartType As pmChart.pexChartType)
        Dim ds As New DataSet
        ' The columns here come in the order count, then label: numpoint gives the frequencies and
        ' limtext the interval labels.
        AddTable(ds, "DistReturn", {"numpoint", "limtext"}, {4, "-1% to 0%"}, {7, "0% to 1%"})
        AddConfig(ds, "ChartTitle", "Returns")
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.STR_FREQUENCY}, SeriesTexts(chart))
        Assert.Equal({4.0, 7.0}, SeriesValues(chart, 0))
        Assert.Equal({"-1% to 0%", "0% to 1%"}, chart.AxisX.Labels)
        Assert.Equal("Returns", chart.Titles(0).Text)
    End Sub

    <Theory>
    <InlineData(pmChart.pexChartType.TotalEfficiency, "DISPLAY_CHART_TYPE_TOTAL_EFFICIENCY")>
    <InlineData(pmChart.pexChartType.ExitEfficiency, "DISPLAY_CHART_TYPE_EXIT_EFFICIENCY")>
    <InlineData(pmChart.pexChartType.EntryEfficiency, "DISPLAY_CHART_TYPE_ENTRY_EFFICIENCY")>
    Public Sub EfficiencyPlotsEachTradeWithTheAverageLine(chartType As pmChart.pexChartType, seriesName As String)
        Dim ds As New DataSet
        AddTable(ds, "TotEff", {"Eff", "TradeNum"}, {0.25, 3}, {0.75, 7})
        ' ConstantLine is the average efficiency, drawn as a horizontal line.
        AddConfig(ds, "ChartTitle", "Efficiency", "ConstantLine", 0.5)
        Dim chart = Draw(chartType, ds)
        Assert.Equal({R.ResourceManager.GetString(seriesName)}, SeriesTexts(chart))
        Assert.Equal({0.25, 0.75}, SeriesValues(chart, 0))
        ' TradeNum is the X value, so each trade is placed at its own trade number: 3 and 7.
        Assert.Equal({3.0, 7.0}, SeriesX(chart, 0))
        Dim average = Assert.Single(chart.AxisY.CustomGridLines)
        Assert.Equal(0.5, average.Value)
        ' The line's text is STR_REPORT_AVERAGE followed by 0.5 as a percent without decimals,
        ' which gives "50%".
        Assert.Equal(R.STR_REPORT_AVERAGE & "50%", average.Text)
        Assert.Equal("Efficiency", chart.Titles(0).Text)
    End Sub

    <Fact>
    Public Sub CumulativeReturnAndMonthlyReturnPlotsLineAndBars()
        Dim ds As New DataSet
        AddTable(ds, "ReturnMonthly", {R.STR_DATE, "CummReturn", R.STR_RETURN}, {Day1, 0.02, 0.02}, {Day2, 0.01, -0.01})
        AddConfig(ds, "ChartTitle", "Cumulative and monthly", "MinimumY", -0.01, "MaximumY", 0.02)
        Dim chart = Draw(pmChart.pexChartType.CumulativeReturnMonthlyReturn, ds)
        Assert.Equal({R.STR_CUMULATIVE_RETURN, R.STR_REPORT_MONTHLY_RETURNS}, SeriesTexts(chart))
        Assert.Equal({0.02, 0.01}, SeriesValues(chart, 0))
        Assert.Equal({0.02, -0.01}, SeriesValues(chart, 1))
        Assert.Equal(Dates, SeriesX(chart, 1))
        Assert.Equal(Gallery.Bar, chart.Series(1).Gallery)
        Assert.Equal("Cumulative and monthly", chart.Titles(0).Text)

        ' Removing MinimumY from Config makes the same draw fail.
        ds.Tables("Config").Columns.Remove("MinimumY")
        ' The chart passed in is the one just drawn with two points.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New pmChart().DisplayChart(pmChart.pexChartType.CumulativeReturnMonthlyReturn, chart, ds))
        Assert.StartsWith("Error Creating Cumulative Return and Monthly Return (", ex.Message)
        ' Points drop from 2 to 0, so a failed draw leaves the chart with no data rather than the
        ' previous chart's points.
        Assert.Equal(0, chart.Data.Points)
    End Sub

    <Fact>
    Public Sub MissingConfigOrColumnThrowsTheBuildersErrorAndLeavesNoData()
        Dim ds As New DataSet
        ' No Config table is added, so Portfolio Profit has no title row to read.
        AddTable(ds, "PortProfit", {"Label", "Value"}, {"ES", 300.0}, {"ZN", 100.0})
        Dim chart As New Chart
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New pmChart().DisplayChart(pmChart.pexChartType.PortProfit, chart, ds))
        ' This prefix has no space before the parenthesis, unlike the other builders' messages
        ' checked here.
        Assert.StartsWith("Error Creating Portfolio Profit(", ex.Message)
        Assert.Equal(0, chart.Data.Points)

        ' The Equity table lacks the TradeCloseLose column that the curve maps, and Config lacks
        ' the InitialCapital that it needs.
        Dim equity As New DataSet
        ' The table has one row, and its TradeCloseLose column is missing on purpose.
        Dim table = AddTable(equity, "Equity", {R.STR_DATE, "Close", "TradeOpen", "TradeCloseWin"}, {Day1, 1.0, 1.0, 1.0})
        AddConfig(equity, "ChartTitle", "Equity", "InitialCapital", 1000.0)
        ex = Assert.Throws(Of Exception)(Sub() Call New pmChart().DisplayChart(pmChart.pexChartType.DetailEquityCurve, chart, equity))
        Assert.StartsWith("Error Creating Equity Curve (", ex.Message)
        ' The message names the missing column, so the column check fails before the missing
        ' InitialCapital is reached.
        Assert.Contains("TradeCloseLose", ex.Message)
        Assert.Equal(0, chart.Data.Points)

        ' Adding the column clears the first failure, and its single cell is DBNull. The next draw
        ' can then fail only on the InitialCapital that was just removed.
        table.Columns.Add("TradeCloseLose", GetType(Double))
        equity.Tables("Config").Columns.Remove("InitialCapital")
        ex = Assert.Throws(Of Exception)(Sub() Call New pmChart().DisplayChart(pmChart.pexChartType.DetailEquityCurve, chart, equity))
        Assert.Contains("InitialCapital", ex.Message)
    End Sub
End Class
