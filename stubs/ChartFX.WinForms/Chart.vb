' STAND-IN for the commercial ChartFX for WinForms chart control, which no package registry
' serves. It draws nothing: it keeps every setting that pmChart writes and the data that it
' binds through its FieldMaps, so that a caller can read back what a chart would show. Only the
' members pmChart uses are here, with the readers a caller needs and Export for templates.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Keeps every chart setting in plain properties and draws nothing. Assigning a DataTable to
''' DataSource, directly or through DataSourceSettings, runs Bind, so FieldMaps must be in
''' DataSourceSettings.Fields before that assignment. Bind reads the table's rows through those
''' FieldMaps into Data and the X axis label lists, and it sets the number of series to the number
''' of Value fields. DataValues and DataSourceSettings both hold the owning Chart, so Data.Series
''' reads and resizes that chart's Series. Export and Import exchange only the palette, the gallery
''' and three colours, in one fixed order that both methods must keep.
''' </summary>
Public Enum FieldUsage
    Value
    XValue
    Label
    KeyLabel
    NotUsed
End Enum

Public Enum Gallery
    Lines
    Bar
    Area
    Scatter
    Pie
End Enum

Public Enum AxisFormat
    General
    Number = 1
    Currency
    Percentage = 4
    [Date]
    DateTime
End Enum

Public Enum MarkerShape
    None
    Circle
    Triangle
    Cross
    Diamond
End Enum

Public Enum DockArea
    Top
    Bottom
End Enum

Public Enum BarShape
    Rectangle
End Enum

Public Enum TickMark
    None
    Outside
    Cross
End Enum

Public Enum BorderEffect
    None
End Enum

Public Enum FillMode
    Solid
End Enum

Public Enum FileFormat
    Binary
End Enum

Public Class Chart
    Inherits Control

    Public ReadOnly Property AllSeries As New SeriesAttributes
    Public ReadOnly Property AxisX As New Axis
    Public ReadOnly Property AxisY As New Axis
    Public ReadOnly Property AxisY2 As New Axis
    Public ReadOnly Property Data As DataValues
    Public ReadOnly Property DataSourceSettings As DataSourceSettings
    Public ReadOnly Property Series As New SeriesCollection
    Public ReadOnly Property Titles As New List(Of TitleDockable)
    Public ReadOnly Property Extensions As New List(Of Object)
    Public ReadOnly Property LegendBox As New LegendBox
    Public ReadOnly Property PlotAreaMargin As New Margin
    Public ReadOnly Property ToolBar As New ToolBar
    Public ReadOnly Property DataGrid As New DataGrid
    Public ReadOnly Property View3D As New View3D
    Public Property Gallery As Gallery
    Public Property Palette As String = ""
    Public Property PlotAreaColor As Color
    Public Property ToolTipFormat As String = ""
    Private mDataSource As Object

    Public Sub New()
        Data = New DataValues(Me)
        DataSourceSettings = New DataSourceSettings(Me)
    End Sub

    ''' <summary>
    ''' Setting a DataTable loads it at once through the FieldMaps added so far, row by row in the
    ''' order of its DefaultView, as data binding reads a table.
    ''' </summary>
    Public Property DataSource As Object
        Get
            Return mDataSource
        End Get
        Set(value As Object)
            mDataSource = value
            Bind(TryCast(value, DataTable))
        End Set
    End Property

    Friend Sub Bind(table As DataTable)
        If table Is Nothing Then Return
        Dim fields = DataSourceSettings.Fields.Where(Function(f) f.Usage <> FieldUsage.NotUsed).ToList()
        For Each f In fields
            If Not table.Columns.Contains(f.Name) Then Throw New ArgumentException("Column '" & f.Name & "' does not belong to table " & table.TableName & ".")
        Next
        Dim valueFields = fields.Where(Function(f) f.Usage = FieldUsage.Value).ToList()
        Dim xField = fields.FirstOrDefault(Function(f) f.Usage = FieldUsage.XValue)
        Data.Clear()
        Data.Series = valueFields.Count
        Dim view = table.DefaultView
        Dim rows = view.Count
        Data.Values = New Double(valueFields.Count - 1, rows - 1) {}
        Data.XValues = New Double(valueFields.Count - 1, rows - 1) {}
        For i = 0 To valueFields.Count - 1
            Series(i).Text = If(String.IsNullOrEmpty(valueFields(i).DisplayName), valueFields(i).Name, valueFields(i).DisplayName)
            For p = 0 To rows - 1
                Data.Values(i, p) = ToDouble(view(p)(valueFields(i).Name))
                If xField IsNot Nothing Then Data.XValues(i, p) = ToDouble(view(p)(xField.Name))
            Next
        Next
        For Each row As DataRowView In view
            For Each f In fields
                If f.Usage = FieldUsage.Label Then AxisX.Labels.Add(row(f.Name).ToString())
                If f.Usage = FieldUsage.KeyLabel Then AxisX.KeyLabels.Add(row(f.Name).ToString())
            Next
        Next
        Data.Points = rows
    End Sub

    Private Shared Function ToDouble(value As Object) As Double
        If TypeOf value Is DBNull Then Return Double.NaN
        If TypeOf value Is Date Then Return CDate(value).ToOADate()
        Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The layout of the scale is the renderer's; no setting changes.</summary>
    Public Sub RecalculateScale()
    End Sub

    ''' <summary>Writes the chart's appearance, not its data, as a template.</summary>
    Public Sub Export(format As FileFormat, fileName As String)
        ' The format argument is ignored here, and only the five appearance values below are
        ' written, unlike ChartFX, where the FileFormat passed chooses how the chart is exported.
        Using writer As New BinaryWriter(File.Create(fileName))
            writer.Write(Palette)
            writer.Write(CInt(Gallery))
            writer.Write(BackColor.ToArgb())
            writer.Write(ForeColor.ToArgb())
            writer.Write(PlotAreaColor.ToArgb())
        End Using
    End Sub

    ''' <summary>Reads a template written by Export and applies it.</summary>
    Public Sub Import(format As FileFormat, fileName As String)
        Using reader As New BinaryReader(File.OpenRead(fileName))
            Palette = reader.ReadString()
            Gallery = CType(reader.ReadInt32(), Gallery)
            BackColor = Color.FromArgb(reader.ReadInt32())
            ForeColor = Color.FromArgb(reader.ReadInt32())
            PlotAreaColor = Color.FromArgb(reader.ReadInt32())
        End Using
    End Sub
End Class

Public Class DataValues
    Private ReadOnly mChart As Chart
    Friend Values As Double(,)
    Friend XValues As Double(,)

    Friend Sub New(chart As Chart)
        mChart = chart
    End Sub

    Public Property Points As Integer

    Public Property Series As Integer
        Get
            Return mChart.Series.Count
        End Get
        Set(value As Integer)
            mChart.Series.Resize(value)
        End Set
    End Property

    Default Public ReadOnly Property Item(series As Integer, point As Integer) As Double
        Get
            Return Values(series, point)
        End Get
    End Property

    Public ReadOnly Property X(series As Integer, point As Integer) As Double
        Get
            Return XValues(series, point)
        End Get
    End Property

    ''' <summary>Drops the points and the axis labels; series and their attributes stay.</summary>
    Public Sub Clear()
        Values = Nothing
        XValues = Nothing
        Points = 0
        mChart.AxisX.Labels.Clear()
        mChart.AxisX.KeyLabels.Clear()
    End Sub
End Class

Public Class DataSourceSettings
    Private ReadOnly mChart As Chart

    Friend Sub New(chart As Chart)
        mChart = chart
    End Sub

    Public ReadOnly Property Fields As New List(Of FieldMap)

    Public Property DataSource As Object
        Get
            Return mChart.DataSource
        End Get
        Set(value As Object)
            mChart.DataSource = value
        End Set
    End Property
End Class

Public Class FieldMap
    Public Sub New(name As String, usage As FieldUsage)
        Me.Name = name
        Me.Usage = usage
    End Sub

    Public Property Name As String
    Public Property Usage As FieldUsage
    Public Property DisplayName As String = ""
End Class

Public Class SeriesCollection
    Private ReadOnly mItems As New List(Of SeriesAttributes)

    Default Public ReadOnly Property Item(index As Integer) As SeriesAttributes
        Get
            Return mItems(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    ''' <summary>Puts every series' attributes back to their defaults; the count stays.</summary>
    Public Sub Clear()
        For i = 0 To mItems.Count - 1
            mItems(i) = New SeriesAttributes
        Next
    End Sub

    Public Sub ClearText()
        For Each s In mItems
            s.Text = ""
        Next
    End Sub

    Friend Sub Resize(count As Integer)
        If count < mItems.Count Then mItems.RemoveRange(count, mItems.Count - count)
        While mItems.Count < count
            mItems.Add(New SeriesAttributes)
        End While
    End Sub
End Class

Public Class SeriesAttributes
    Public Property AxisY As Axis
    Public Property BarShape As BarShape
    Public ReadOnly Property Border As New Border
    Public Property Color As Color
    Public Property FillMode As FillMode
    Public Property Gallery As Gallery
    Public ReadOnly Property Line As New LineAttributes
    Public Property MarkerShape As MarkerShape
    Public Property MarkerSize As Integer
    Public Property MultipleColors As Boolean
    Public ReadOnly Property PointLabels As New PointLabels
    Public Property Text As String = ""
    Public Property Visible As Boolean = True
End Class

Public Class Border
    Public Property Color As Color
    Public Property Effect As BorderEffect
    Public Property Visible As Boolean
End Class

Public Class LineAttributes
    Public Property Style As DashStyle
    Public Property Width As Integer
End Class

Public Class PointLabels
    Public Property Format As String = ""
    Public Property Visible As Boolean
End Class

Public Class Axis
    Public Property AutoScale As Boolean = True
    Public Property AutoScroll As Boolean
    Public ReadOnly Property CustomGridLines As New List(Of CustomGridLine)
    Public ReadOnly Property DataFormat As New ValueFormat
    Public ReadOnly Property LabelsFormat As New ValueFormat
    Public Property ForceZero As Boolean
    Public ReadOnly Property Grids As New Grids
    Public ReadOnly Property KeyLabels As New List(Of String)
    Public ReadOnly Property Labels As New List(Of String)
    Public Property LabelAngle As Integer
    Public Property LogBase As Double
    ''' <summary>Double.NaN means automatic.</summary>
    Public Property Min As Double = Double.NaN
    Public Property Max As Double = Double.NaN
    Public Property ScaleUnit As Double
    Public Property Staggered As Boolean
    Public Property [Step] As Double
    Public Property TextColor As Color
    Public ReadOnly Property Title As New Title
    Public Property Visible As Boolean = True

    Public Sub ResetScale()
        Min = Double.NaN
        Max = Double.NaN
    End Sub

    ''' <summary>The layout of the scale is the renderer's; no setting changes.</summary>
    Public Sub AdjustScale()
    End Sub
End Class

Public Class ValueFormat
    Public Property CustomFormat As String = ""
    Public Property Decimals As Integer
    Public Property Format As AxisFormat
End Class

Public Class Grids
    Public ReadOnly Property Major As New GridLine
End Class

Public Class GridLine
    Public Property Style As DashStyle
    Public Property TickMark As TickMark
    Public Property Visible As Boolean
End Class

Public Class CustomGridLine
    Public Property Color As Color
    Public Property Font As Font
    Public Property Style As DashStyle
    Public Property Text As String = ""
    Public Property TextColor As Color
    Public Property Value As Double
    Public Property Width As Integer
End Class

Public Class Title
    Public Property Text As String = ""
    Public Property Font As Font
    Public Property TextColor As Color
End Class

Public Class TitleDockable
    Inherits Title
End Class

Public Class LegendBox
    Public Property AutoSize As Boolean
    Public Property Dock As DockArea
    Public Property Visible As Boolean = True
End Class

Public Class Margin
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property Right As Integer
    Public Property Bottom As Integer
End Class

Public Class ToolBar
    Public Property Visible As Boolean
End Class

Public Class DataGrid
    Public Property Visible As Boolean
End Class

Public Class View3D
    Public Property Enabled As Boolean
End Class
