' Stand-in for DevExpress.XtraCharts (with DevExpress.XtraCharts.Printing), the commercial chart
' control that src/graphique.vb draws the pivot data with. No package registry serves it, so this
' file gives the types and members graphique uses: a WinForms control that draws lines, bars, areas
' and pies plainly with GDI+, prints through a PrintPreviewDialog and exports its titles, series and
' points as a table through StandIns.TableWriter (HTML, MHT, PDF, XLS), or as an image of its drawing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports DevExpress.XtraCharts.Printing
Imports StandIns

Namespace DevExpress.XtraCharts.Printing

    Public Enum PrintSizeMode
        None
        Stretch
        Zoom
    End Enum

End Namespace

Namespace DevExpress.XtraCharts

    ''' <summary>
    ''' Only these five kinds exist in this stub; the real ViewType enumeration has many more, such
    ''' as Spline, Doughnut and the stacked and 3D bar kinds.
    ''' </summary>
    Public Enum ViewType
        Line
        Bar
        Area
        Pie
        Pie3D
    End Enum

    ''' <summary>What a point label shows.</summary>
    Public Enum PointView
        Undefined
        Argument
        Values
        ArgumentAndValues
        SeriesName
    End Enum

    ''' <summary>
    ''' This stub has only three formats, each fixed at two decimals for Number and Percent in
    ''' FormatValue; the real NumericFormat also offers Currency, Scientific and FixedPoint, with
    ''' the decimals set by a precision option.
    ''' </summary>
    Public Enum NumericFormat
        General
        Number
        Percent
    End Enum

    ' ---------- views ----------

    ''' <summary>The kind of drawing of a series.</summary>
    Public Class SeriesViewBase
        Implements ISupportInitialize

        Private ReadOnly m_type As ViewType

        Public Sub New(type As ViewType)
            m_type = type
        End Sub

        Public ReadOnly Property ViewType As ViewType
            Get
                Return m_type
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LineSeriesView
        Inherits SeriesViewBase

        Public Sub New()
            MyBase.New(ViewType.Line)
        End Sub
    End Class

    ''' <summary>Bar labels; graphique only creates one.</summary>
    Public Class SideBySideBarSeriesLabel
    End Class

    ' ---------- point options ----------

    Public Class NumericOptions
        Friend Owner As PointOptions
        Private m_format As NumericFormat = NumericFormat.General

        Public Property Format As NumericFormat
            Get
                Return m_format
            End Get
            Set(value As NumericFormat)
                m_format = value
                If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property

        Friend Function FormatValue(v As Double) As String
            Select Case m_format
                Case NumericFormat.Number
                    Return v.ToString("N2")
                Case NumericFormat.Percent
                    Return v.ToString("P2")
                Case Else
                    Return v.ToString("G")
            End Select
        End Function
    End Class

    Public Class PercentOptions
        Friend Owner As PointOptions
        Private m_asPercent As Boolean
        Private m_precision As Integer = 2

        ''' <summary>Show each value as its share of the series total.</summary>
        Public Property ValueAsPercent As Boolean
            Get
                Return m_asPercent
            End Get
            Set(value As Boolean)
                m_asPercent = value
                If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property

        ''' <summary>Decimals of the percentage.</summary>
        Public Property ValuePercentPrecision As Integer
            Get
                Return m_precision
            End Get
            Set(value As Integer)
                m_precision = value
                If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property
    End Class

    Public Class PointOptions
        Friend Owner As DevExpress.XtraCharts.Series
        Private m_view As PointView = PointView.Values
        Private ReadOnly m_numeric As New NumericOptions()

        Public Sub New()
            m_numeric.Owner = Me
        End Sub

        Public Property PointView As PointView
            Get
                Return m_view
            End Get
            Set(value As PointView)
                m_view = value
                Changed()
            End Set
        End Property

        Public ReadOnly Property ValueNumericOptions As NumericOptions
            Get
                Return m_numeric
            End Get
        End Property

        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.Changed()
        End Sub

        Friend Overridable Function ValueText(value As Double, total As Double) As String
            Return m_numeric.FormatValue(value)
        End Function

        ''' <summary>The label of a point, as PointView asks.</summary>
        Friend Function Label(point As SeriesPoint, total As Double) As String
            Dim v = ValueText(point.Value, total)
            Select Case m_view
                Case PointView.Argument
                    Return point.Argument
                Case PointView.ArgumentAndValues
                    Return point.Argument & ": " & v
                Case PointView.SeriesName
                    Return If(Owner Is Nothing, "", Owner.Name)
                Case Else
                    Return v
            End Select
        End Function
    End Class

    ''' <summary>The point options of a pie series.</summary>
    Public Class PiePointOptions
        Inherits PointOptions

        Private ReadOnly m_percent As New PercentOptions()

        Public Sub New()
            m_percent.Owner = Me
        End Sub

        Public ReadOnly Property PercentOptions As PercentOptions
            Get
                Return m_percent
            End Get
        End Property

        Friend Overrides Function ValueText(value As Double, total As Double) As String
            If m_percent.ValueAsPercent Then
                Dim share = If(total = 0, 0, value / total)
                Return share.ToString("P" & Math.Max(0, m_percent.ValuePercentPrecision))
            End If
            Return MyBase.ValueText(value, total)
        End Function
    End Class

    ' ---------- series and points ----------

    Public Class SeriesPoint
        Private ReadOnly m_argument As String
        Private ReadOnly m_values As Double()

        Public Sub New(argument As Object, values As Object())
            m_argument = If(argument Is Nothing, "", argument.ToString())
            If values Is Nothing Then values = New Object() {}
            m_values = New Double(values.Length - 1) {}
            For i = 0 To values.Length - 1
                If values(i) IsNot Nothing AndAlso IsNumeric(values(i)) Then m_values(i) = CDbl(values(i))
            Next
        End Sub

        Public ReadOnly Property Argument As String
            Get
                Return m_argument
            End Get
        End Property

        Public ReadOnly Property Values As Double()
            Get
                Return m_values
            End Get
        End Property

        ''' <summary>The first value, 0 when there is none.</summary>
        Friend ReadOnly Property Value As Double
            Get
                Return If(m_values.Length > 0, m_values(0), 0)
            End Get
        End Property
    End Class

    Public Class SeriesPointCollection
        Inherits Collection(Of SeriesPoint)

        Private ReadOnly m_owner As DevExpress.XtraCharts.Series

        Friend Sub New(owner As DevExpress.XtraCharts.Series)
            m_owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As SeriesPoint)
            MyBase.InsertItem(index, item)
            m_owner.Changed()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As SeriesPoint)
            MyBase.SetItem(index, item)
            m_owner.Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            m_owner.Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_owner.Changed()
        End Sub
    End Class

    Public Class Series
        Implements ISupportInitialize

        Friend Chart As ChartControl
        Private m_name As String
        Private m_legend As String = ""
        Private m_view As SeriesViewBase
        Private m_options As PointOptions
        Private ReadOnly m_points As SeriesPointCollection

        Public Sub New()
            Me.New("", ViewType.Line)
        End Sub

        Public Sub New(name As String, type As ViewType)
            m_name = If(name, "")
            m_points = New SeriesPointCollection(Me)
            View = New SeriesViewBase(type)
        End Sub

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>Text of the series in the legend; the name when empty.</summary>
        Public Property LegendText As String
            Get
                Return m_legend
            End Get
            Set(value As String)
                m_legend = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>The view; its type decides the drawing and the kind of PointOptions.</summary>
        Public Property View As SeriesViewBase
            Get
                Return m_view
            End Get
            Set(value As SeriesViewBase)
                If value Is Nothing Then value = New SeriesViewBase(ViewType.Line)
                m_view = value
                Dim pie = IsPie
                If m_options Is Nothing OrElse pie <> (TypeOf m_options Is PiePointOptions) Then
                    m_options = If(pie, New PiePointOptions(), New PointOptions())
                    m_options.Owner = Me
                End If
                Changed()
            End Set
        End Property

        Public ReadOnly Property ViewType As ViewType
            Get
                Return m_view.ViewType
            End Get
        End Property

        ''' <summary>A PiePointOptions for Pie and Pie3D series, a PointOptions otherwise.</summary>
        Public ReadOnly Property PointOptions As PointOptions
            Get
                Return m_options
            End Get
        End Property

        ''' <summary>The type name of PointOptions; it follows the view, so a set value is not kept.</summary>
        Public Property PointOptionsTypeName As String
            Get
                Return m_options.GetType().Name
            End Get
            Set(value As String)
            End Set
        End Property

        Public ReadOnly Property Points As SeriesPointCollection
            Get
                Return m_points
            End Get
        End Property

        Friend ReadOnly Property IsPie As Boolean
            Get
                Return m_view.ViewType = ViewType.Pie OrElse m_view.ViewType = ViewType.Pie3D
            End Get
        End Property

        Friend ReadOnly Property ShownName As String
            Get
                Return If(m_legend <> "", m_legend, m_name)
            End Get
        End Property

        Friend Sub Changed()
            If Chart IsNot Nothing Then Chart.Invalidate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits Collection(Of DevExpress.XtraCharts.Series)

        Private ReadOnly m_chart As ChartControl

        Friend Sub New(chart As ChartControl)
            m_chart = chart
        End Sub

        Public Sub AddRange(items As DevExpress.XtraCharts.Series())
            For Each s In items
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As DevExpress.XtraCharts.Series)
            item.Chart = m_chart
            MyBase.InsertItem(index, item)
            m_chart.Invalidate()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As DevExpress.XtraCharts.Series)
            Me(index).Chart = Nothing
            item.Chart = m_chart
            MyBase.SetItem(index, item)
            m_chart.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Chart = Nothing
            MyBase.RemoveItem(index)
            m_chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each s In Me
                s.Chart = Nothing
            Next
            MyBase.ClearItems()
            m_chart.Invalidate()
        End Sub
    End Class

    ' ---------- titles and diagram ----------

    Public Class ChartTitle
        ''' <summary>
        ''' Setting Text or Font here does not redraw the chart, while the real control updates when
        ''' a title changes; the stub shows such a change only at the next repaint.
        ''' </summary>
        Public Property Text As String = ""
        ''' <summary>Nothing draws the title in the chart's default title font.</summary>
        Public Property Font As Font
    End Class

    ''' <summary>
    ''' Only adding and clearing titles redraw the chart in this stub; removing or replacing a
    ''' single title leaves the old drawing until the next repaint, unlike the real control, which
    ''' updates on any change to its titles.
    ''' </summary>
    Public Class ChartTitleCollection
        Inherits Collection(Of ChartTitle)

        Private ReadOnly m_chart As ChartControl

        Friend Sub New(chart As ChartControl)
            m_chart = chart
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ChartTitle)
            MyBase.InsertItem(index, item)
            m_chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_chart.Invalidate()
        End Sub
    End Class

    Public Class AxisTitle
        Public Property Text As String = ""
        Public Property Visible As Boolean
    End Class

    Public Class AxisLabel
        Public Property Font As Font = New Font(Control.DefaultFont.FontFamily, 8.25F)
        ''' <summary>Rotation of the labels, in degrees, clockwise.</summary>
        Public Property Angle As Integer
    End Class

    Public Class Axis
        Public ReadOnly Property Title As New AxisTitle()
        Public ReadOnly Property Label As New AxisLabel()
    End Class

    Public Class XYDiagram
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
    End Class

    ' ---------- the control ----------

    Public Class ChartControl
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly Palette As Color() = {
            Color.FromArgb(68, 114, 196), Color.FromArgb(237, 125, 49), Color.FromArgb(112, 173, 71),
            Color.FromArgb(255, 192, 0), Color.FromArgb(91, 155, 213), Color.FromArgb(165, 165, 165),
            Color.FromArgb(158, 72, 14), Color.FromArgb(38, 68, 120), Color.FromArgb(99, 99, 99),
            Color.FromArgb(153, 115, 0)}

        Private ReadOnly m_series As SeriesCollection
        Private ReadOnly m_titles As ChartTitleCollection
        Private ReadOnly m_template As New DevExpress.XtraCharts.Series()
        Private ReadOnly m_diagram As New XYDiagram()
        ''' <summary>
        ''' The stub only keeps this name and prints it as text in a corner of the drawing, and its
        ''' colours always come from the fixed Palette. In the real control the appearance name
        ''' selects the colour scheme, and the name is not written on the chart.
        ''' </summary>
        Private m_appearance As String = "Nature Colors"

        Public Sub New()
            m_series = New SeriesCollection(Me)
            m_titles = New ChartTitleCollection(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property Series As SeriesCollection
            Get
                Return m_series
            End Get
        End Property

        ''' <summary>The pattern for series the chart makes itself; kept, not drawn.</summary>
        Public ReadOnly Property SeriesTemplate As DevExpress.XtraCharts.Series
            Get
                Return m_template
            End Get
        End Property

        Public ReadOnly Property Titles As ChartTitleCollection
            Get
                Return m_titles
            End Get
        End Property

        ''' <summary>
        ''' In this stub the diagram is always an XYDiagram and never Nothing, even for pies or an
        ''' empty chart. The real Diagram property is typed as the base Diagram class, so callers
        ''' cast it, and it is Nothing while the chart holds no series.
        ''' </summary>
        Public ReadOnly Property Diagram As XYDiagram
            Get
                Return m_diagram
            End Get
        End Property

        ''' <summary>Kept only: the stand-in has no selection by mouse.</summary>
        Public Property RuntimeSelection As Boolean
        ''' <summary>Kept only: the stand-in has no rotation by mouse.</summary>
        Public Property RuntimeRotation As Boolean

        ''' <summary>The name of the look, shown in the bottom right corner.</summary>
        Public Property AppearanceName As String
            Get
                Return m_appearance
            End Get
            Set(value As String)
                m_appearance = If(value, "")
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Empty in this stub. Every change made between BeginInit and EndInit still invalidates
        ''' the control at once, whereas the real control holds back updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        ' ---------- print and export ----------

        ''' <summary>A modal print preview of the chart: None keeps the on-screen size (cut to the
        ''' page), Stretch fills the page, Zoom fills it keeping the proportions.</summary>
        Public Sub ShowPrintPreview(sizeMode As PrintSizeMode)
            Using doc = MakePrintDocument(sizeMode), dlg As New PrintPreviewDialog()
                dlg.Document = doc
                dlg.ShowDialog(FindForm())
            End Using
        End Sub

        Friend Function MakePrintDocument(sizeMode As PrintSizeMode) As PrintDocument
            Dim doc As New PrintDocument()
            Dim w = If(Width > 0, Width, 800), h = If(Height > 0, Height, 600)
            AddHandler doc.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Dim area = e.MarginBounds
                    Dim r As Rectangle
                    Select Case sizeMode
                        Case PrintSizeMode.Stretch
                            r = area
                        Case PrintSizeMode.Zoom
                            Dim k = Math.Min(area.Width / w, area.Height / h)
                            r = New Rectangle(area.X, area.Y, CInt(w * k), CInt(h * k))
                        Case Else
                            r = New Rectangle(area.X, area.Y, Math.Min(w, area.Width), Math.Min(h, area.Height))
                    End Select
                    Render(e.Graphics, r)
                    e.HasMorePages = False
                End Sub
            Return doc
        End Function

        ''' <summary>
        ''' Like the PDF and XLS exports below, this writes the titles and point values as a table.
        ''' The real control's exports put the chart's picture into the file instead.
        ''' </summary>
        Public Sub ExportToHtml(filePath As String)
            TableWriter.WriteHtml(filePath, TitleText(), TableRows())
        End Sub

        ''' <summary>The HTML page inside a MIME multipart/related message.</summary>
        Public Sub ExportToMht(filePath As String)
            Dim boundary = "----=_NextPart_Chart_0000"
            Dim html = Encoding.UTF8.GetBytes(TableWriter.HtmlText(TitleText(), TableRows()))
            Dim sb As New StringBuilder()
            sb.Append("MIME-Version: 1.0" & vbCrLf)
            sb.Append("Content-Type: multipart/related; type=""text/html""; boundary=""" & boundary & """" & vbCrLf)
            sb.Append(vbCrLf)
            sb.Append("This is a multi-part message in MIME format." & vbCrLf & vbCrLf)
            sb.Append("--" & boundary & vbCrLf)
            sb.Append("Content-Type: text/html; charset=""utf-8""" & vbCrLf)
            sb.Append("Content-Transfer-Encoding: base64" & vbCrLf)
            sb.Append("Content-Location: chart.htm" & vbCrLf)
            sb.Append(vbCrLf)
            sb.Append(Convert.ToBase64String(html, Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
            sb.Append(vbCrLf & "--" & boundary & "--" & vbCrLf)
            File.WriteAllText(filePath, sb.ToString(), New UTF8Encoding(False))
        End Sub

        Public Sub ExportToPdf(filePath As String)
            TableWriter.WritePdf(filePath, TitleText(), TableRows())
        End Sub

        Public Sub ExportToXls(filePath As String)
            TableWriter.WriteXls(filePath, TitleText(), TableRows())
        End Sub

        ''' <summary>The chart as the control draws it, as an image of its size in the given format.</summary>
        Public Sub ExportToImage(filePath As String, format As Imaging.ImageFormat)
            Using bmp As New Bitmap(Math.Max(ClientSize.Width, 1), Math.Max(ClientSize.Height, 1))
                Using g = Graphics.FromImage(bmp)
                    Render(g, New Rectangle(Point.Empty, bmp.Size))
                End Using
                bmp.Save(filePath, format)
            End Using
        End Sub

        ''' <summary>The chart titles on one line.</summary>
        Private Function TitleText() As String
            Return String.Join(" - ", m_titles.Select(Function(t) t.Text).Where(Function(t) Not String.IsNullOrEmpty(t)))
        End Function

        ''' <summary>Arguments of all series, in the order they first appear.</summary>
        Private Shared Function Arguments(list As IEnumerable(Of DevExpress.XtraCharts.Series)) As List(Of String)
            Dim args As New List(Of String)
            For Each s In list
                For Each p In s.Points
                    If Not args.Contains(p.Argument) Then args.Add(p.Argument)
                Next
            Next
            Return args
        End Function

        ''' <summary>A header row ("Series" then each argument), then a row per series: name, values.</summary>
        Private Function TableRows() As List(Of String())
            Dim args = Arguments(m_series)
            Dim rows As New List(Of String())
            Dim header As New List(Of String) From {"Series"}
            header.AddRange(args)
            rows.Add(header.ToArray())
            For Each s In m_series
                Dim row(args.Count) As String
                row(0) = s.Name
                For i = 1 To args.Count
                    row(i) = ""
                Next
                For Each p In s.Points
                    Dim i = args.IndexOf(p.Argument) + 1
                    If row(i) = "" Then row(i) = p.Value.ToString()
                Next
                rows.Add(row)
            Next
            Return rows
        End Function

        ' ---------- drawing ----------

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Render(e.Graphics, ClientRectangle)
        End Sub

        ''' <summary>Draws the whole chart into bounds (screen and printer).</summary>
        Friend Sub Render(g As Graphics, bounds As Rectangle)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            g.FillRectangle(Brushes.White, bounds)
            Dim area As RectangleF = bounds
            area.Inflate(-8, -8)

            ' Titles at the top, centred.
            Using defaultTitleFont As New Font(Font.FontFamily, 14, FontStyle.Bold)
                For Each t In m_titles
                    If String.IsNullOrEmpty(t.Text) Then Continue For
                    Dim f = If(t.Font, defaultTitleFont)
                    Dim sz = g.MeasureString(t.Text, f, CInt(area.Width))
                    Using sf As New StringFormat With {.Alignment = StringAlignment.Center}
                        g.DrawString(t.Text, f, Brushes.Black, New RectangleF(area.X, area.Y, area.Width, sz.Height), sf)
                    End Using
                    area.Y += sz.Height + 4
                    area.Height -= sz.Height + 4
                Next
            End Using

            ' The look's name in the bottom right corner.
            Using small As New Font(Font.FontFamily, 8)
                Dim look = "Look: " & m_appearance
                Dim sz = g.MeasureString(look, small)
                g.DrawString(look, small, Brushes.Gray, area.Right - sz.Width, area.Bottom - sz.Height)
                area.Height -= sz.Height + 2
            End Using

            Dim pies = m_series.Where(Function(s) s.IsPie).ToList()
            Dim xy = m_series.Where(Function(s) Not s.IsPie).ToList()
            If xy.Count > 0 AndAlso pies.Count > 0 Then
                Dim top As New RectangleF(area.X, area.Y, area.Width, area.Height / 2)
                DrawXY(g, top, xy)
                DrawPies(g, New RectangleF(area.X, top.Bottom, area.Width, area.Height / 2), pies)
            ElseIf xy.Count > 0 Then
                DrawXY(g, area, xy)
            ElseIf pies.Count > 0 Then
                DrawPies(g, area, pies)
            End If
        End Sub

        Private Function SeriesColor(s As DevExpress.XtraCharts.Series) As Color
            Return Palette(Math.Max(0, m_series.IndexOf(s)) Mod Palette.Length)
        End Function

        Private Shared Function NiceStep(raw As Double) As Double
            If raw <= 0 OrElse Double.IsNaN(raw) Then Return 1
            Dim p = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            Dim f = raw / p
            If f <= 1 Then
                f = 1
            ElseIf f <= 2 Then
                f = 2
            ElseIf f <= 5 Then
                f = 5
            Else
                f = 10
            End If
            Return f * p
        End Function

        ''' <summary>Lines, bars and areas over an X axis of the point arguments, with a legend.</summary>
        Private Sub DrawXY(g As Graphics, area As RectangleF, list As List(Of DevExpress.XtraCharts.Series))
            Dim ax = m_diagram.AxisX, ay = m_diagram.AxisY
            Dim args = Arguments(list)

            ' Legend on the right.
            Dim legendW As Single = 0
            For Each s In list
                legendW = Math.Max(legendW, g.MeasureString(s.ShownName, Font).Width + 26)
            Next
            legendW = Math.Min(legendW, area.Width * 0.3F)
            Dim ly = area.Y + 10
            For Each s In list
                Using b As New SolidBrush(SeriesColor(s))
                    g.FillRectangle(b, area.Right - legendW + 4, ly + 2, 12, 12)
                End Using
                g.DrawString(s.ShownName, Font, Brushes.Black, New RectangleF(area.Right - legendW + 20, ly, legendW - 20, Font.Height + 2))
                ly += Font.Height + 6
            Next
            area.Width -= legendW + 8

            ' Value range, always holding 0.
            Dim vmin As Double = 0, vmax As Double = 0
            For Each s In list
                For Each p In s.Points
                    vmin = Math.Min(vmin, p.Value)
                    vmax = Math.Max(vmax, p.Value)
                Next
            Next
            If vmax = vmin Then vmax = vmin + 1
            Dim stp = NiceStep((vmax - vmin) / 5)
            vmin = Math.Floor(vmin / stp) * stp
            vmax = Math.Ceiling(vmax / stp) * stp
            Dim ticks As New List(Of Double)
            Dim tv = vmin
            While tv <= vmax + stp / 2
                ticks.Add(tv)
                tv += stp
            End While
            Dim tickText = Function(v As Double) If(Math.Abs(stp) >= 1, v.ToString("#,##0"), v.ToString("G6"))

            ' Margins for the axis labels and titles.
            Dim yTitleW As Single = If(ay.Title.Visible AndAlso ay.Title.Text <> "", Font.Height + 8, 0)
            Dim xTitleH As Single = If(ax.Title.Visible AndAlso ax.Title.Text <> "", Font.Height + 8, 0)
            Dim yLabelW As Single = 0
            For Each t In ticks
                yLabelW = Math.Max(yLabelW, g.MeasureString(tickText(t), ay.Label.Font).Width)
            Next
            yLabelW += 6
            Dim maxArgW As Single = 0
            For Each a In args
                maxArgW = Math.Max(maxArgW, g.MeasureString(a, ax.Label.Font).Width)
            Next
            Dim angle = ax.Label.Angle * Math.PI / 180
            Dim lh = ax.Label.Font.GetHeight(g)
            Dim xLabelH = CSng(If(ax.Label.Angle = 0, lh, Math.Abs(maxArgW * Math.Sin(angle)) + lh * Math.Abs(Math.Cos(angle)))) + 6
            xLabelH = Math.Min(xLabelH, area.Height / 3)
            Dim plot As New RectangleF(area.X + yTitleW + yLabelW, area.Y + 10, area.Width - yTitleW - yLabelW - 10, area.Height - 10 - xLabelH - xTitleH)
            If plot.Width < 20 OrElse plot.Height < 20 Then Return

            Dim yOf = Function(v As Double) CSng(plot.Bottom - (v - vmin) / (vmax - vmin) * plot.Height)

            ' Grid and Y labels.
            Using sfRight As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
                For Each t In ticks
                    Dim y = yOf(t)
                    g.DrawLine(Pens.Gainsboro, plot.Left, y, plot.Right, y)
                    g.DrawString(tickText(t), ay.Label.Font, Brushes.Black, plot.Left - 3, y, sfRight)
                Next
            End Using
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
            Dim baseY = yOf(0)
            g.DrawLine(Pens.Black, plot.Left, baseY, plot.Right, baseY)

            ' X labels (every n-th one when they would overlap).
            Dim n = Math.Max(1, args.Count)
            Dim catW = plot.Width / n
            Dim xOf = Function(i As Integer) plot.Left + catW * (i + 0.5F)
            Dim every = Math.Max(1, CInt(Math.Ceiling((If(ax.Label.Angle = 0, maxArgW + 4, lh + 2)) / catW)))
            For i = 0 To args.Count - 1 Step every
                Dim state = g.Save()
                g.TranslateTransform(xOf(i), plot.Bottom + 4)
                If ax.Label.Angle = 0 Then
                    Using sf As New StringFormat With {.Alignment = StringAlignment.Center}
                        g.DrawString(args(i), ax.Label.Font, Brushes.Black, 0, 0, sf)
                    End Using
                Else
                    g.RotateTransform(ax.Label.Angle)
                    g.DrawString(args(i), ax.Label.Font, Brushes.Black, 0, 0)
                End If
                g.Restore(state)
            Next

            ' Axis titles.
            Using sfc As New StringFormat With {.Alignment = StringAlignment.Center}
                If xTitleH > 0 Then
                    g.DrawString(ax.Title.Text, Font, Brushes.Black, New RectangleF(plot.Left, area.Bottom - xTitleH + 4, plot.Width, xTitleH), sfc)
                End If
                If yTitleW > 0 Then
                    Dim state = g.Save()
                    g.TranslateTransform(area.X + 2, plot.Top + plot.Height / 2)
                    g.RotateTransform(-90)
                    g.DrawString(ay.Title.Text, Font, Brushes.Black, New RectangleF(-plot.Height / 2, 0, plot.Height, yTitleW), sfc)
                    g.Restore(state)
                End If
            End Using

            ' Series: areas first, then bars, then lines on top.
            Dim bars = list.Where(Function(s) s.ViewType = ViewType.Bar).ToList()
            Dim groupW = catW * 0.7F
            For Each s In list.Where(Function(x) x.ViewType = ViewType.Area)
                Dim pts As New List(Of PointF)
                For Each p In s.Points
                    pts.Add(New PointF(xOf(args.IndexOf(p.Argument)), yOf(p.Value)))
                Next
                If pts.Count = 0 Then Continue For
                pts.Sort(Function(a, b) a.X.CompareTo(b.X))
                pts.Insert(0, New PointF(pts(0).X, baseY))
                pts.Add(New PointF(pts(pts.Count - 1).X, baseY))
                Dim c = SeriesColor(s)
                Using b As New SolidBrush(Color.FromArgb(120, c)), pen As New Pen(c, 2)
                    g.FillPolygon(b, pts.ToArray())
                    g.DrawPolygon(pen, pts.ToArray())
                End Using
            Next
            For k = 0 To bars.Count - 1
                Dim w = groupW / bars.Count
                Using b As New SolidBrush(SeriesColor(bars(k)))
                    For Each p In bars(k).Points
                        Dim x = xOf(args.IndexOf(p.Argument)) - groupW / 2 + k * w
                        Dim y = yOf(p.Value)
                        g.FillRectangle(b, x, Math.Min(y, baseY), Math.Max(1, w - 1), Math.Abs(baseY - y))
                    Next
                End Using
            Next
            For Each s In list.Where(Function(x) x.ViewType = ViewType.Line)
                Dim pts = s.Points.Select(Function(p) New PointF(xOf(args.IndexOf(p.Argument)), yOf(p.Value))).ToList()
                Using pen As New Pen(SeriesColor(s), 2), b As New SolidBrush(SeriesColor(s))
                    If pts.Count > 1 Then g.DrawLines(pen, pts.ToArray())
                    For Each pt In pts
                        g.FillEllipse(b, pt.X - 3, pt.Y - 3, 6, 6)
                    Next
                End Using
            Next
        End Sub

        ''' <summary>One pie per series, slices labelled as the series' PointOptions say.</summary>
        Private Sub DrawPies(g As Graphics, area As RectangleF, list As List(Of DevExpress.XtraCharts.Series))
            Dim cols = CInt(Math.Ceiling(Math.Sqrt(list.Count)))
            Dim rows = CInt(Math.Ceiling(list.Count / cols))
            Dim cellW = area.Width / cols, cellH = area.Height / rows
            Dim lh = Font.GetHeight(g)
            For idx = 0 To list.Count - 1
                Dim s = list(idx)
                Dim cell As New RectangleF(area.X + (idx Mod cols) * cellW, area.Y + (idx \ cols) * cellH, cellW, cellH)
                Using sfc As New StringFormat With {.Alignment = StringAlignment.Center}, bold As New Font(Font, FontStyle.Bold)
                    g.DrawString(s.ShownName, bold, Brushes.Black, New RectangleF(cell.X, cell.Y + 2, cell.Width, lh + 4), sfc)
                End Using
                Dim total = s.Points.Sum(Function(p) Math.Max(0, p.Value))
                Dim labels = s.Points.Select(Function(p) s.PointOptions.Label(p, total)).ToList()
                Dim labelW As Single = 0
                For Each l In labels
                    labelW = Math.Max(labelW, g.MeasureString(l, Font).Width)
                Next
                Dim is3D = s.ViewType = ViewType.Pie3D
                Dim squash = If(is3D, 0.6F, 1.0F)
                Dim top = cell.Y + lh + 10
                Dim r = Math.Min((cell.Width - 2 * labelW - 24) / 2, (cell.Bottom - top - 2 * lh - 16) / 2 / squash)
                If r < 20 Then r = Math.Max(10, Math.Min(cell.Width, cell.Bottom - top) / 3)
                Dim cx = cell.X + cell.Width / 2, cy = top + (cell.Bottom - top) / 2
                If total <= 0 Then
                    g.DrawEllipse(Pens.Gray, cx - r, cy - r * squash, 2 * r, 2 * r * squash)
                    Continue For
                End If

                ' Slices, on a circle squashed for the 3D look, with a darker edge below it.
                Dim state = g.Save()
                g.TranslateTransform(cx, cy)
                g.ScaleTransform(1, squash)
                Dim depth = If(is3D, CInt(r * 0.25F), 0)
                For d = depth To 0 Step -1
                    Dim start As Single = -90
                    For i = 0 To s.Points.Count - 1
                        Dim sweep = CSng(Math.Max(0, s.Points(i).Value) / total * 360)
                        Dim c = Palette(i Mod Palette.Length)
                        If d > 0 Then c = ControlPaint.Dark(c)
                        If sweep > 0 Then
                            Using b As New SolidBrush(c)
                                g.FillPie(b, -r, -r + d, 2 * r, 2 * r, start, sweep)
                            End Using
                            If d = 0 Then g.DrawPie(Pens.White, -r, -r, 2 * r, 2 * r, start, sweep)
                        End If
                        start += sweep
                    Next
                Next
                g.Restore(state)

                ' Labels just outside the slices.
                Dim a0 As Double = -90
                For i = 0 To s.Points.Count - 1
                    Dim sweep = Math.Max(0, s.Points(i).Value) / total * 360
                    If sweep > 0 Then
                        Dim mid = (a0 + sweep / 2) * Math.PI / 180
                        Dim lx = CSng(cx + (r + 6 + depth * squash / 2) * Math.Cos(mid))
                        Dim ly = CSng(cy + (r * squash + 6 + If(Math.Sin(mid) > 0, depth * squash, 0)) * Math.Sin(mid))
                        Using sf As New StringFormat With {.LineAlignment = StringAlignment.Center,
                                                           .Alignment = If(Math.Cos(mid) >= 0, StringAlignment.Near, StringAlignment.Far)}
                            g.DrawString(labels(i), Font, Brushes.Black, lx, ly, sf)
                        End Using
                    End If
                    a0 += sweep
                Next
            Next
        End Sub

    End Class

End Namespace
