' Draws trading-performance charts into a ChartFX WinForms Chart from DataSets built elsewhere,
' with one drawing method per chart family. DisplayChart is the entry point. It switches a missing
' or empty dataset to EmptyChart, dispatches on pexChartType to a drawing method, and then imports
' a saved template file for that type. Each drawing method follows the same order: ResetChart
' wipes the chart and allocates series, named DataTable columns are mapped to chart fields,
' SetConfigParameters applies title and axis limits from the Config table, and then axes, series,
' legend and tooltip are styled. SetConfigParameters keeps what it reads in instance fields, and
' TotalEfficiency reads one of them back, so an instance carries state from one render to the
' next.
Imports System.IO
Imports System.Drawing
Imports ChartFX.WinForms
Imports System.Math
Imports pmDataSetProviders
Imports pmResources

''' <summary>
''' Base class for all pmCharts.
''' </summary>
Public Class pmChart
    ''' <summary>
    ''' Members take implicit Integer values counting up from 0 in declaration order: EmptyChart is
    ''' 0, DetailEquityCurve is 1, and so on to VAMI at 12. GetChartTypes exposes these numbers, and
    ''' ApplyTemplate uses them in template file names. Inserting, removing or reordering a member
    ''' therefore changes which template file a type loads and which value callers receive, so new
    ''' members belong at the end.
    ''' </summary>
    Enum pexChartType
        ''' <summary>
        ''' DisplayChart falls back to this when the dataset is missing or its first table has no
        ''' rows. GetChartTypeString has no case for it and throws.
        ''' </summary>
        EmptyChart
        DetailEquityCurve
        TradeEfficiency
        TradeEntryEfficiency
        TradeExitEfficiency
        TradeProfit
        OpenPositionNet
        MonthlyReturnDrawdown
        MaxAdvEx
        MaxAdvExPct
        CumulativePct
        CumulativeReturnDailyDraw
        VAMI
        MonthRollingReturn12
        MonthRollingReturn24
        MonthRollingReturn36
        MonthlyPercentReturn
        MonthRollingSharp12
        MonthRollingSharp24
        MonthRollingSharp36
        PortProfit
        CumulativeEquity
        MaxFavEx
        MaxFavExPct
        DailyReturn
        WeeklyReturn
        MonthlyReturn
        AnnualReturn
        TotalEfficiency
        ExitEfficiency
        EntryEfficiency
        OpenPositionShort
        OpenPositionLong
        OpenPositionGross
        UnderwaterEquityWeekly
        UnderwaterEquityMonthly
        VAMIandMonthlyDrawdown
        ''' <summary>
        ''' MarginExposure and MarginExposturePct have captions in GetChartTypeString but no branch
        ''' in DisplayChart's dispatch. For these two types DisplayChart draws nothing and only runs
        ''' the template import.
        ''' </summary>
        MarginExposure
        MarginExposturePct
        VAMIandWeeklyDrawdown
        OpenPositionNetInitCap
        OpenPositionShortInitCap
        OpenPositionLongInitCap
        OpenPositionGrossInitCap
        CumulativeReturnMonthlyReturn
        UnderwaterEquityDaily
        ''' <summary>
        ''' EquityCurvePerSymbol and EquityCurvePerSystemGroup both draw through SymbolEquity. They
        ''' differ only in the data the provider supplies and in the template file ApplyTemplate
        ''' loads.
        ''' </summary>
        EquityCurvePerSymbol
        PNLPerSymbol
        EquityCurvePerSystemGroup

    End Enum

    ''' <summary>
    ''' Maps a chart type to its localized caption from pmResources. Only the two absolute excursion
    ''' types, MaxAdvEx and MaxFavEx, pass currencySymbol through String.Format into their resource
    ''' text; every other case returns the resource unchanged. EmptyChart, and any integer cast to
    ''' the enum that matches no member, reach Case Else and throw, so callers must not ask for a
    ''' caption for the empty chart.
    ''' </summary>
    Public Shared Function GetChartTypeString(chartType As pmChart.pexChartType, currencySymbol As String) As String
        Select Case chartType
            Case pexChartType.AnnualReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_ANNUAL_RETURN_PCT
            Case pexChartType.CumulativeEquity
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_REALIZED_EQUITY
            Case pexChartType.CumulativeReturnDailyDraw
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_CUMMULATIVE_RETURN_DRAWDOWN_PCT
            Case pexChartType.CumulativePct
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_CUMMULATIVE_RETURN_PCT
            Case pexChartType.DailyReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_DAILY_RETURN_PCT
            Case pexChartType.DetailEquityCurve
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_EQUITY_CURVE
            Case pexChartType.EntryEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_ENTRY_EFFICIENCY
            Case pexChartType.ExitEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_EXIT_EFFICIENCY
            Case pexChartType.MaxAdvEx
                ' The resource here is a format string whose placeholder receives currencySymbol.
                ' The percentage variant just below takes no symbol.
                Return String.Format(pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MAX_ADERSE_EXCURSION, currencySymbol)
            Case pexChartType.MaxAdvExPct
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MAX_ADERSE_EXCURSION_PCT
            Case pexChartType.MaxFavEx
                Return String.Format(pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MAX_FAVORABLE_EXCURSION, currencySymbol)
            Case pexChartType.MaxFavExPct
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MAX_FAVORABLE_EXCURSION_PCT
            Case pexChartType.MonthlyPercentReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MONTHLY_RETURN_PCT
            Case pexChartType.MonthlyReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MONTHLY_RETURN
            Case pexChartType.WeeklyReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_WEEKLY_RETURN_PCT
            Case pexChartType.MonthlyReturnDrawdown
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MONTHLY_RETURN_AND_DRAWDOWN_PCT
            Case pexChartType.MonthRollingReturn12
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_12_MONTH_ROLLING_RETURN
            Case pexChartType.MonthRollingReturn24
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_24_MONTH_ROLLING_RETURN
            Case pexChartType.MonthRollingReturn36
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_36_MONTH_ROLLING_RETURN
            Case pexChartType.MonthRollingSharp12
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_12_MONTH_ROLLING_SHARPE_RATIO
            Case pexChartType.MonthRollingSharp24
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_24_MONTH_ROLLING_SHARPE_RATIO
            Case pexChartType.MonthRollingSharp36
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_36_MONTH_ROLLING_SHARPE_RATIO
            Case pexChartType.OpenPositionNet
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_NET
            Case pexChartType.OpenPositionLong
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_LONG
            Case pexChartType.OpenPositionGross
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_GROSS
            Case pexChartType.OpenPositionShort
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_SHORT
            Case pexChartType.PortProfit
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_PROFIT_CONTRIBUTION_BY_SYMBOL
            Case pexChartType.TotalEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TOTAL_EFFICIENCY
            Case pexChartType.TradeEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TRADE_EFFICIENCY
            Case pexChartType.TradeEntryEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TRADE_ENTRY_EFFICIENCY
            Case pexChartType.TradeExitEfficiency
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TRADE_EXIT_EFFICIENCY
            Case pexChartType.TradeProfit
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TRADE_PROFIT_PCT
            Case pexChartType.VAMI
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_VAMI
            Case pexChartType.VAMIandMonthlyDrawdown
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_VAMI_AND_MONTHLY_DRAWDOWN
            Case pexChartType.VAMIandWeeklyDrawdown
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_VAMI_AND_WEEKLY_DRAWDOWN
            Case pexChartType.UnderwaterEquityWeekly
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_UNDERWATER_EQUITY_WEEKLY
            Case pexChartType.UnderwaterEquityMonthly
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_UNDERWATER_EQUITY_MONTHLY
            Case pexChartType.UnderwaterEquityDaily
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_UNDERWATER_EQUITY_DAILY
            Case pexChartType.MarginExposure
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MARGIN_EXPOSURE
            Case pexChartType.MarginExposturePct
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MARGIN_EXPOSURE_PCT
            Case pexChartType.OpenPositionNetInitCap
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_NET_PCT
            Case pexChartType.OpenPositionLongInitCap
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_LONG_PCT
            Case pexChartType.OpenPositionGrossInitCap
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_GROSS_PCT
            Case pexChartType.OpenPositionShortInitCap
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_OPEN_POSITION_SHORT_PCT
            Case pexChartType.CumulativeReturnMonthlyReturn
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_CUMMULATIVE_RETURN_MONTLY_RETURN_PCT
            Case pexChartType.EquityCurvePerSymbol
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_SYMBOL_CUMMULATIVE_PL_BY_DATE
            Case pexChartType.PNLPerSymbol
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TOTAL_PL_BY_SYMBOL
            Case pexChartType.EquityCurvePerSystemGroup
                Return pmResources.Properties.Resources.DISPLAY_CHART_TYPE_STRATEGY_GROUP_CUMMULATIVE_PL_BY_DATE
            ' This branch is reached by EmptyChart, the only member without a case here, and by
            ' integers cast to pexChartType that match no member.
            Case Else
                Throw New System.Exception("Unknown Chart Type")
        End Select

    End Function

    ''' <summary>
    ''' These fields are instance state written by SetConfigParameters from the Config table on each
    ''' render. ResetChart does not touch them, so each field holds whatever the last Config
    ''' containing that column stored. Only mConstLine is read back, as the average line in
    ''' TotalEfficiency.
    ''' </summary>
    Private mTitle As String = ""
    Private mMinY As Double = 0.0
    Private mMaxY As Double = 0.0
    Private mMinY2 As Double = 0.0
    Private mMaxY2 As Double = 0.0
    Private mMinX As Double = 0.0
    Private mMaxX As Double = 0.0
    ''' <summary>
    ''' This is filled only when the Config table has a ConstantLine column; otherwise it keeps the
    ''' value from an earlier render on this instance, or 0.0 on the first render. For example, a
    ''' ConstantLine of 0.5 makes TotalEfficiency draw its average line at 0.5 on the percentage
    ''' axis, with a label ending in 50%.
    ''' </summary>
    Private mConstLine As Double = 0.0

    ''' <summary>
    ''' Displays Selected Chart
    ''' </summary>
    Public Sub DisplayChart(ByRef iChartType As pexChartType, ByRef chart1 As Chart, DS As DataSet)
        'PT-111
        If DS Is Nothing Then
            ' iChartType is ByRef, so the caller's own variable also becomes EmptyChart. A caller
            ' that reads it after the call sees the type that was actually drawn and templated.
            iChartType = pexChartType.EmptyChart
        ElseIf DS.Tables(0).Rows.Count = 0 Then
            ' Only Tables(0) is tested, and outside any Try, so DS needs at least one table. A
            ' dataset whose first table has rows still reaches the drawing method even when the
            ' table that method reads is empty; each method then exits on its own empty check.
            iChartType = pexChartType.EmptyChart
        End If
        ' There is no Case Else. A type with no branch, such as MarginExposure, leaves the chart
        ' exactly as the previous render left it before the template import runs.
        Select Case iChartType
            ' The series SymbolEquity creates come from the dataset's Legends table. The
            ' per-symbol and per-group variants are therefore told apart only by their data and
            ' their template.
            Case pexChartType.EquityCurvePerSymbol
                Me.SymbolEquity(chart1, DS)
            Case pexChartType.PNLPerSymbol
                SymbolTotalPNL(chart1, DS)
            Case pexChartType.EquityCurvePerSystemGroup
                Me.SymbolEquity(chart1, DS)
            Case pexChartType.DetailEquityCurve
                Me.DetailedEquityCurve(chart1, DS)
            ' All three underwater periods draw the same way. The period granularity comes from
            ' the rows and the TimePeriod value the provider placed in the dataset.
            Case pexChartType.UnderwaterEquityWeekly, pexChartType.UnderwaterEquityMonthly, pexChartType.UnderwaterEquityDaily
                Me.UnderwaterEquityCurve(chart1, DS)
            ' The four trade distributions share one bar layout. Their histogram buckets are read
            ' from the Trades table as given, so the bucketing belongs to the provider.
            Case pexChartType.TradeEfficiency, pexChartType.TradeEntryEfficiency, pexChartType.TradeExitEfficiency, pexChartType.TradeProfit
                Me.DistributionTrades(chart1, DS, iChartType)
            ' The net, short, long and gross variants all plot the OpenPos table's Open column, so
            ' which side is shown depends on how the provider filled it. The InitCap group below
            ' plots the same column as a percentage.
            Case pexChartType.OpenPositionNet, pexChartType.OpenPositionShort, pexChartType.OpenPositionLong, pexChartType.OpenPositionGross
                Me.OpenPosition(chart1, DS)
            Case pexChartType.OpenPositionNetInitCap, pexChartType.OpenPositionShortInitCap, pexChartType.OpenPositionLongInitCap, pexChartType.OpenPositionGrossInitCap
                Me.OpenPositionPct(chart1, DS)
            Case pexChartType.MonthlyReturnDrawdown
                Me.MonthlyReturnDrawdown(chart1, DS)
            ' Excursion charts split by unit: MaxEx formats both axes as currency, and MaxExPct
            ' formats both as percentages. Each method picks its X title from the type it
            ' receives.
            Case pexChartType.MaxAdvEx, pexChartType.MaxFavEx
                Me.MaxEx(iChartType, chart1, DS)
            Case pexChartType.MaxAdvExPct, pexChartType.MaxFavExPct
                Me.MaxExPct(iChartType, chart1, DS)
            Case pexChartType.CumulativePct
                Me.CumulativePct(chart1, DS)
            Case pexChartType.CumulativeReturnDailyDraw
                Me.CummReturnAndDailyDrawDown(chart1, DS)
            Case pexChartType.VAMIandMonthlyDrawdown, pexChartType.VAMIandWeeklyDrawdown
                Me.VAMIandDrawDown(chart1, DS, iChartType)
            Case pexChartType.VAMI
                Me.VAMI(chart1, DS)
            ' Rolling returns and rolling Sharpe share RollingMonthlyReturns. The type is passed
            ' along so the method can pick the source table, column, window length and number
            ' format.
            Case pexChartType.MonthRollingReturn12, pexChartType.MonthRollingReturn24, pexChartType.MonthRollingReturn36
                Me.RollingMonthlyReturns(chart1, DS, iChartType)
            Case pexChartType.MonthlyPercentReturn
                Me.MonthlyPctReturn(chart1, DS)
            Case pexChartType.MonthRollingSharp12, pexChartType.MonthRollingSharp24, pexChartType.MonthRollingSharp36
                Me.RollingMonthlyReturns(chart1, DS, iChartType)
            Case pexChartType.PortProfit
                Me.PortProfit(chart1, DS)
            Case pexChartType.CumulativeEquity
                Me.CumulativeEquity(chart1, DS)
            Case pexChartType.DailyReturn, pexChartType.WeeklyReturn, pexChartType.MonthlyReturn, pexChartType.AnnualReturn
                Me.DistributionReturns(chart1, DS, iChartType)
            Case pexChartType.TotalEfficiency, pexChartType.ExitEfficiency, pexChartType.EntryEfficiency
                Me.TotalEfficiency(chart1, DS, iChartType)
            Case pexChartType.CumulativeReturnMonthlyReturn
                Me.CummReturnAndMonthlyReturn(chart1, DS)
            Case pexChartType.EmptyChart
                EmptyChart(chart1, DS)
        End Select
        ' This runs after every branch, including EmptyChart, using the possibly replaced type,
        ' and imports the template on top of the styling the drawing method applied. The enum is
        ' passed to an Integer parameter, so the template file name uses the numeric value.
        ApplyTemplate(chart1, iChartType)
    End Sub

    ''' <summary>
    ''' Chooses Y-axis precision from the Config range. A spread of 0.01 or less gets 4 decimals,
    ''' Step 0 and a rescale; anything wider gets 2 decimals. For example, MinimumY 0.002 and
    ''' MaximumY 0.008 differ by 0.006, so the axis shows 4 decimals, while -0.05 and 0.10 differ by
    ''' 0.15, so it shows 2. Config row 0 is read directly, so a missing table, row or column throws
    ''' to the caller.
    ''' </summary>
    Private Sub AdjustPercentageStepAxesY(ByRef chart1 As Chart, ds As DataSet)
        Dim dtConfig As DataTable = ds.Tables("Config")
        Dim minY As Double = CDbl(dtConfig.Rows(0)("MinimumY"))
        Dim maxY As Double = CDbl(dtConfig.Rows(0)("MaximumY"))
        If Abs(maxY - minY) <= 0.01 Then
            chart1.AxisY.DataFormat.Decimals = 4
            ' Step 0 is the value ResetChart uses as its default, and AdjustScale then recomputes
            ' the scale for the narrow range.
            chart1.AxisY.Step = 0
            chart1.AxisY.AdjustScale()
        Else
            chart1.AxisY.DataFormat.Decimals = 2
        End If
        chart1.Refresh()
    End Sub


    ' TOTAL EFFICIENCY
    Public Sub TotalEfficiency(ByRef chart1 As Chart,
                               opends As DataSet,
                               itype As pexChartType)
        ' Draws a scatter of per-trade efficiency from the TotEff table, with Eff on Y as a
        ' fraction shown as a percentage and TradeNum on X. A horizontal average line is drawn
        ' from mConstLine. itype changes only the series caption, so total, entry and exit
        ' efficiency share this layout.
        Try
            Dim dtEfficiency As DataTable = opends.Tables("TotEff")
            ' The empty check runs before ResetChart, so an empty TotEff table leaves the previous
            ' drawing in place, and DisplayChart still applies the template afterwards. A dataset
            ' with no TotEff table fails on this line and ends in the Catch below.
            If dtEfficiency.Rows.Count = 0 Then Exit Sub

            With chart1
                Me.ResetChart(chart1, 1)
                ' The Eff column feeds the Y values and TradeNum feeds the X values. DisplayName
                ' changes only the caption shown, not the column that is looked up.
                Dim effmap As New FieldMap("Eff", FieldUsage.Value)
                effmap.DisplayName = pmResources.Properties.Resources.STR_REPORT_EFFICIENCY
                .DataSourceSettings.Fields.Add(effmap)
                .DataSourceSettings.Fields.Add(New FieldMap("TradeNum", FieldUsage.XValue))
                .DataSourceSettings.DataSource = dtEfficiency
                .Gallery = Gallery.Scatter

                Dim dtConfig As DataTable = opends.Tables("Config")
                ' SetConfigParameters runs before the axis formatting so the title and widened
                ' limits are in place. It also refreshes mConstLine, which the average line below
                ' reads.
                Me.SetConfigParameters(chart1, dtConfig)

                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                ' Eff values are fractions, so the "#0.00%" format labels a value of 0.62 as
                ' 62.00%.
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2
                .AxisY.ForceZero = False
                .AxisY.AutoScale = True

                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.Number
                .AxisX.LabelsFormat.Decimals = 0
                .AxisX.LabelsFormat.CustomFormat = "#0"
                .AxisX.DataFormat.Format = AxisFormat.Number
                .AxisX.DataFormat.Decimals = 0
                .AxisX.DataFormat.CustomFormat = "#0"
                .AxisX.AutoScale = True
                .AxisX.Title.Text = pmResources.Properties.Resources.STR_TRADE_NUMBER
                .AxisY.Title.Text = pmResources.Properties.Resources.STR_REPORT_EFFICIENCY & " (%)"

                'CHANGE SERIES NAME
                Select Case itype
                    Case pexChartType.TotalEfficiency
                        .Series(0).Text = pmResources.Properties.Resources.DISPLAY_CHART_TYPE_TOTAL_EFFICIENCY
                    Case pexChartType.EntryEfficiency
                        .Series(0).Text = pmResources.Properties.Resources.DISPLAY_CHART_TYPE_ENTRY_EFFICIENCY
                    Case pexChartType.ExitEfficiency
                        .Series(0).Text = pmResources.Properties.Resources.DISPLAY_CHART_TYPE_EXIT_EFFICIENCY
                End Select
                .Series(0).MarkerSize = 3 'SHOW POINTS
                .Series(0).MarkerShape = MarkerShape.Circle

                'ADD AVG EFFICIENCY
                Dim averageLine As New CustomGridLine()
                With averageLine
                    .Style = Drawing2D.DashStyle.Solid
                    .Color = tsiCustomization.Instance.ColorNegativeValue
                    ' This is whatever SetConfigParameters just read from ConstantLine, or the
                    ' value left by an earlier render when this Config has no such column.
                    .Value = mConstLine
                    ' The label multiplies by 100 and appends "%" by plain concatenation, using
                    ' the Double's default text form. For example, a ConstantLine of 0.5 gives the
                    ' average caption followed by 50%.
                    .Text = String.Concat(pmResources.Properties.Resources.STR_REPORT_AVERAGE, mConstLine * 100, "%")
                    .Width = 2
                    .Font = New Font("Arial", 9, FontStyle.Bold)
                    .TextColor = Color.Black
                End With
                ' ResetChart clears AxisY.CustomGridLines, so each render of this chart adds
                ' exactly one average line.
                .AxisY.CustomGridLines.Add(averageLine)

                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue

                'SET TOOLTIP FORMAT
                .ToolTipFormat = pmResources.Properties.Resources.STR_TOTAL_EFFICIENCY_GRAPH_TOOLTIP


            End With

            SetPrintFooter(chart1)
        Catch ex As Exception
            ' Data.Clear empties the chart before the rethrow. The new Exception carries the
            ' original error only as text in its message, not as an InnerException, and every
            ' drawing method follows this same pattern.
            chart1.Data.Clear()
            Throw New Exception("Error Creating Efficiency Chart (" & ex.Message & ")")
        End Try
    End Sub

    'DISTRIBUTION OF PERIOD RETURNS -TYPE OF DISTRIBUTION CHART
    Public Sub DistributionReturns(ByRef chart1 As Chart,
                                   opends As DataSet,
                                   iType As pexChartType)
        ' Draws a histogram of period returns in which each DistReturn row is one bucket, with
        ' limtext as its X label and numpoint as its bar height. The daily, weekly, monthly and
        ' annual types share this layout, and the bucketing is done by whoever built the table.
        Try
            ' ResetChart runs before the empty check here, so an empty DistReturn table leaves a
            ' blank chart rather than the previous drawing.
            Me.ResetChart(chart1, 1)

            Dim dtDistReturn As DataTable = opends.Tables("DistReturn")
            If dtDistReturn.Rows.Count = 0 Then Exit Sub

            With chart1
                .DataSourceSettings.Fields.Add(New FieldMap("numpoint", FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap("limtext", FieldUsage.Label))
                .DataSourceSettings.DataSource = dtDistReturn
                ' The same table is assigned to DataSource here and again after
                ' SetConfigParameters has applied the Config limits.
                .DataSource = dtDistReturn

                .Gallery = Gallery.Bar
                .AxisX.AutoScroll = False

                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .Series(0).MarkerSize = 0
                .AxisX.LabelAngle = -90
                ' Step 1 gives every bucket its own label, and the -90 angle turns the labels
                ' vertical. The bottom plot margin of 50 set below leaves room for them.
                .AxisX.Step = 1
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisY.Labels.Clear()
                ' Counts are whole numbers, so labels use the "#" format with 0 decimals.
                .AxisY.LabelsFormat.CustomFormat = "#"
                .AxisY.LabelsFormat.Format = AxisFormat.Number
                .AxisY.AutoScale = True
                .AxisY.AdjustScale()
                .AxisY.LabelsFormat.Decimals = 0
                .AllSeries.BarShape = BarShape.Rectangle
                .AxisY.Grids.Major.Visible = True

                Dim dtConfig As DataTable = opends.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                .DataSource = dtDistReturn

                .AxisX.Title.Text = pmResources.Properties.Resources.STR_INTERVAL
                .AxisY.Title.Text = pmResources.Properties.Resources.STR_FREQUENCY

                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 30
                .PlotAreaMargin.Bottom = 50

                .AllSeries.MultipleColors = False
                .Series(0).Text = pmResources.Properties.Resources.STR_FREQUENCY

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top


                .AllSeries.Border.Effect = BorderEffect.None


                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_DISTRIBUTION_RETURN_GRAPH_TOOLTIP

                ' Refresh followed by RecalculateScale makes the auto-scaled axes reflect the
                ' bound counts once all settings are in place.
                .Refresh()
                .RecalculateScale()

            End With

            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()

            Throw New Exception("Error Creating DistReturns(" & ex.Message & ")")
        End Try

    End Sub
    'MAX ADVERSE EXCURSION
    Public Sub MaxEx(ByVal itype As pexChartType,
                     ByRef chart1 As Chart,
                     ByVal opends As DataSet)
        ' Draws a scatter of trade profit or loss against maximum excursion, in currency. Table X
        ' supplies RU/DD as the X value plus two value columns whose names are the STR_PROFIT and
        ' STR_LOSS resource texts. Series 0 is drawn as triangles in the positive-value color and
        ' series 1 as crosses in the negative-value color.
        Dim XAxis_CurrencySymbol As String
        Dim XAxis_Title As String = ""

        Try
            Dim dt As DataTable = opends.Tables("X")
            If dt.Rows.Count = 0 Then Exit Sub
            With chart1

                Me.ResetChart(chart1, 2)
                .Gallery = Gallery.Scatter
                ' MaxAdvEx titles the X axis as drawdown and MaxFavEx as run-up. The same title is
                ' fed into the tooltip format at the end, and any other type leaves XAxis_Title
                ' empty.
                Select Case itype
                    Case pexChartType.MaxAdvEx
                        XAxis_Title = pmResources.Properties.Resources.STR_DRAWDOWN
                        .AxisX.Title.Text = XAxis_Title
                    Case pexChartType.MaxFavEx
                        XAxis_Title = pmResources.Properties.Resources.STR_RUNUP
                        .AxisX.Title.Text = XAxis_Title
                End Select

                Dim dtConfig As DataTable = opends.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                ' SetConfigParameters has already needed Config row 0 by this point, so this Try
                ' only absorbs a missing CurrencySymbol column, in which case the format below
                ' carries no symbol.
                Try
                    XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
                Catch ex As Exception
                    XAxis_CurrencySymbol = ""
                End Try

                'Max Ex X is retruns (% or $) and is ALWAYS scalar - use numerical axes and not category sigma
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)

                .AxisY.AutoScale = True
                ' ForceZero on both axes keeps the origin in view, so losses and gains are shown
                ' against zero on each axis.
                .AxisX.ForceZero = True
                .AxisX.AdjustScale()
                .AxisX.AutoScale = True

                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.ForceZero = True
                .AxisY.AdjustScale()
                .AxisY.Title.Text = pmResources.Properties.Resources.STR_PROFIT_LOSS

                .Series(0).MarkerSize = 4
                .Series(0).MarkerShape = MarkerShape.Triangle
                .Series(1).MarkerSize = 4
                .Series(1).MarkerShape = MarkerShape.Cross
                .Series(0).Color = tsiCustomization.Instance.ColorPositiveValue
                .Series(1).Color = tsiCustomization.Instance.ColorNegativeValue

                'only one datasource - select symbol
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_PROFIT, FieldUsage.Value))
                ' The column names are resource strings, so the provider's columns must carry
                ' exactly the localized STR_PROFIT and STR_LOSS texts. Series(0) is later
                ' captioned as profit and Series(1) as loss, matching the order in which these two
                ' Value fields are added.
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_LOSS, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap("RU/DD", FieldUsage.XValue))
                ' TradeNum stays in the field list as NotUsed, so it is not plotted as another
                ' series.
                .DataSourceSettings.Fields.Add(New FieldMap("TradeNum", FieldUsage.NotUsed))
                .DataSourceSettings.DataSource = dt

                'FORMAT AXIS LABELS
                .AxisY.LabelsFormat.Format = AxisFormat.Currency
                ' The currency symbol fills both arguments of STR_CURRENCY_FORMAT. The resulting Y
                ' format is then copied to the Y data format and to both X formats, so both axes
                ' show the same currency pattern.
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Currency
                .AxisY.DataFormat.CustomFormat = .AxisY.LabelsFormat.CustomFormat
                .AxisY.DataFormat.Decimals = 2
                .AxisX.LabelsFormat.Format = AxisFormat.Currency
                .AxisX.LabelsFormat.CustomFormat = .AxisY.LabelsFormat.CustomFormat
                .AxisX.LabelsFormat.Decimals = 2
                .AxisX.DataFormat.Format = AxisFormat.Currency
                .AxisX.DataFormat.CustomFormat = .AxisY.LabelsFormat.CustomFormat
                .AxisX.DataFormat.Decimals = 2
                .AxisX.LabelAngle = 60

                .Series(0).Text = pmResources.Properties.Resources.STR_PROFIT
                .Series(1).Text = pmResources.Properties.Resources.STR_LOSS

                .PlotAreaMargin.Left = 75
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue
                .AllSeries.Border.Visible = True
                ' The X title chosen above is inserted into the tooltip format, so the adverse and
                ' favorable charts describe X differently.
                .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_MAX_EQUITY_GRAPH_TOOLTIP, XAxis_Title)
            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating MavEx(" & ex.Message & ")")
        End Try
    End Sub

    'TOTAL PL PER SYMBOL
    Public Sub SymbolTotalPNL(ByRef chart1 As Chart,
                              ds As DataSet)
        ' Draws total P&L per symbol from ChartValues, with Symbol as the label and PNL as the
        ' value on a currency Y axis forced through zero. The gallery is set to Lines early and
        ' switched to Bar only after the final Refresh, so Bar is the last setting the chart
        ' holds.
        Try

            Me.ResetChart(chart1, 2)
            Dim dtSymbolPNL As DataTable = ds.Tables("ChartValues")
            ' The sort is set on the DefaultView of the same table instance that is bound below,
            ' and it is set before the empty check.
            dtSymbolPNL.DefaultView.Sort = "Symbol"
            If dtSymbolPNL.Rows.Count = 0 Then Exit Sub

            chart1.Gallery = Gallery.Lines
            Dim dtConfig As DataTable = ds.Tables("Config")
            Dim XAxis_CurrencySymbol As String
            ' Here the symbol is read before SetConfigParameters, so this Try also absorbs a
            ' missing Config row. SetConfigParameters below still needs row 0 and would then throw
            ' into the outer Catch.
            Try
                XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try
            With chart1
                .DataSourceSettings.Fields.Add(New FieldMap("Symbol", FieldUsage.Label))
                .DataSourceSettings.Fields.Add(New FieldMap("PNL", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtSymbolPNL
                .DataSource = dtSymbolPNL

                Me.SetConfigParameters(chart1, dtConfig)

                .AxisX.AutoScroll = False
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .Series(0).MarkerSize = 0
                .AxisX.LabelAngle = -90
                .AxisX.Step = 0
                .AxisX.Grids.Major.TickMark = TickMark.None

                .AxisY.Title.Text = pmResources.Properties.Resources.STR_PROFIT_LOSS
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.DataFormat.CustomFormat = .AxisY.LabelsFormat.CustomFormat
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Decimals = 2
                .AxisY.AutoScale = True
                ' ForceZero keeps 0 on the axis, so bars for losing symbols extend below it and
                ' bars for winning symbols rise above it.
                .AxisY.ForceZero = True
                .AxisY.Step = 0
                .AxisY.AdjustScale()

                .AllSeries.BarShape = BarShape.Rectangle
                .AxisY.Grids.Major.Visible = True
                .AxisX.Title.Text = pmResources.Properties.Resources.DISPLAY_COMPONENT_TYPE_INSTRUMENT
                .AxisY.Title.Text = pmResources.Properties.Resources.STR_PROFIT_LOSS
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 30
                .PlotAreaMargin.Bottom = 50
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                ' The legend is docked and then hidden; each bar is identified by its symbol on
                ' the X labels instead.
                .LegendBox.Visible = False
                .AllSeries.Border.Effect = BorderEffect.None

                .ToolTipFormat = pmResources.Properties.Resources.STR_TOTAL_PL_GRAPH_TOOLTIP
                ' Refresh runs while the gallery is still Lines, and the Bar assignment that
                ' follows sets the final gallery.
                .Refresh()
                .Gallery = Gallery.Bar
            End With

            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating DistReturns(" & ex.Message & ")")
        End Try
    End Sub


    'EQUITY CURVE PER SYMBOL - used to create Cumulative Equity and Equity Curve per System charts
    Public Sub SymbolEquity(ByRef chart1 As Chart, ds As DataSet)

        ' Draws cumulative P&L over time with one line per Legends row. ChartValues holds a date
        ' column plus one column per series named e followed by the ID, and Legends maps each ID
        ' to the caption shown. ResetChart receives the series count left by the previous chart;
        ' the series actually drawn follow from the fields bound below.
        Try
            'resetchart to proper 
            Me.ResetChart(chart1, chart1.Series.Count)

            'get DT to bind
            Dim dtSymbolEquity As DataTable = ds.Tables("ChartValues")
            Dim iRows As Integer = dtSymbolEquity.Rows.Count
            If iRows = 0 Then Exit Sub
            Dim dtConfig As DataTable = ds.Tables("Config")

            'check time period - if < 1 yr -> show day/mo; else show month/year
            Dim dtStart As Date = CDate(dtSymbolEquity.Rows(0)(pmResources.Properties.Resources.STR_DATE))
            Dim dtEnd As Date = CDate(dtSymbolEquity.Rows(iRows - 1)(pmResources.Properties.Resources.STR_DATE))
            ' Start and end come from the first and last rows, so the rows must be in date order.
            ' A span of 5 days or fewer switches the labels to STR_DATE_TIME_FORMAT. For example,
            ' first and last rows 3 days apart give 3 <= 5 and the date-time format, while rows 30
            ' days apart give the date-only format.
            Dim bIsWeekly As Boolean = DateDiff(DateInterval.Day, dtStart, dtEnd) <= 5

            'get currency symbol for format
            Dim XAxis_CurrencySymbol As String
            Me.SetConfigParameters(chart1, dtConfig)
            Dim dtLegends As DataTable = ds.Tables("Legends") 'dtLegends is not sorted. PT-72
            ' Select with an empty filter returns every Legends row sorted ascending by Legend.
            ' The loop below adds fields in that order, so the series appear alphabetically by
            ' caption whatever the table's own order is.
            Dim legendRows As DataRow() = dtLegends.Select("", "Legend") 'PT-72

            Try
                ' The missing-column fallback is the same as in the other currency charts, and an
                ' absent symbol leaves the Y format without one.
                XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try

            With chart1
                .Gallery = Gallery.Lines
                .AxisX.Title.Text = pmResources.Properties.Resources.STR_DATE
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = .AxisX.LabelsFormat.CustomFormat
                ' ResetScale runs after SetConfigParameters, so any X limits taken from Config are
                ' reset here before the date axis autoscales.
                .AxisX.ResetScale()
                .AxisX.ForceZero = False
                .AxisX.AutoScale = True
                .AxisX.AdjustScale()

                .AxisY.Title.Text = pmResources.Properties.Resources.STR_PROFIT_LOSS
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True

                'add fields
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.Label))
                'add equity data series sorted (alpha by legend)
                Dim series_name As String
                ' For a Legends row with ID 7 and Legend "ES", the field reads column "e7" from
                ' ChartValues and shows "ES" as its caption. CInt throws if an ID is not numeric,
                ' which ends in the outer Catch.
                For Each row As DataRow In legendRows
                    Dim iSeqID As Integer = CInt(row("ID"))
                    series_name = "e" & iSeqID.ToString
                    Dim map_equity As New FieldMap(series_name, FieldUsage.Value)
                    map_equity.DisplayName = CStr(row("Legend"))
                    .DataSourceSettings.Fields.Add(map_equity)
                Next

                'bind data
                .DataSourceSettings.DataSource = dtSymbolEquity
                ' DataSourceSettings.DataSource and DataSource both point to the same table, the
                ' pattern most methods here use.
                .DataSource = dtSymbolEquity

                'set params
                .AllSeries.MarkerSize = 0
                .AllSeries.MultipleColors = False
                .LegendBox.Visible = True
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top


                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_SYMBOL_EQUITY_GRAPH_TOOLTIP

                ' Refresh and RecalculateScale run after binding, so the autoscaled date and value
                ' ranges cover every series.
                .Refresh()
                .RecalculateScale()

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Cumulative Equity(" & ex.Message & ")")
        End Try
    End Sub

    'CUMMULATIVE EQUITY
    Public Sub CumulativeEquity(ByRef chart1 As Chart,
                                opends As DataSet)

        ' Draws realized equity as a line with equity peaks marked as dots, from the
        ' CumulativeEquity table. The date column is the label, equity is series 0 drawn as a
        ' line, and the equity peak is series 1 drawn as a scatter in the positive-value color.
        Try
            'resetchart to proper 
            Me.ResetChart(chart1, 2)

            'get DT to bind
            Dim dtCumulativeEquity As DataTable = opends.Tables("CumulativeEquity")
            Dim iRows As Integer = dtCumulativeEquity.Rows.Count
            If iRows = 0 Then Exit Sub

            'check time period - if < 1 yr -> show day/mo; else show month/year
            Dim dtStart As Date = CDate(dtCumulativeEquity.Rows(0)(pmResources.Properties.Resources.STR_DATE))
            Dim dtEnd As Date = CDate(dtCumulativeEquity.Rows(iRows - 1)(pmResources.Properties.Resources.STR_DATE))
            ' This uses the same rule as the other dated charts: first and last rows at most 5
            ' days apart switch the X labels to the date-time format.
            Dim bIsWeekly As Boolean = DateDiff(DateInterval.Day, dtStart, dtEnd) <= 5

            'get currency symbol for format
            Dim XAxis_CurrencySymbol As String
            Dim dtConfig As DataTable = opends.Tables("Config")
            Me.SetConfigParameters(chart1, dtConfig)
            Try
                XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try

            chart1.Gallery = Gallery.Lines
            With chart1
                .Gallery = Gallery.Lines
                .AxisX.Title.Text = pmResources.Properties.Resources.STR_DATE
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.ResetScale()
                .AxisX.ForceZero = False
                .AxisX.AutoScale = True
                .AxisX.AdjustScale()

                .AxisY.Title.Text = pmResources.Properties.Resources.STR_EQUITY
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True

                'add fields
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.Label))
                ' Fields are added in the order date, equity, peak, and Series(0) and Series(1)
                ' are styled on that assumption. Swapping the two Value fields would swap the line
                ' and the dots.
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_EQUITY, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_EQUITY_PEAK, FieldUsage.Value))

                'bind data
                .DataSourceSettings.DataSource = dtCumulativeEquity
                .DataSource = dtCumulativeEquity

                'set params
                .AllSeries.MarkerShape = MarkerShape.None
                .AllSeries.Line.Style = Drawing2D.DashStyle.Solid
                ' The width of 0 set for all series is raised to 2 for series 0 below, while the
                ' peak series becomes markers only.
                .AllSeries.Line.Width = 0
                .PlotAreaMargin.Left = 75
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .AllSeries.Border.Color = Color.Blue

                .Series(0).Text = pmResources.Properties.Resources.STR_EQUITY
                .Series(0).Line.Width = 2
                .Series(0).MarkerShape = MarkerShape.None
                .Series(0).MarkerSize = 0
                .Series(0).Gallery = Gallery.Lines
                .Series(1).Text = pmResources.Properties.Resources.STR_EQUITY_PEAK
                .Series(1).Color = tsiCustomization.Instance.ColorPositiveValue
                ' This per-series Gallery overrides the chart-wide Lines setting for the peak
                ' series alone.
                .Series(1).Gallery = Gallery.Scatter
                .Series(1).MarkerShape = MarkerShape.Circle
                .Series(1).MarkerSize = 4

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_CUMULATIVE_EQUITY_GRAPH_TOOLTIP

                .Refresh()
                .RecalculateScale()
            End With

            SetPrintFooter(chart1)
        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Cumulative Equity(" & ex.Message & ")")
        End Try
    End Sub

    'PORTFOLIO PROFIT - PIE OF PROFIT CONTRIBUTION
    Public Sub PortProfit(ByRef chart1 As Chart, opends As DataSet)
        ' Draws a pie of profit contribution in which each PortProfit row is one slice, with Label
        ' as its key label and Value as its size.
        Try
            Dim dtPortProf As DataTable = opends.Tables("PortProfit")
            ' The empty check comes before ResetChart, so an empty table leaves the previous
            ' drawing, with only the template applied by DisplayChart.
            If dtPortProf.Rows.Count = 0 Then Exit Sub

            With chart1
                Dim XAxis_CurrencySymbol As String
                Me.ResetChart(chart1, 1)
                .Gallery = Gallery.Pie
                'bind to the data table
                .DataSourceSettings.Fields.Add(New FieldMap("Label", FieldUsage.KeyLabel))
                .DataSourceSettings.Fields.Add(New FieldMap("Value", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtPortProf
                .DataSource = dtPortProf

                Dim dtConfig As DataTable = opends.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)
                Try
                    XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
                Catch ex As Exception
                    XAxis_CurrencySymbol = ""
                End Try

                ' A Config ChartTitle containing "Profit" selects STR_NET_PROFIT, and any other
                ' title selects STR_NET_LOSS. If the column cannot be read, the initial "Profit"
                ' stays as the caption. For example, "Top Profit Contributors" gives
                ' STR_NET_PROFIT, while "Loss Contributors" returns -1 from IndexOf and gives
                ' STR_NET_LOSS.
                Dim ChartTitle As String = "Profit"
                Try
                    ChartTitle = dtConfig.Rows(0)("ChartTitle").ToString.Trim
                    If ChartTitle.IndexOf("Profit") >= 0 Then
                        ChartTitle = pmResources.Properties.Resources.STR_NET_PROFIT
                    Else
                        ChartTitle = pmResources.Properties.Resources.STR_NET_LOSS
                    End If
                Catch ex As Exception

                End Try

                .AxisY.LabelsFormat.Format = AxisFormat.Currency
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .Series(0).Text = ChartTitle
                .Series(0).MarkerSize = 0 'MUST BE SET!!
                .AllSeries.Line.Width = 0
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.Visible = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Bottom
                .AllSeries.Border.Color = Color.Blue

                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisX.DataFormat.Decimals = 2

                ' The chosen caption appears both as the series text and inside the tooltip
                ' format.
                .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_PORTFOLIO_PROFIT_TOOLTIP, ChartTitle)

                ' %k prints each slice's key label, which comes from the Label column, on the pie.
                .AllSeries.PointLabels.Format = "%k"
                .AllSeries.PointLabels.Visible = True

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Portfolio Profit(" & ex.Message & ")")
        End Try
    End Sub

    'Monthly/Yearly Return

    Public Sub MonthlyPctReturn(ByRef chart1 As Chart, OpenDS As DataSet)
        ' Draws one bar per month of percentage return from MonthlyRTN, with the STR_DATE column
        ' as the X value and the STR_REPORT_PCT column as the Y value.
        Try
            Dim dtMonthlyReturn As DataTable = OpenDS.Tables("MonthlyRTN")
            If dtMonthlyReturn.Rows.Count = 0 Then Exit Sub

            With chart1
                Me.ResetChart(chart1, 1)

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                Dim map_return As New FieldMap(pmResources.Properties.Resources.STR_REPORT_PCT, FieldUsage.Value)
                map_return.DisplayName = pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MONTHLY_RETURN
                .DataSourceSettings.Fields.Add(map_return)
                .DataSourceSettings.DataSource = dtMonthlyReturn
                .DataSource = dtMonthlyReturn

                Dim dtConfig As DataTable = OpenDS.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                .AxisX.AutoScroll = False
                .Gallery = Gallery.Bar

                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)


                chart1.AxisY.TextColor = Color.Black
                chart1.AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)

                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2

                .AxisX.LabelAngle = 90
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                ' Dates are bound as X values, so the bars are placed by date, and "MMM, yyyy"
                ' labels them by month and year.
                .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = "MMM, yyyy"
                .AxisX.AdjustScale()
                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True

                .AllSeries.MarkerShape = MarkerShape.None
                .AllSeries.Line.Style = Drawing2D.DashStyle.Solid
                .AllSeries.Line.Width = 0
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .Series(0).Line.Width = 3
                .AllSeries.Border.Color = Color.Blue
                .Series(0).Text = pmResources.Properties.Resources.DISPLAY_CHART_TYPE_MONTHLY_RETURN_PCT
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_ROLLING_MONTHLY_RETURN_TOOTIP

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Monthly Percent Return(" & ex.Message & ")")
        End Try
    End Sub

    'ROLLING MONTHLY RETURNS - only plots return dates (1/yr vs 12/yr)
    Public Sub RollingMonthlyReturns(ByRef chart1 As Chart, RollingDS As DataSet, iType As pmChart.pexChartType)

        ' The Select below fixes everything that depends on the type: window length in months,
        ' source table and column, and Y number format. Return types read
        ' RollingReturns.RollingReturnPct as a percentage with 2 decimals. Sharpe types read
        ' RollingSharpe.RollingSharpeRatio as a plain number with 4 decimals.
        Dim dtRolling_Config As DataTable
        Dim dtRollingReturn As DataTable
        Dim interval As Long
        Dim SourceTable As String = ""
        Dim SourceField As String = ""
        Dim YAxis_Format As AxisFormat
        Dim YAxis_CustomFormat As String = ""
        ' The default of 2 decimals is raised to 4 only for the Sharpe types.
        Dim YAxis_Decimals As Integer = 2
        Dim seriesTitle As String = ""
        Select Case iType
            Case pexChartType.MonthRollingReturn12
                interval = 12
                SourceTable = "RollingReturns"
                SourceField = "RollingReturnPct"
                YAxis_Format = AxisFormat.Percentage
                YAxis_CustomFormat = "#0.00%"
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_RETURN_PCT
            Case pexChartType.MonthRollingSharp12
                interval = 12
                SourceTable = "RollingSharpe"
                SourceField = "RollingSharpeRatio"
                YAxis_Format = AxisFormat.Number
                YAxis_CustomFormat = "#0.0000"
                YAxis_Decimals = 4
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_SHARPE
            Case pexChartType.MonthRollingReturn24
                interval = 24
                SourceTable = "RollingReturns"
                SourceField = "RollingReturnPct"
                YAxis_Format = AxisFormat.Percentage
                YAxis_CustomFormat = "#0.00%"
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_RETURN_PCT
            Case pexChartType.MonthRollingSharp24
                interval = 24
                SourceTable = "RollingSharpe"
                SourceField = "RollingSharpeRatio"
                YAxis_Format = AxisFormat.Number
                YAxis_CustomFormat = "#0.0000"
                YAxis_Decimals = 4
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_SHARPE
            Case pexChartType.MonthRollingReturn36
                interval = 36
                SourceTable = "RollingReturns"
                SourceField = "RollingReturnPct"
                YAxis_Format = AxisFormat.Percentage
                YAxis_CustomFormat = "#0.00%"
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_RETURN_PCT
            Case pexChartType.MonthRollingSharp36
                interval = 36
                SourceTable = "RollingSharpe"
                SourceField = "RollingSharpeRatio"
                YAxis_Format = AxisFormat.Number
                YAxis_CustomFormat = "#0.0000"
                YAxis_Decimals = 4
                seriesTitle = pmResources.Properties.Resources.STR_ROLLING_SHARPE
        End Select

        Try
            ' Only the table for the selected type is checked. An empty one exits before
            ' ResetChart, leaving the previous drawing on the chart.
            dtRollingReturn = RollingDS.Tables(SourceTable) 'assuming that either table is 0 len - so check only one!
            If dtRollingReturn.Rows.Count = 0 Then Exit Sub
            With chart1

                Me.ResetChart(chart1, 1)

                .Gallery = Gallery.Bar
                .AxisX.AutoScroll = False

                .AxisY.AutoScale = True
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                'set axis format
                .AxisY.LabelsFormat.Format = YAxis_Format
                .AxisY.LabelsFormat.CustomFormat = YAxis_CustomFormat
                .AxisY.LabelsFormat.Decimals = YAxis_Decimals
                .AxisY.DataFormat.Format = YAxis_Format
                .AxisY.DataFormat.CustomFormat = YAxis_CustomFormat
                .AxisY.DataFormat.Decimals = YAxis_Decimals
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.AutoScale = True
                .AxisX.AdjustScale()
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = "MMM, yyyy"
                .AxisX.Grids.Major.TickMark = TickMark.Cross

                'process datasource
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                Dim map_return As New FieldMap(SourceField, FieldUsage.Value)
                map_return.DisplayName = seriesTitle
                .DataSourceSettings.Fields.Add(map_return)
                .DataSourceSettings.DataSource = dtRollingReturn

                dtRolling_Config = RollingDS.Tables("Config")
                Me.SetConfigParameters(chart1, dtRolling_Config)

                .AllSeries.Border.Color = Color.Blue

                .AllSeries.PointLabels.Visible = False
                .AllSeries.Line.Width = 2
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 10
                .AllSeries.MultipleColors = False
                .LegendBox.Visible = True
                ' interval fills the caption and tooltip placeholders; MonthRollingSharp24, for
                ' example, passes 24 to the Sharpe formats. Return types fall through to Case
                ' Else.
                Select Case iType
                    Case pexChartType.MonthRollingSharp12, pexChartType.MonthRollingSharp24, pexChartType.MonthRollingSharp36
                        .Series(0).Text = String.Format(pmResources.Properties.Resources.STR_MONTH_ROLLING_SHARPE_RATIO, interval)
                        .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_MONTH_ROLLING_SHARPE_RATIO_TOOLTIP, interval)
                    Case Else
                        .Series(0).Text = String.Format(pmResources.Properties.Resources.STR_MONTH_ROLLING_RETURN, interval)
                        .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_MONTH_ROLLING_RETURN_TOOLTIP, interval)
                End Select

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

            End With
            SetPrintFooter(chart1)
        Catch ex As Exception

            chart1.Data.Clear()
            Dim _msg As String
            ' The message prefix follows the same Sharpe-or-return split as the captions above.
            Select Case iType
                Case pexChartType.MonthRollingSharp12, pexChartType.MonthRollingSharp24, pexChartType.MonthRollingSharp36
                    _msg = "Error Creating Rolling Sharpe Ratio"
                Case Else
                    _msg = "Error Creating Rolling Month Return"
            End Select
            Throw New Exception(_msg & " (" & ex.Message & ")")
        End Try

    End Sub

    'VAMI and Drawdown
    Public Sub VAMIandDrawDown(ByRef chart1 As Chart,
                               drawds As DataSet, charttype As pexChartType)
        ' Draws a dual-axis chart from the VAMI table, by date. VAMI is a line on the left
        ' currency axis, and drawdown is an area on the right percentage axis, AxisY2. The monthly
        ' and weekly variants are not distinguished inside this method: Config's TimePeriod sets
        ' the label format and tooltip wording, and the template differs by type.
        Dim dtVAMI As DataTable 'holds vami data
        Dim dtConfig As DataTable 'holds config data

        Try
            dtVAMI = drawds.Tables("VAMI")
            If dtVAMI.Rows.Count = 0 Then Exit Sub
            dtConfig = drawds.Tables("Config")

            'always weekly period drawdown VAMI=(1+return)*VAMI
            Dim XAxis_CurrencySymbol As String
            Dim XAxis_TimePeriod As String

            Try
                XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try

            Try
                ' TimePeriod defaults to "week" only when the column cannot be read; a value that
                ' is present is used after trimming.
                XAxis_TimePeriod = dtConfig.Rows(0)("TimePeriod").ToString.Trim
            Catch ex As Exception
                XAxis_TimePeriod = "week"
            End Try
            With chart1

                'bind data
                Me.ResetChart(chart1, 2)
                ' MinimumY and MaximumY from Config, widened by half, bound the VAMI axis.
                ' MinimumY2 and MaximumY2, when present, bound the drawdown axis exactly as given.
                Me.SetConfigParameters(chart1, dtConfig)
                .Gallery = Gallery.Bar

                ' The three fields bind in order: date as the X value, then VAMI as series 0, then
                ' drawdown as series 1. The Gallery and axis lines below depend on this order.
                .DataSourceSettings.Fields.Clear()
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                .DataSourceSettings.Fields.Add(New FieldMap("VAMI", FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DRAWDOWN, FieldUsage.Value))
                .DataSourceSettings.DataSource = dtVAMI
                .DataSource = dtVAMI

                .Series(0).Gallery = Gallery.Lines
                .Series(1).Gallery = Gallery.Area

                .AxisX.AdjustScale()
                .AxisX.AutoScale = True
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                ' Only a trimmed value equal to "week" gives STR_DATE_FORMAT labels; any other
                ' value, such as "month", gives "MMM, yyyy".
                If XAxis_TimePeriod = "week" Then
                    .AxisX.LabelsFormat.CustomFormat = pmResources.Properties.Resources.STR_DATE_FORMAT
                    .AxisX.DataFormat.CustomFormat = .AxisX.LabelsFormat.CustomFormat
                Else
                    .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                    .AxisX.DataFormat.CustomFormat = "MMM, yyyy"
                End If
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisX.Grids.Major.Visible = True
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelAngle = 90
                .AxisX.AutoScroll = False
                .AxisX.Step = 0

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.DataFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)

                'right axis
                .Series(1).Color = tsiCustomization.Instance.ColorNegativeValue
                ' Series 1 must be moved to AxisY2 and the axis made visible on every render,
                ' because ResetChart hides AxisY2 each time.
                .Series(1).AxisY = .AxisY2
                .AxisY2.AdjustScale()
                .AxisY2.AutoScale = True
                .AxisY2.TextColor = Color.Black
                .AxisY2.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY2.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY2.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY2.LabelsFormat.Decimals = 2
                .AxisY2.DataFormat.Format = AxisFormat.Percentage
                .AxisY2.DataFormat.CustomFormat = "#0.00%"
                .AxisY2.DataFormat.Decimals = 2
                .AxisY2.Visible = True

                .AllSeries.MarkerShape = MarkerShape.None
                .AllSeries.MarkerSize = 0
                .AllSeries.PointLabels.Visible = False
                .AllSeries.Line.Width = 2
                .AllSeries.MultipleColors = False
                .AllSeries.Border.Color = Color.Blue
                .Series(0).Text = "VAMI"
                .Series(1).Text = pmResources.Properties.Resources.STR_DRAWDOWN
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 35
                .PlotAreaMargin.Bottom = 5

                'add legendarray
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top


                ' The time period read above is inserted into the tooltip text.
                .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_VAMI_UD_GRAPH_TOOLTIP, XAxis_TimePeriod)

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating VAMI and Drawdown (" & ex.Message & ")")
        End Try
    End Sub

    'VAMI ONLY
    Public Sub VAMI(ByRef chart1 As Chart, drawds As DataSet)
        ' Draws a single VAMI line over time from the VAMI table on a currency Y axis. ResetChart
        ' runs before the empty check, so an empty table leaves a blank chart.
        Dim dtVAMI As DataTable 'holds vami data
        Dim dtConfig As DataTable 'holds config data

        Try
            Me.ResetChart(chart1, 1)
            dtVAMI = drawds.Tables("VAMI")
            If dtVAMI.Rows.Count = 0 Then Exit Sub
            dtConfig = drawds.Tables("Config")
            ' SetConfigParameters needs Config row 0, so a Config with no rows fails here before
            ' the symbol fallback below is reached.
            Me.SetConfigParameters(chart1, dtConfig)

            'always weekly period drawdown VAMI=(1+return)*VAMI
            Dim XAxis_CurrencySymbol As String

            Try
                XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try

            'bind data
            With chart1
                .Gallery = Gallery.Bar

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                .DataSourceSettings.Fields.Add(New FieldMap("VAMI", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtVAMI
                .DataSource = dtVAMI

                ' Only the label format is set to month and year here; the data format for X is
                ' left as ResetChart set it.
                .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelAngle = 90
                .AxisX.AutoScroll = False

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.DataFormat.CustomFormat = .AxisY.LabelsFormat.CustomFormat

                'only one series
                .Series(0).Gallery = Gallery.Lines
                .Series(0).Text = "VAMI"
                .Series(0).MarkerShape = MarkerShape.None
                .Series(0).MarkerSize = 0
                .AllSeries.PointLabels.Visible = False
                .AllSeries.Line.Width = 2
                .AllSeries.MultipleColors = False
                .AllSeries.Border.Color = Color.Blue
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 35

                'add legendarray
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                .ToolTipFormat = pmResources.Properties.Resources.STR_VAMI_GRAPH_TOOLTIP

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating VAMI (" & ex.Message & ")")
        End Try
    End Sub


    'CUMM RETURN and MONTHLY RETURN
    Public Sub CummReturnAndMonthlyReturn(ByRef chart1 As Chart,
                                          ds As DataSet)
        ' Draws cumulative return as a green line and each month's return as blue bars, both on
        ' one percentage Y axis. The data comes from ReturnMonthly, with STR_DATE as X and the
        ' CummReturn and STR_RETURN columns as values.
        Try
            Dim dtCummReturnMonthlyReturn As DataTable = ds.Tables("ReturnMonthly")
            If dtCummReturnMonthlyReturn.Rows.Count = 0 Then Exit Sub


            With chart1
                Me.ResetChart(chart1, 2)

                ' Captions and colors are set straight after ResetChart allocates two series and
                ' before binding. The two Value fields are then added in the order cumulative
                ' return, monthly return, to match series 0 and series 1.
                .Series(0).Text = pmResources.Properties.Resources.STR_CUMULATIVE_RETURN
                .Series(1).Text = pmResources.Properties.Resources.STR_REPORT_MONTHLY_RETURNS
                .Series(0).Color = Color.Green
                .Series(1).Color = Color.Blue

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                Dim map_CummReturn As New FieldMap("CummReturn", FieldUsage.Value)
                map_CummReturn.DisplayName = pmResources.Properties.Resources.STR_CUMULATIVE_RETURN
                .DataSourceSettings.Fields.Add(map_CummReturn)

                Dim map_Return As New FieldMap(pmResources.Properties.Resources.STR_RETURN, FieldUsage.Value)
                map_Return.DisplayName = pmResources.Properties.Resources.STR_REPORT_MONTHLY_RETURNS
                .DataSourceSettings.Fields.Add(map_Return)
                .DataSourceSettings.DataSource = dtCummReturnMonthlyReturn
                .DataSource = dtCummReturnMonthlyReturn

                .AxisX.AdjustScale()
                .AxisX.AutoScale = True
                .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                .AxisX.DataFormat.CustomFormat = "MMM, yyyy"
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisX.Grids.Major.Visible = True
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelAngle = 90
                .AxisX.AutoScroll = False

                .AxisY.ForceZero = False
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 4
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 4
                .AxisY.Step = 0
                .AxisY.AdjustScale()

                .Series(0).Gallery = Gallery.Lines
                .Series(1).Gallery = Gallery.Bar
                .Series(0).MarkerSize = 0

                Dim dtConfig As DataTable = ds.Tables("Config")
                Dim minYValue As Double = CDbl(dtConfig.Rows(0)("MinimumY"))

                ' This runs after the Y formatting and AdjustScale, so the widened Config limits
                ' are what the Y axis finally keeps.
                Me.SetConfigParameters(chart1, dtConfig)


                .AllSeries.Border.Color = Color.Blue
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False


                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_POSITION_PCT_TOOLTIP

            End With


        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Cumulative Return and Monthly Return (" & ex.Message & ")")
        End Try


    End Sub

    'Daily Drawdown and Cumm Return
    Public Sub CummReturnAndDailyDrawDown(ByRef chart1 As Chart, DrawDs As DataSet)
        ' Draws cumulative return as a line and drawdown as an area in the negative-value color,
        ' sharing one percentage Y axis. The data comes from ReturnDraw, with STR_DATE as X and
        ' the STR_RETURN and STR_DRAWDOWN columns as values.
        Try
            Dim dtCummReturnDraw As DataTable = DrawDs.Tables("ReturnDraw")
            If dtCummReturnDraw.Rows.Count = 0 Then Exit Sub
            With chart1
                Me.ResetChart(chart1, 2)

                .Series(0).Text = pmResources.Properties.Resources.STR_CUMULATIVE_RETURN
                .Series(1).Text = pmResources.Properties.Resources.STR_DRAWDOWN
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_RETURN, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DRAWDOWN, FieldUsage.Value))
                .DataSourceSettings.DataSource = dtCummReturnDraw
                .DataSource = dtCummReturnDraw
                .Series(0).Color = Color.Blue
                .Series(1).Color = tsiCustomization.Instance.ColorNegativeValue

                .AxisX.AdjustScale()
                .AxisX.AutoScale = True
                .AxisX.LabelsFormat.CustomFormat = pmResources.Properties.Resources.STR_DATE_FORMAT
                .AxisX.DataFormat.CustomFormat = pmResources.Properties.Resources.STR_DATE_FORMAT
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisX.Grids.Major.Visible = True
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelAngle = 90
                .AxisX.AutoScroll = False

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 4
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 4
                .AxisY.Step = 0

                .Series(0).Gallery = Gallery.Lines
                ' These per-series galleries replace ResetChart's default Bar: return becomes a
                ' line and drawdown a filled area.
                .Series(1).Gallery = Gallery.Area
                .Series(0).MarkerSize = 0
                .Series(0).Line.Width = 2

                Dim dtConfig As DataTable = DrawDs.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                .AllSeries.Border.Color = Color.Blue
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_POSITION_PCT_TOOLTIP

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Cumulative Return and Daily Drawdown (" & ex.Message & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the chart to a single empty series with the legend hidden and redraws it.
    ''' DisplayChart then imports the EmptyChart template.
    ''' </summary>
    Public Sub EmptyChart(ByRef chart1 As Chart, ds As DataSet)
        Me.ResetChart(chart1, 1)
        chart1.LegendBox.Visible = False
        chart1.Refresh()
    End Sub

    'CUMULATIVE RETURN
    Public Sub CumulativePct(ByRef chart1 As Chart, OpenDS As DataSet)

        ' Draws a line of cumulative percentage return over time from the CumulativePct table,
        ' with STR_DATE as X and STR_REPORT_PCT as Y.
        Try
            Dim dt_CummulativePctReturn As DataTable = OpenDS.Tables("CumulativePct")
            ' The empty check precedes ResetChart, so an empty table leaves the previous drawing,
            ' with only the template applied by DisplayChart.
            If dt_CummulativePctReturn.Rows.Count = 0 Then Exit Sub
            With chart1
                Me.ResetChart(chart1, 1)
                .Gallery = Gallery.Lines

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_REPORT_PCT, FieldUsage.Value))
                .DataSourceSettings.DataSource = dt_CummulativePctReturn

                Dim dtConfig As DataTable = OpenDS.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2


                .AxisX.AutoScale = True
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = pmResources.Properties.Resources.STR_DATE_FORMAT
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = pmResources.Properties.Resources.STR_DATE_FORMAT
                .AxisX.Grids.Major.TickMark = TickMark.None
                .AxisX.Grids.Major.Visible = True
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelAngle = 90
                .AxisX.AutoScroll = False
                .AxisX.ScaleUnit = 0
                .AxisX.AdjustScale()
                .AxisX.Step = 0
                .Series(0).MarkerSize = 0
                .Series(0).Line.Width = 2
                .Series(0).Text = pmResources.Properties.Resources.STR_RETURN

                .AllSeries.Border.Color = Color.Blue
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_CUMULATIVE_PCT_TOOLTIP

                .Refresh()
            End With

            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Cumulative Return Chart (" & ex.Message & ")")
        End Try
    End Sub

    'MAX ADVERSE EXCURSION
    Public Sub MaxExPct(ByVal itype As pexChartType,
                        ByRef chart1 As Chart,
                        ByVal MaxAdvDS As DataSet)
        ' This is the percentage counterpart of MaxEx. It reads the same table X with the same
        ' RU/DD, profit and loss columns, but both axes format as percentages with 2 decimals. The
        ' values are therefore expected as fractions, so 0.035 shows as 3.50%.
        Dim XAxis_Title As String = ""

        Try
            Dim dt As DataTable = MaxAdvDS.Tables("X")
            If dt.Rows.Count = 0 Then Exit Sub

            With chart1

                Me.ResetChart(chart1, 2)
                .Gallery = Gallery.Scatter
                ' The title choice matches MaxEx. For any type other than the two percentage
                ' excursions, the X title and the tooltip argument stay empty.
                Select Case itype
                    Case pexChartType.MaxAdvExPct
                        XAxis_Title = pmResources.Properties.Resources.STR_DRAWDOWN
                        .AxisX.Title.Text = XAxis_Title
                    Case pexChartType.MaxFavExPct
                        XAxis_Title = pmResources.Properties.Resources.STR_RUNUP
                        .AxisX.Title.Text = XAxis_Title
                End Select

                Dim dtConfig As DataTable = MaxAdvDS.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                'Max Ex X is returns (% or $) and is ALWAYS scalar - use numerical axes and not category sigma
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.ForceZero = True
                .AxisX.AdjustScale()
                .AxisX.AutoScale = True


                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.ForceZero = True
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.Title.Text = pmResources.Properties.Resources.STR_PROFIT_LOSS

                .Series(0).MarkerSize = 4
                .Series(0).MarkerShape = MarkerShape.Triangle
                .Series(1).MarkerSize = 4
                .Series(1).MarkerShape = MarkerShape.Cross
                .Series(0).Color = tsiCustomization.Instance.ColorPositiveValue
                .Series(1).Color = tsiCustomization.Instance.ColorNegativeValue

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_PROFIT, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_LOSS, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap("RU/DD", FieldUsage.XValue))
                .DataSourceSettings.DataSource = dt
                .DataSource = dt

                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2
                .AxisX.LabelsFormat.Format = AxisFormat.Percentage
                .AxisX.LabelsFormat.CustomFormat = "#0.00%"
                .AxisX.LabelsFormat.Decimals = 2
                .AxisX.DataFormat.Format = AxisFormat.Percentage
                .AxisX.DataFormat.CustomFormat = "#0.00%"
                .AxisX.DataFormat.Decimals = 2

                .Series(0).Text = pmResources.Properties.Resources.STR_PROFIT
                .Series(1).Text = pmResources.Properties.Resources.STR_LOSS

                .PlotAreaMargin.Left = 50
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue
                .AllSeries.Border.Visible = True

                'tooltip
                .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_MAX_EX_PCT_TOOLTIP, XAxis_Title)
            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating ADVEDPCT Graph (" & ex.Message & ")")
        End Try

    End Sub

    'EQUITY CURVE
    Public Sub DetailedEquityCurve(ByRef chart1 As Chart, EquityDS As DataSet)
        ' Draws closing equity as a line with trade-event markers. The Equity table supplies Close
        ' for series 0 and TradeOpen, TradeCloseWin and TradeCloseLose for scatter series 1 to 3,
        ' each drawn at its row's date. Four series are allocated up front to match the four Value
        ' fields.
        Try
            Me.ResetChart(chart1, 4)
            Dim dtEquity As DataTable = EquityDS.Tables("Equity")
            Dim iRows As Integer = dtEquity.Rows.Count
            ' ResetChart has already run above, so an empty table ends with a cleared, empty chart
            ' rather than the previous drawing.
            If iRows = 0 Then
                chart1.Data.Clear()
                Exit Sub
            End If
            'check time period - if < 1 yr -> show day/mo; else show month/year
            Dim dtStart As Date = CDate(dtEquity.Rows(0)(pmResources.Properties.Resources.STR_DATE))
            Dim dtEnd As Date = CDate(dtEquity.Rows(iRows - 1)(pmResources.Properties.Resources.STR_DATE))
            Dim bIsWeekly As Boolean = DateDiff(DateInterval.Day, dtStart, dtEnd) <= 5
            chart1.Gallery = Gallery.Lines

            Dim dt_GraphConfig As DataTable
            dt_GraphConfig = EquityDS.Tables("Config")
            Dim XAxis_CurrencySymbol As String
            Me.SetConfigParameters(chart1, dt_GraphConfig)
            Try
                XAxis_CurrencySymbol = dt_GraphConfig.Rows(0)("CurrencySymbol").ToString.Trim

            Catch ex As Exception
                XAxis_CurrencySymbol = ""
            End Try
            ' InitialCapital is converted outside any Try, so Config must have that column with a
            ' numeric value or the whole chart fails into the Catch.
            Dim XAxis_InitialCapital As Double = CDbl(dt_GraphConfig.Rows(0)("InitialCapital"))
            ' Double quotes are stripped first, and then an empty or "0" symbol becomes "$". For
            ' example, a Config value of "0" yields "$", and a euro sign wrapped in double quotes
            ' yields the bare euro sign.
            XAxis_CurrencySymbol = Replace(XAxis_CurrencySymbol, Chr(34), "")

            If XAxis_CurrencySymbol = "" Or XAxis_CurrencySymbol = "0" Then
                XAxis_CurrencySymbol = "$"
            End If

            With chart1

                'format Y axis
                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.General
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.DataFormat.Format = AxisFormat.General
                .AxisY.DataFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)


                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.DateTime
                .AxisX.LabelsFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.DataFormat.Format = AxisFormat.DateTime
                .AxisX.DataFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.LabelAngle = 0
                .AxisX.Step = -1
                .AxisX.Grids.Major.TickMark = TickMark.Outside

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.Label))

                Dim map_close As New FieldMap("Close", FieldUsage.Value)
                map_close.DisplayName = pmResources.Properties.Resources.STR_CLOSING_EQUITY
                .DataSourceSettings.Fields.Add(map_close)
                Dim map_TradeOpen As New FieldMap("TradeOpen", FieldUsage.Value)
                map_TradeOpen.DisplayName = pmResources.Properties.Resources.STR_TRADE_OPEN
                .DataSourceSettings.Fields.Add(map_TradeOpen)
                Dim map_TradeCloseWin As New FieldMap("TradeCloseWin", FieldUsage.Value)
                map_TradeCloseWin.DisplayName = pmResources.Properties.Resources.STR_WINNING_TRADE_CLOSE
                .DataSourceSettings.Fields.Add(map_TradeCloseWin)
                Dim map_TradeCloseLose As New FieldMap("TradeCloseLose", FieldUsage.Value)
                map_TradeCloseLose.DisplayName = pmResources.Properties.Resources.STR_LOSING_TRADE_CLOSE
                .DataSourceSettings.Fields.Add(map_TradeCloseLose)

                .DataSourceSettings.DataSource = dtEquity
                .DataSource = dtEquity
                .Series(0).Text = pmResources.Properties.Resources.STR_CLOSING_EQUITY
                .Series(0).MarkerShape = MarkerShape.None
                .Series(0).MarkerSize = 0
                .Series(0).Line.Width = 2
                .Series(1).Text = pmResources.Properties.Resources.STR_TRADE_OPEN
                .Series(1).Visible = True
                .Series(1).Gallery = Gallery.Scatter
                .Series(1).MarkerShape = MarkerShape.Diamond
                .Series(1).MarkerSize = 2
                .Series(1).Color = Color.Yellow

                .Series(2).Text = pmResources.Properties.Resources.STR_WINNING_TRADE_CLOSE
                .Series(2).Visible = True
                .Series(2).Gallery = Gallery.Scatter
                .Series(2).MarkerShape = MarkerShape.Triangle
                .Series(2).MarkerSize = 5
                .Series(2).Color = tsiCustomization.Instance.ColorPositiveValue

                .Series(3).Text = pmResources.Properties.Resources.STR_LOSING_TRADE_CLOSE
                .Series(3).Visible = True
                .Series(3).Gallery = Gallery.Scatter
                .Series(3).MarkerShape = MarkerShape.Cross
                .Series(3).MarkerSize = 4
                .Series(3).Color = tsiCustomization.Instance.ColorNegativeValue
                .PlotAreaMargin.Left = 75
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue
                .ToolTipFormat = pmResources.Properties.Resources.STR_EQUITY_CHART_TOOLTIP_FMT

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Equity Curve (" & ex.Message & ")")
        End Try
    End Sub
    ''' <summary>
    ''' Draws drawdown below the running equity peak for each period as an area in the
    ''' negative-value color (series 0), with new-peak bars (series 1), from the Underwater table. X
    ''' is the text label Period rather than a date.
    ''' </summary>
    Public Sub UnderwaterEquityCurve(ByRef chart1 As Chart, UnderwaterDS As DataSet)
        Dim XAxis_TimePeriod As String

        Try
            Dim dtUnderwaterEquity As DataTable = UnderwaterDS.Tables("Underwater")
            If dtUnderwaterEquity.Rows.Count = 0 Then
                chart1.Data.Clear()
                Exit Sub
            End If


            With chart1

                Me.ResetChart(chart1, 2)

                .Series(0).Gallery = Gallery.Area
                .Series(1).Gallery = Gallery.Bar

                Dim dt_Config As DataTable = UnderwaterDS.Tables("Config")
                ' Passing False skips the MinimumX and MaximumX block and the X AdjustScale,
                ' because this X axis carries Period labels rather than numeric positions.
                Me.SetConfigParameters(chart1, dt_Config, False)

                Try
                    XAxis_TimePeriod = dt_Config.Rows(0)("TimePeriod").ToString.Trim

                Catch ex As Exception
                    XAxis_TimePeriod = "week"
                End Try

                .AxisX.AutoScroll = False

                .AxisX.Title.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.General

                .AxisX.DataFormat.Format = AxisFormat.General
                .AxisX.LabelAngle = 45


                .AxisY.Title.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.Grids.Major.Visible = True
                .AxisY.Grids.Major.Style = Drawing2D.DashStyle.Dash
                .AxisX.Grids.Major.Visible = True
                .AxisX.Grids.Major.Style = Drawing2D.DashStyle.Dash
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MarkerSize = 0
                .AllSeries.MultipleColors = False

                .AllSeries.Border.Color = Color.Blue


                chart1.DataSourceSettings.Fields.Add(New FieldMap("Period", FieldUsage.Label))
                ' The column names are the STR_UNDERWATERPCT and STR_NEWPEAK resource texts, and
                ' they must match the provider's columns exactly.
                chart1.DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_UNDERWATERPCT, FieldUsage.Value))
                chart1.DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_NEWPEAK, FieldUsage.Value))
                chart1.DataSourceSettings.DataSource = dtUnderwaterEquity

                .DataSource = dtUnderwaterEquity


                .Series(0).Text = pmResources.Properties.Resources.STR_DRAWDOWN
                .Series(0).Line.Width = 1
                .Series(0).Color = tsiCustomization.Instance.ColorNegativeValue
                .Series(1).Text = pmResources.Properties.Resources.STR_NEW_EQUITY_PEAK
                .Series(1).Line.Width = 3
                .Series(1).Color = Color.Black

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top


                ' TimePeriod, which defaults to "week" when it cannot be read, is inserted into
                ' the tooltip text.
                .ToolTipFormat = String.Format(pmResources.Properties.Resources.STR_EQUITY_PEAK_TOOLTIP, XAxis_TimePeriod)
            End With

            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Equity Curve (" & ex.Message & ")")
        End Try
    End Sub

    'MONTHLY DRAWDOWN
    Public Sub MonthlyReturnDrawdown(ByRef chart1 As Chart, DrawDs As DataSet)

        ' Draws monthly returns and monthly drawdown as two bar series on one percentage axis,
        ' with drawdown in the negative-value color.
        Try
            ' A DataTableCollection name lookup falls back to a case-insensitive match when no
            ' table differs only by case, so "returndraw" still finds a table named ReturnDraw.
            Dim dtMonthlyReturnDraw As DataTable = DrawDs.Tables("returndraw")
            If dtMonthlyReturnDraw.Rows.Count = 0 Then Exit Sub
            With chart1
                Me.ResetChart(chart1, 2)
                .Gallery = Gallery.Bar

                .AxisX.AutoScroll = False
                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.CustomFormat = "#0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "#0.00%"
                .AxisY.DataFormat.Decimals = 2
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = "MMM, yyyy"
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = "MMM, yyyy"
                .AxisX.LabelAngle = 90
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.AutoScale = True
                .Series(0).MarkerSize = 0
                .AxisX.Grids.Major.TickMark = TickMark.None

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.XValue))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_RETURN, FieldUsage.Value))
                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DRAWDOWN, FieldUsage.Value))
                .DataSourceSettings.DataSource = dtMonthlyReturnDraw
                .DataSource = dtMonthlyReturnDraw

                Dim dt_GraphConfig As DataTable = DrawDs.Tables("Config")
                Me.SetConfigParameters(chart1, dt_GraphConfig)

                .AllSeries.Border.Color = Color.Blue


                .Series(1).Color = tsiCustomization.Instance.ColorNegativeValue

                .AxisY.Grids.Major.Visible = True

                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False

                .LegendBox.Visible = True
                .Series(0).Text = pmResources.Properties.Resources.STR_REPORT_MONTHLY_RETURNS
                .Series(1).Text = pmResources.Properties.Resources.STR_MONTHLY_DRAWDOWN
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .Series(0).MarkerSize = 2
                .Series(0).Line.Width = 2

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_MONTHLY_RETURN_DRAWDOWN_TOOLTIP

            End With
            SetPrintFooter(chart1)

        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Monthly Drawdown (" & ex.Message & ")")
        End Try

    End Sub
    'OPEN POSITION AS PCT OF INITIAL CAPITAL 
    Public Sub OpenPositionPct(ByRef chart1 As Chart, OpenDs As DataSet)
        ' Draws open position over time as a share of initial capital: a single line from the
        ' OpenPos table's Open column, with STR_DATE labels and a percentage Y axis forced through
        ' zero. The four InitCap types share this method, and which position side appears depends
        ' on the data.
        Try
            Dim dtOpenPos As DataTable = OpenDs.Tables("OpenPos")
            Dim iRows As Integer = dtOpenPos.Rows.Count
            If iRows = 0 Then Exit Sub
            'check time period - if < 1 yr -> show day/mo; else show month/year
            Dim dtStart As Date = CDate(dtOpenPos.Rows(0)(pmResources.Properties.Resources.STR_DATE))
            Dim dtEnd As Date = CDate(dtOpenPos.Rows(iRows - 1)(pmResources.Properties.Resources.STR_DATE))
            Dim bIsWeekly As Boolean = DateDiff(DateInterval.Day, dtStart, dtEnd) <= 5
            With chart1
                Me.ResetChart(chart1, 1)
                .AxisY.Visible = True
                .Gallery = Gallery.Lines
                .AxisX.Grids.Major.Visible = False
                .AxisY.Grids.Major.Visible = False

                Dim dtConfig As DataTable = OpenDs.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)

                .AxisX.KeyLabels.Clear()
                .AxisX.LabelAngle = 60
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)

                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
                ' The "##0.00%" format shows a fraction as a percentage, so a value of 1.25
                ' appears as 125.00%.
                .AxisY.LabelsFormat.CustomFormat = "##0.00%"
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.DataFormat.CustomFormat = "##0.00%"
                .AxisY.DataFormat.Decimals = 2

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.Label))
                .DataSourceSettings.Fields.Add(New FieldMap("Open", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtOpenPos


                .AxisX.AutoScale = True
                .AxisY.ForceZero = True
                .AxisY.AutoScale = True
                ' Refresh and RecalculateScale run after binding and axis setup, so the autoscaled
                ' range reflects the data before the series styling continues.
                .Refresh()
                .RecalculateScale()


                .Series(0).Text = pmResources.Properties.Resources.STR_OPEN_POSITION
                .Series(0).MarkerSize = 0
                .Series(0).Line.Width = 2


                'add legendarray
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue


                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_POSITION_PCT_TOOLTIP

            End With
            SetPrintFooter(chart1)
        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Open Position Chart (" & ex.Message & ")")
        End Try
    End Sub

    'OPEN POSITION
    Public Sub OpenPosition(ByRef chart1 As Chart, OpenDs As DataSet)
        ' Uses the same layout and date rule as OpenPositionPct, but the Y axis is in currency
        ' using the Config symbol. The four absolute position types share this method.
        Try
            Dim dtOpenPos As DataTable = OpenDs.Tables("OpenPos")
            Dim iRows As Integer = dtOpenPos.Rows.Count
            If iRows = 0 Then Exit Sub
            'check time period - if < 1 yr -> show day/mo; else show month/year
            Dim dtStart As Date = CDate(dtOpenPos.Rows(0)(pmResources.Properties.Resources.STR_DATE))
            Dim dtEnd As Date = CDate(dtOpenPos.Rows(iRows - 1)(pmResources.Properties.Resources.STR_DATE))
            Dim bIsWeekly As Boolean = DateDiff(DateInterval.Day, dtStart, dtEnd) <= 5

            With chart1
                Me.ResetChart(chart1, 1)
                .AxisY.Visible = True
                .Gallery = Gallery.Lines
                .AxisX.Grids.Major.Visible = False
                .AxisY.Grids.Major.Visible = False
                Dim dtConfig As DataTable = OpenDs.Tables("Config")
                Me.SetConfigParameters(chart1, dtConfig)
                Dim XAxis_CurrencySymbol As String

                Try
                    XAxis_CurrencySymbol = dtConfig.Rows(0)("CurrencySymbol").ToString.Trim
                Catch ex As Exception
                    XAxis_CurrencySymbol = ""
                End Try

                .AxisX.KeyLabels.Clear()
                .AxisX.LabelAngle = 60
                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.LabelsFormat.Format = AxisFormat.Date
                .AxisX.LabelsFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)
                .AxisX.DataFormat.Format = AxisFormat.Date
                .AxisX.DataFormat.CustomFormat = If(bIsWeekly, pmResources.Properties.Resources.STR_DATE_TIME_FORMAT, pmResources.Properties.Resources.STR_DATE_FORMAT)

                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.Format = AxisFormat.Currency
                .AxisY.LabelsFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.LabelsFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Currency
                .AxisY.DataFormat.CustomFormat = String.Format(pmResources.Properties.Resources.STR_CURRENCY_FORMAT, XAxis_CurrencySymbol, XAxis_CurrencySymbol)
                .AxisY.DataFormat.Decimals = 2

                .DataSourceSettings.Fields.Add(New FieldMap(pmResources.Properties.Resources.STR_DATE, FieldUsage.Label))
                .DataSourceSettings.Fields.Add(New FieldMap("Open", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtOpenPos


                .AxisX.AutoScale = True
                .AxisY.ForceZero = True
                .AxisY.AutoScale = True
                .Refresh()
                .RecalculateScale()


                .Series(0).Text = pmResources.Properties.Resources.STR_OPEN_POSITION
                .Series(0).MarkerSize = 0
                .Series(0).Line.Width = 2

                'add legendarray
                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 5
                .PlotAreaMargin.Right = 5
                .AllSeries.MultipleColors = False
                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top
                .AllSeries.Border.Color = Color.Blue


                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_POSITION_PCT_TOOLTIP


            End With

            SetPrintFooter(chart1)
        Catch ex As Exception
            chart1.Data.Clear()

            Throw New Exception("Error Creating Open Position Chart (" & ex.Message & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Draws a histogram of trades by bucket from the Trades table, with VRange text as the X
    ''' labels and VCount as the bar heights. chart1 is passed ByVal, but Chart is a reference type,
    ''' so every change still lands on the caller's chart.
    ''' </summary>
    Public Sub DistributionTrades(ByVal chart1 As Chart, TradeDS As DataSet, iType As pexChartType)

        Try
            Me.ResetChart(chart1, 1)
            Dim dtTradeData As DataTable = TradeDS.Tables("Trades")
            If dtTradeData.Rows.Count = 0 Then Exit Sub
            With chart1
                .DataSourceSettings.Fields.Add(New FieldMap("VRange", FieldUsage.Label))
                .DataSourceSettings.Fields.Add(New FieldMap("VCount", FieldUsage.Value))
                .DataSourceSettings.DataSource = dtTradeData
                .DataSource = dtTradeData
                .Gallery = Gallery.Bar


                .AxisX.AutoScroll = False

                .AxisY.ForceZero = False
                .AxisY.AdjustScale()
                .AxisY.AutoScale = True
                .AxisY.TextColor = Color.Black
                .AxisY.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisY.LabelsFormat.CustomFormat = "#"
                .AxisY.LabelsFormat.Format = AxisFormat.Number
                .AxisY.LabelsFormat.Decimals = 0
                .AxisY.Title.Text = "Frequency"
                .AxisY.Grids.Major.Visible = True

                .AxisX.TextColor = Color.Black
                .AxisX.Title.Font = New Font("Arial", 7, FontStyle.Bold)
                .AxisX.Step = 1
                .AxisX.AutoScale = True
                .AxisX.LabelAngle = -90
                .AxisX.Grids.Major.TickMark = TickMark.None

                .Series(0).Text = pmResources.Properties.Resources.STR_FREQUENCY
                .Series(0).BarShape = BarShape.Rectangle

                Dim dtConfig As DataTable = TradeDS.Tables("Config")


                Me.SetConfigParameters(chart1, dtConfig)


                .AllSeries.MultipleColors = False

                .PlotAreaMargin.Left = 65
                .PlotAreaMargin.Top = 30
                ' The bottom margin of 80 leaves room for the vertical VRange labels under the
                ' bars.
                .PlotAreaMargin.Bottom = 80

                .LegendBox.AutoSize = True
                .LegendBox.Dock = DockArea.Top

                'tooltip
                .ToolTipFormat = pmResources.Properties.Resources.STR_DISTRIBUTION_RETURN_GRAPH_TOOLTIP

                .Refresh()
                .RecalculateScale()
            End With

            SetPrintFooter(chart1)
        Catch ex As Exception
            chart1.Data.Clear()
            Throw New Exception("Error Creating Trade Distribution Chart (" & ex.Message & ")")
        End Try

    End Sub

    ''' <summary>
    ''' Applies the first row of a Config table to the chart and records the values in the instance
    ''' fields: title, Y and Y2 limits, optional X limits and the constant line. Title and Y limits
    ''' are read inside a Try each, so a missing column is skipped. The later reads use Rows(0)
    ''' outside any Try, so a Config with no rows, or no Config table at all, throws out of this
    ''' method.
    ''' </summary>
    Private Sub SetConfigParameters(ByRef chart1 As Chart, dtConfig As DataTable, Optional setXAxisScale As Boolean = True)

        'get chart title
        Try
            ' Only TrimEnd is applied, so leading spaces stay in the title. ResetChart guarantees
            ' at least one title, so the Else branch below is the usual path.
            mTitle = dtConfig.Rows(0)("ChartTitle").ToString.TrimEnd()


            'add title
            If chart1.Titles.Count = 0 Then
                Dim t As TitleDockable = New TitleDockable
                t.Text = mTitle
                t.Font = New Font("Arial", 12, FontStyle.Bold)
                chart1.Titles.Add(t)
            Else
                chart1.Titles(0).Text = mTitle
            End If
        Catch ex As Exception
        End Try

        'some links will be missing a given config value - use try
        'also trap for no config table (e.g. tradeefficiency)
        Try
            ' Only the primary Y axis gets the 50% padding; the Y2 and X limits below are applied
            ' exactly as read.
            mMinY = CDbl(dtConfig.Rows(0)("MinimumY"))
            ' The configured minimum is widened by half: MinimumY -0.20 gives an axis minimum of
            ' -0.30, and MinimumY 600 gives 300.
            chart1.AxisY.Min = mMinY - Abs(mMinY) * 0.5
        Catch ex As Exception

        End Try

        Try
            mMaxY = CDbl(dtConfig.Rows(0)("MaximumY"))
            ' The maximum is widened the same way: MaximumY 0.40 gives an axis maximum of 0.60.
            chart1.AxisY.Max = mMaxY + Abs(mMaxY) * 0.5
        Catch ex As Exception

        End Try

        ' Columns.Contains is reached through Rows(0).Table, so the table must have at least one
        ' row.
        If dtConfig.Rows(0).Table.Columns.Contains("MinimumY2") Then
            mMinY2 = CDbl(dtConfig.Rows(0)("MinimumY2"))
            chart1.AxisY2.Min = mMinY2
        End If

        If dtConfig.Rows(0).Table.Columns.Contains("MaximumY2") Then
            mMaxY2 = CDbl(dtConfig.Rows(0)("MaximumY2"))
            chart1.AxisY2.Max = mMaxY2
        End If

        ' Only UnderwaterEquityCurve passes False; every other caller uses the default True.
        If setXAxisScale Then
            If dtConfig.Rows(0).Table.Columns.Contains("MinimumX") Then
                mMinX = CDbl(dtConfig.Rows(0)("MinimumX"))
                chart1.AxisX.Min = mMinX
            End If

            If dtConfig.Rows(0).Table.Columns.Contains("MaximumX") Then
                mMaxX = CDbl(dtConfig.Rows(0)("MaximumX"))
                chart1.AxisX.Max = mMaxX
            End If
            ' X is rescaled only on this path, while both Y axes are rescaled below after their
            ' limits are set.
            chart1.AxisX.AdjustScale()
        End If

        chart1.AxisY.AdjustScale()
        chart1.AxisY2.AdjustScale()

        ' Without this column mConstLine stays unchanged, so TotalEfficiency can show a value from
        ' an earlier Config.
        If dtConfig.Rows(0).Table.Columns.Contains("ConstantLine") Then
            mConstLine = CDbl(dtConfig.Rows(0)("ConstantLine"))
        End If


    End Sub

    ''' <summary>
    ''' Lists every chart type, EmptyChart included, as rows of a table named Charts inside a new
    ''' DataSet. Value holds the enum's integer and Display holds its raw member name, not the
    ''' localized caption that GetChartTypeString returns. GetNames and GetValues both return
    ''' members in ascending value order, so index j pairs each name with its value; for example,
    ''' row 12 holds 12 and "VAMI".
    ''' </summary>
    Public Function GetChartTypes() As DataSet
        Dim dsReturn As New DataSet
        Dim dtCharts As New DataTable
        Dim drCharts As DataRow

        Dim sEnumNames As String() = System.Enum.GetNames(GetType(pexChartType))
        Dim iEnumValues As Integer() = CType(System.Enum.GetValues(GetType(pexChartType)), Integer())
        Dim j As Integer

        dtCharts.Columns.Add(New DataColumn("Value", GetType(Integer)))
        dtCharts.Columns.Add(New DataColumn("Display", GetType(String)))

        For j = 0 To sEnumNames.Length - 1
            drCharts = dtCharts.NewRow
            drCharts(0) = iEnumValues(j)
            drCharts(1) = sEnumNames(j)
            dtCharts.Rows.Add(drCharts)
        Next

        dtCharts.TableName = "Charts"
        dsReturn.Tables.Add(dtCharts)
        Return dsReturn
    End Function
    ''' <summary>
    ''' Returns the chart to a neutral state: clears data, field mappings, data source, extensions,
    ''' series and custom grid lines; blanks every title; resets axis scales and steps; hides
    ''' AxisY2, grids and point labels; and applies the shared colors with a Bar gallery. It then
    ''' allocates numSeries series so the caller can style Series(0) to Series(numSeries-1) before
    ''' binding. Every drawing method calls it first or just after its empty check and overrides
    ''' these defaults as needed.
    ''' </summary>
    Private Sub ResetChart(ByRef chart1 As Chart, ByVal numSeries As Integer)
        'Reset Chart
        chart1.Data.Clear()
        chart1.DataSourceSettings.Fields.Clear()
        chart1.DataSource = Nothing
        chart1.Extensions.Clear()
        chart1.Series.ClearText()
        chart1.Series.Clear()
        ' At least one title exists after this block, so SetConfigParameters normally takes its
        ' Titles(0) branch.
        If chart1.Titles.Count = 0 Then
            Dim t As TitleDockable = New TitleDockable
            t.Font = New Font("Arial", 12, FontStyle.Bold)
            t.Text = ""
            chart1.Titles.Add(t)
        End If

        ' The count goes to 0 and then to numSeries. For example, MaxEx passes 2, so Series(0) and
        ' Series(1) exist for profit and loss styling before any data is bound.
        chart1.Data.Series = 0
        chart1.Data.Series = numSeries

        chart1.View3D.Enabled = False
        chart1.DataGrid.Visible = False

        ' The loop runs over the series allocated just above, hiding their borders and blanking
        ' their captions.
        For j = 0 To chart1.Series.Count - 1
            chart1.Series(j).Border.Visible = False 'set to if necessary to get rid of line
            chart1.Series(j).Text = ""
            chart1.Series(j).Border.Effect = BorderEffect.None
            chart1.Series(j).Text = ""
        Next

        For j = 0 To chart1.Titles.Count - 1
            chart1.Titles(j).Text = ""
            chart1.Titles(j).Font = New Font("Arial", 12, FontStyle.Bold)
        Next

        chart1.AxisX.Title.Text = ""
        chart1.AxisY.Title.Text = ""
        chart1.AxisY2.Title.Text = ""
        chart1.AxisY2.Visible = False
        chart1.AxisY.ResetScale()
        chart1.AxisY2.ResetScale()
        chart1.AxisX.ResetScale()
        chart1.AxisY.Step = 0
        chart1.AxisY2.Step = 0
        chart1.AxisX.Step = 0
        ' LogBase 0 restores a linear Y scale for the next chart.
        chart1.AxisY.LogBase = 0

        chart1.ToolTipFormat = String.Empty

        chart1.AxisX.Labels.Clear()
        chart1.AxisY.Labels.Clear()
        chart1.AxisY2.Labels.Clear()
        chart1.Series.Clear()
        chart1.AxisX.Grids.Major.Visible = False
        chart1.AxisY.Grids.Major.Visible = False
        chart1.AxisY2.Grids.Major.Visible = False
        chart1.AxisX.LabelsFormat.CustomFormat = "0" 'MUST BE SET TO SOMETHING MEANINGLESS OR IT CRASHES!!!
        chart1.AxisY.LabelsFormat.CustomFormat = "0"
        chart1.AxisX.LabelsFormat.Format = AxisFormat.General
        chart1.AxisY.LabelsFormat.Format = AxisFormat.General
        chart1.AxisX.LabelAngle = 0
        chart1.AxisY.LabelAngle = 0
        chart1.AxisY2.LabelAngle = 0
        chart1.AxisX.Staggered = False
        chart1.AxisY.Staggered = False
        chart1.AxisY2.Staggered = False
        chart1.AllSeries.Border.Visible = False
        chart1.AllSeries.PointLabels.Visible = False
        chart1.AxisX.Step = 0
        chart1.AxisX.CustomGridLines.Clear()
        chart1.AxisY.CustomGridLines.Clear()

        chart1.ToolBar.Visible = True
        ' The palette, colors and default Bar gallery are shared by all charts, and each drawing
        ' method changes the Gallery afterwards as it needs.
        chart1.Palette = "Nature.Sky"
        chart1.Gallery = Gallery.Bar
        chart1.ForeColor = Color.FromArgb(65, 70, 92)
        chart1.PlotAreaColor = Color.FromArgb(207, 220, 232)
        chart1.AllSeries.FillMode = FillMode.Solid
        chart1.BackColor = Color.FromArgb(198, 208, 218)
        chart1.ToolTipFormat = ""

    End Sub
    Private Sub SetPrintFooter(ByRef chart1 As Chart)

    End Sub

    ''' <summary>
    ''' Applies Chart Format Template
    ''' </summary>
    Private Sub ApplyTemplate(ByRef chart1 As Chart, iChartType As Integer)

        ' The file name is built from the numeric type value: for VAMI, 12, it is chstype12.dat in
        ' the templates directory that dspDirectoryMapper reports. A missing file is skipped,
        ' leaving only the styling the drawing method applied, while an existing file is imported
        ' in binary form over that styling.
        Dim sTemplateFile As String = Path.Combine(dspDirectoryMapper.Instance.TemplatesDir, "chstype" & iChartType.ToString & ".dat")
        Dim chartTemplate As New IO.FileInfo(sTemplateFile)
        If chartTemplate.Exists Then
            chart1.Import(FileFormat.Binary, sTemplateFile)
        End If
    End Sub

End Class
