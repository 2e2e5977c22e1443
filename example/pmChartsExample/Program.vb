Imports ChartFX.WinForms
Imports pmCharts

''' <summary>
''' With no arguments, lists the chart types. With TYPE FILE, draws chart TYPE from the DataSet
''' XML file FILE (with its inline schema) and prints what the chart holds.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        Try
            ' With no arguments, each row of the Charts table prints its Value, its Display text
            ' and what GetChartTypeString returns for that type with "$". EmptyChart skips that
            ' call and prints an empty third column.
            If args.Length = 0 Then
                For Each row As DataRow In New pmChart().GetChartTypes().Tables("Charts").Rows
                    Dim chartType = CType(row("Value"), pmChart.pexChartType)
                    Dim text = If(chartType = pmChart.pexChartType.EmptyChart, "", pmChart.GetChartTypeString(chartType, "$"))
                    Console.WriteLine("{0}" & vbTab & "{1}" & vbTab & "{2}", row("Value"), row("Display"), text)
                Next
                Return 0
            End If
            ' One argument, or three or more, throws here, so the Catch prints the usage text and
            ' the program exits with 1.
            If args.Length <> 2 Then Throw New ArgumentException("Usage: pmChartsExample [TYPE FILE]")

            ' Enum.Parse takes a member name, matched by case, or a number. An unknown name
            ' throws, which also ends in exit code 1.
            Dim requested = CType([Enum].Parse(GetType(pmChart.pexChartType), args(0)), pmChart.pexChartType)
            Dim ds As New DataSet
            ds.ReadXml(args(1))
            Dim chart As New Chart
            Call New pmChart().DisplayChart(requested, chart, ds)

            Console.WriteLine("Chart: {0}", requested)
            Console.WriteLine("Title: {0}", If(chart.Titles.Count > 0, chart.Titles(0).Text, ""))
            For s = 0 To chart.Data.Series - 1
                Console.WriteLine("Series {0}: {1}", s, chart.Series(s).Text)
                For p = 0 To chart.Data.Points - 1
                    ' Under the Date label format, X values are OLE Automation dates, so they are
                    ' turned back into dates and printed with the axis custom format; otherwise
                    ' the raw number is printed.
                    Dim x As String = If(chart.AxisX.LabelsFormat.Format = AxisFormat.Date, Date.FromOADate(chart.Data.X(s, p)).ToString(chart.AxisX.LabelsFormat.CustomFormat), chart.Data.X(s, p).ToString())
                    ' A point is named by its label if it has one, else by its key label, else by
                    ' its X text.
                    Dim at As String = If(p < chart.AxisX.Labels.Count, chart.AxisX.Labels(p),
                                       If(p < chart.AxisX.KeyLabels.Count, chart.AxisX.KeyLabels(p), x))
                    Console.WriteLine("  {0}" & vbTab & "{1}", at, chart.Data(s, p))
                Next
            Next
            Console.WriteLine("AxisY: Min {0}, Max {1}, labels {2}", chart.AxisY.Min, chart.AxisY.Max, chart.AxisY.LabelsFormat.CustomFormat)
            Console.WriteLine("Tooltip: {0}", chart.ToolTipFormat)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
