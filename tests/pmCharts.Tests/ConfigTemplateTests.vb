Imports System.Drawing
Imports System.IO
Imports ChartFX.WinForms
Imports pmDataSetProviders
Imports R = pmResources.Properties.Resources

''' <summary>Config settings and chart templates.</summary>
Public Class ConfigTemplateTests
    ''' <summary>
    ''' Builds two VAMI points and a one-row Config from name, value pairs, so each call varies only
    ''' the settings.
    ''' </summary>
    Private Shared Function VamiData(ParamArray config As Object()) As DataSet
        Dim ds As New DataSet
        AddTable(ds, "VAMI", {R.STR_DATE, "VAMI", R.STR_DRAWDOWN}, {Day1, 1000.0, 0.0}, {Day2, 980.0, -0.02})
        AddConfig(ds, config)
        Return ds
    End Function

    <Fact>
    Public Sub ConfigSetsTheTitleAndEveryAxisMinimumAndMaximum()
        Dim chart = Draw(pmChart.pexChartType.VAMI, VamiData("ChartTitle", "Scaled ", "MinimumY", -0.2, "MaximumY", 0.4,
                                                             "MinimumY2", -0.5, "MaximumY2", 0.1, "MinimumX", 1.0, "MaximumX", 5.0))
        ' The title is trimmed: "Scaled " comes back as "Scaled".
        Assert.Equal("Scaled", chart.Titles(0).Text)
        ' The Y bounds are widened by 1.5: -0.2 becomes -0.3 and 0.4 becomes 0.6, compared to 10
        ' digits to allow rounding. Y2 and X below keep their values.
        Assert.Equal(-0.3, chart.AxisY.Min, 10)
        Assert.Equal(0.6, chart.AxisY.Max, 10)
        Assert.Equal(-0.5, chart.AxisY2.Min)
        Assert.Equal(0.1, chart.AxisY2.Max)
        Assert.Equal(1.0, chart.AxisX.Min)
        Assert.Equal(5.0, chart.AxisX.Max)

        chart = Draw(pmChart.pexChartType.VAMI, VamiData("ChartTitle", "Minimum only", "MinimumY2", -0.5))
        Assert.Equal(-0.5, chart.AxisY2.Min)
        ' With only a minimum given, the maximum stays unset and reads back as NaN.
        Assert.True(Double.IsNaN(chart.AxisY2.Max))
    End Sub

    <Fact>
    Public Sub VamiAndDrawdownKeepsTheConfigTitleAndScale()
        Dim chart = Draw(pmChart.pexChartType.VAMIandWeeklyDrawdown, VamiData("ChartTitle", "VAMI weekly", "MinimumY", 600.0, "MaximumY", 800.0))
        Assert.Equal("VAMI weekly", chart.Titles(0).Text)
        ' A positive minimum is halved and the maximum is multiplied by 1.5: 600 becomes 300 and
        ' 800 becomes 1200.
        Assert.Equal(300.0, chart.AxisY.Min)
        Assert.Equal(1200.0, chart.AxisY.Max)

        chart = Draw(pmChart.pexChartType.VAMIandWeeklyDrawdown, VamiData("ChartTitle", "Losses", "MinimumY", -800.0, "MaximumY", -600.0))
        ' Negative bounds still move outward: -800 times 1.5 gives -1200, and -600 halved gives
        ' -300.
        Assert.Equal(-1200.0, chart.AxisY.Min)
        Assert.Equal(-300.0, chart.AxisY.Max)
    End Sub

    <Fact>
    Public Sub ATypesTemplateReplacesTheBuildersAppearance()
        Dim template As New Chart With {.Palette = "Mesa", .Gallery = Gallery.Area, .BackColor = Color.White, .ForeColor = Color.Navy, .PlotAreaColor = Color.Ivory}
        ' Templates are found by the type's integer value, as chstype12.dat for VAMI, in the
        ' templates directory.
        Dim file = Path.Combine(dspDirectoryMapper.Instance.TemplatesDir, "chstype" & CInt(pmChart.pexChartType.VAMI) & ".dat")
        Directory.CreateDirectory(dspDirectoryMapper.Instance.TemplatesDir)
        template.Export(FileFormat.Binary, file)
        ' The Finally block deletes the template, so a failing assert can't leave it to restyle
        ' later charts.
        Try
            Dim chart = Draw(pmChart.pexChartType.VAMI, VamiData("ChartTitle", "Templated"))
            Assert.Equal("Mesa", chart.Palette)
            Assert.Equal(Gallery.Area, chart.Gallery)
            Assert.Equal(Color.White.ToArgb(), chart.BackColor.ToArgb())
            Assert.Equal(Color.Navy.ToArgb(), chart.ForeColor.ToArgb())
            Assert.Equal(Color.Ivory.ToArgb(), chart.PlotAreaColor.ToArgb())
            ' The template changes only appearance, and the values still come from the data set.
            Assert.Equal({1000.0, 980.0}, SeriesValues(chart, 0))

            chart = Draw(pmChart.pexChartType.VAMIandMonthlyDrawdown, VamiData("ChartTitle", "Other type"))
            ' A template for one type leaves other types on the default palette.
            Assert.Equal("Nature.Sky", chart.Palette)
        Finally
            IO.File.Delete(file)
        End Try
        ' With the file gone, the builder's defaults return: Nature.Sky, a bar gallery and a 198,
        ' 208, 218 background.
        Dim plain = Draw(pmChart.pexChartType.VAMI, VamiData("ChartTitle", "Plain"))
        Assert.Equal("Nature.Sky", plain.Palette)
        Assert.Equal(Gallery.Bar, plain.Gallery)
        Assert.Equal(Color.FromArgb(198, 208, 218).ToArgb(), plain.BackColor.ToArgb())
    End Sub
End Class
