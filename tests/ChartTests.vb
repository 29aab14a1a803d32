Imports System.IO
Imports System.Linq
Imports System.Drawing.Printing
Imports Xunit
Imports ContourComponents.OLAP
Imports DevExpress.XtraCharts
Imports NPOI.HSSF.UserModel

''' <summary>The chart window (graphique), opened from the pivot window by Outils > Graphique.</summary>
Public Class ChartTests

    ' Region on rows, the date on rows too and split into Annee and Mois on columns (YM).
    ' Sales by region and year: Est 2025: 100; Nord 2024: 10 + 20; Sud 2024: 1, 2025: 5 + 7.
    Private Shared ReadOnly ByRegionAndDate As String() = {"les_dimensions_inv=region", "les_titres_dim_inv=Région",
        "les_mesures=ca,qte", "les_titres_mes=CA,Qté", "le_titre=Ventes", "le_champ_date=date", "le_type_date=YM"}

    ''' <summary>Charges the pivot window, opens the chart from its menu, runs act, closes both.</summary>
    Private Shared Sub WithChart(act As Action(Of sg_cube, graphique), ParamArray settings As String())
        ' NewCube sets p_modale to NON, so charge returns with the pivot window open and the test
        ' can go on to click its menu.
        Dim c = Charge(settings)
        Dim g As graphique = Nothing
        Try
            c.GraphiqueToolStripMenuItem.PerformClick()
            ' The chart window is taken to be the last open form, so the click must already have
            ' shown it. The cast fails if any other form was opened after it.
            g = CType(Application.OpenForms(Application.OpenForms.Count - 1), graphique)
            act(c, g)
        Finally
            ' g stays Nothing if the click or the cast failed, and then only the pivot window is
            ' closed. Otherwise the chart closes first.
            If g IsNot Nothing Then g.Close()
            Close(c)
        End Try
    End Sub

    ''' <summary>Each series as "name: argument=value ...".</summary>
    Private Shared Function Drawn(g As graphique) As String()
        ' Uses only the first value of each point, e.g. "Sud: 2024=1 2025=12", so tests can
        ' compare whole series by text.
        Return g.ChartControl1.Series.Select(Function(s) s.Name & ":" &
            String.Concat(s.Points.Select(Function(p) " " & p.Argument & "=" & p.Values(0)))).ToArray()
    End Function

    Private Shared Function Types(g As graphique) As ViewType()
        ' Distinct types across all series, so a one-element result means every series has that
        ' same type.
        Return g.ChartControl1.Series.Select(Function(s) s.ViewType).Distinct().ToArray()
    End Function

    <Fact>
    Public Sub Opening_DrawsARowPerSeriesAndAColumnPerPoint()
        WithChart(Sub(c, g)
                      Dim ch = g.ChartControl1
                      Assert.Equal({"Ventes"}, ch.Titles.Select(Function(t) t.Text))
                      ' Rows collapsed to the region, columns to the year; no Total row or column;
                      ' a year without sales (blank in the grid) is 0.
                      Assert.Equal({"Est: 2024=0 2025=100", "Nord: 2024=30 2025=0", "Sud: 2024=1 2025=12"}, Drawn(g))
                      ' The chart opens as lines. The X axis is titled after the column dim Annee
                      ' rather than Mois, and the Y axis after the measure caption CA rather than
                      ' Qté.
                      Assert.Equal({ViewType.Line}, Types(g))
                      Assert.Equal("Annee", ch.Diagram.AxisX.Title.Text)
                      Assert.Equal("CA", ch.Diagram.AxisY.Title.Text)
                  End Sub, ByRegionAndDate)
    End Sub

    <Fact>
    Public Sub ChargeGraphique_PicksTheLayoutFromTheAxes()
        ' Charted measure r = qte / (qte - 6): Est (qte 6) cannot be computed, Nord -1, Sud 2.
        WithChart(Sub(c, g)
                      Dim v = c.sg_pivot.View
                      v.Facts("qte").Engaged = False     ' the user unticks Qté: r is charted
                      ' charge_graphique is called by hand after each view change so that the
                      ' assertions see the rebuilt chart.
                      g.charge_graphique()
                      ' r runs on the summed qte per region: Est 6 / (6 - 6) has no value and is
                      ' drawn as 0, Nord 3 / (3 - 6) = -1, Sud 12 / (12 - 6) = 2.
                      Dim one = {"Région: Est=0 Nord=-1 Sud=2"}
                      Assert.Equal(one, Drawn(g))
                      Assert.Equal("Région", g.ChartControl1.Diagram.AxisX.Title.Text)
                      Assert.Equal("r", g.ChartControl1.Diagram.AxisY.Title.Text)
                      ' With region moved to the columns, the same single series comes out, with
                      ' the dim still along X.
                      v.Dims("region").Axis = DimAxis.Horizontal
                      g.charge_graphique()
                      Assert.Equal(one, Drawn(g))
                      ' No dim on either axis: the chart stays as it is.
                      v.Dims("region").Axis = DimAxis.Outside
                      g.charge_graphique()
                      Assert.Equal(one, Drawn(g))
                  End Sub, "les_dimensions_inv=region", "les_titres_dim_inv=Région", "les_mesures=qte",
                  "les_titres_mes=Qté", "les_champs_formules=r", "les_formules=qte/(qte-6)")
    End Sub

    <Fact>
    Public Sub TypeMenu_RedrawsAsThatType()
        WithChart(Sub(c, g)
                      Dim ch = g.ChartControl1
                      Dim before = Drawn(g)
                      ' Pairs each chart-type menu item with the view type that every series must
                      ' take after its click.
                      Dim menu = {(g.Barres2dToolStripMenuItem, ViewType.Bar), (g.AiresToolStripMenuItem, ViewType.Area),
                                  (g.LignesToolStripMenuItem, ViewType.Line), (g.Camembert2DToolStripMenuItem, ViewType.Pie),
                                  (g.Camembert3dToolStripMenuItem, ViewType.Pie3D)}
                      For Each m In menu
                          m.Item1.PerformClick()
                          ' Changing the type redraws the same series and points, and only the
                          ' view type changes.
                          Assert.Equal(before, Drawn(g))
                          Assert.Equal({m.Item2}, Types(g))
                          Dim pie = m.Item2 = ViewType.Pie OrElse m.Item2 = ViewType.Pie3D
                          ' The Visu en toggle is offered only for the two pie types, which also
                          ' get a second title naming the measure.
                          Assert.Equal(pie, g.VisuEnToolStripMenuItem.Available)
                          Assert.Equal(If(pie, {"Ventes", "CA"}, {"Ventes"}), ch.Titles.Select(Function(t) t.Text))
                      Next
                      ' Pie3D is the last type clicked in the loop, so the first series carries
                      ' pie point options here; the cast fails under any other type.
                      Dim opts = CType(ch.Series(0).PointOptions, PiePointOptions)
                      ' The first click switches the values to percentages with a percent format,
                      ' and the second click switches them back to plain numbers.
                      g.VisuEnToolStripMenuItem.PerformClick()
                      Assert.True(opts.PercentOptions.ValueAsPercent)
                      Assert.Equal(NumericFormat.Percent, opts.ValueNumericOptions.Format)
                      g.VisuEnToolStripMenuItem.PerformClick()
                      Assert.False(opts.PercentOptions.ValueAsPercent)
                      Assert.Equal(NumericFormat.Number, opts.ValueNumericOptions.Format)
                  End Sub, ByRegionAndDate)
    End Sub

    <Fact>
    Public Sub LookMenu_SetsTheAppearance()
        WithChart(Sub(c, g)
                      ' Each French-named menu item maps to a built-in appearance name, listed in
                      ' the same order below; e.g. Défaut gives "Nature Colors".
                      Dim items = {g.CameleonToolStripMenuItem, g.BroullardToolStripMenuItem, g.DéfautToolStripMenuItem,
                                   g.NordiqueToolStripMenuItem, g.PastelToolStripMenuItem, g.TerreCuiteToolStripMenuItem,
                                   g.ArbresToolStripMenuItem}
                      ' Each appearance is read right after its own click, so each name reflects
                      ' that item alone.
                      Dim names = items.Select(Function(i)
                                                   i.PerformClick()
                                                   Return g.ChartControl1.AppearanceName
                                               End Function).ToArray()
                      Assert.Equal({"Chameleon", "In A Fog", "Nature Colors", "Northern Lights", "Pastel Kit",
                                    "Terracotta Pie", "The Trees"}, names)
                  End Sub, ByRegionAndDate)
    End Sub

    <Fact>
    Public Sub Impression_ShowsAPrintPreviewOfOnePage()
        WithChart(Sub(c, g)
                      ' Pages of the previewed document. Without a printer Mono shows a message
                      ' too: close it, and always close the preview.
                      Dim pages = -1
                      ' Declared before it is assigned so that the lambda can pass itself to
                      ' Answer again.
                      Dim onDialog As Action(Of Form) = Nothing
                      onDialog = Sub(f)
                                     Dim dlg = Application.OpenForms.OfType(Of PrintPreviewDialog)().FirstOrDefault()
                                     ' When the form that came up is not the preview, the handler
                                     ' arms itself again for the next form and closes this one.
                                     If dlg Is Nothing Then Answer(onDialog)
                                     If f IsNot dlg Then CloseDialog(f)
                                     If dlg Is Nothing Then Return
                                     Try
                                         ' PreviewPrintController renders the pages in memory
                                         ' instead of sending them to a printer, so the count of
                                         ' preview pages is the number of pages the document
                                         ' produced. If the preview never appears, pages stays -1
                                         ' and the assertion fails.
                                         Dim preview As New PreviewPrintController()
                                         dlg.Document.PrintController = preview
                                         dlg.Document.Print()
                                         pages = preview.GetPreviewPageInfo().Length
                                     Finally
                                         ' The preview is closed even if printing throws, so that
                                         ' the menu click below can return.
                                         CloseDialog(dlg)
                                     End Try
                                 End Sub
                      ' The handler is armed before the click because the preview is shown
                      ' modally, and the click returns only once it is closed.
                      Answer(onDialog)
                      g.ImpressionToolStripMenuItem.PerformClick()
                      Assert.Equal(1, pages)
                  End Sub, ByRegionAndDate)
    End Sub

    <Fact>
    Public Sub Export_WritesHtmlExcelPdfMhtPng_AndCancelWritesNothing()
        ' A fresh directory for each run, so files from an earlier run cannot satisfy the checks.
        ' It is deleted at the end.
        Dim dir = Path.Combine(Path.GetTempPath(), "chart_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim f = Function(name As String) Path.Combine(dir, name)
        Dim size As Size
        WithChart(Sub(c, g)
                      ' A snapshot of the working directory, to show that a cancelled export
                      ' writes no file there either.
                      Dim cwd = Directory.GetFiles(".")
                      Answer(PressButton("Cancel"))
                      g.HtmlToolStripMenuItem.PerformClick()
                      Assert.Equal(cwd, Directory.GetFiles("."))
                      Assert.Empty(Directory.GetFiles(dir))
                      ' Each answer is set just before its export, so the save dialog receives the
                      ' full path in the temporary directory.
                      Answer(TypeFileName(f("g.html")))
                      g.HtmlToolStripMenuItem.PerformClick()
                      Answer(TypeFileName(f("g.xls")))
                      g.ExcelToolStripMenuItem.PerformClick()
                      Answer(TypeFileName(f("g.pdf")))
                      g.PdfToolStripMenuItem.PerformClick()
                      Answer(TypeFileName(f("g.mht")))
                      ' The MHT export is started through ExportToMht itself, not through a menu
                      ' click.
                      g.ExportToMht()
                      Answer(TypeFileName(f("g.png")))
                      g.ImageToolStripMenuItem.PerformClick()
                      ' Read while the chart is still open, to compare with the PNG's dimensions
                      ' later.
                      size = g.ChartControl1.ClientSize
                  End Sub, ByRegionAndDate)
        ' The files are checked after WithChart has closed both windows.
        Try
            Dim html = File.ReadAllText(f("g.html"))
            Assert.Contains("<h1>Ventes</h1>", html)
            ' One table row per series with its yearly sums: Nord 2024 = 30 and 2025 = 0.
            Assert.Contains("<tr><td>Nord</td><td>30</td><td>0</td></tr>", html)
            Using s = File.OpenRead(f("g.xls"))
                Dim sheet = New HSSFWorkbook(s).GetSheetAt(0)
                Assert.Equal("Ventes", sheet.GetRow(0).GetCell(0).StringCellValue)
                ' Sud's sheet row holds its name, then its 2024 and 2025 sums, 1 and 12, as text.
                Assert.Equal({"Sud", "1", "12"}, sheet.GetRow(4).Cells.Select(Function(x) x.ToString()))
            End Using
            Assert.Equal(1, PdfSharp.Pdf.IO.PdfReader.Open(f("g.pdf"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount)
            Dim mht = File.ReadAllText(f("g.mht"))
            Assert.StartsWith("MIME-Version: 1.0", mht)
            ' The text between the chart.htm location header and the next '-' is decoded as the
            ' HTML part. Base64 never contains '-', so the '-' marks the boundary line.
            Dim part = mht.Split({"Content-Location: chart.htm"}, StringSplitOptions.None)(1).Split("-"c)(0)
            Assert.Contains("<tr><td>Est</td><td>0</td><td>100</td></tr>", Text.Encoding.UTF8.GetString(Convert.FromBase64String(part)))
            Using png As New Bitmap(f("g.png"))
                Assert.Equal(Imaging.ImageFormat.Png.Guid, png.RawFormat.Guid)
                ' The PNG has the same size as the chart's client area.
                Assert.Equal(size, png.Size)
                ' Not blank: pixels sampled across the image show more than the background and one ink.
                Assert.True(Enumerable.Range(0, png.Width * png.Height \ 97).Select(Function(i) png.GetPixel(i * 97 Mod png.Width, i * 97 \ png.Width).ToArgb()).Distinct().Count() > 2)
            End Using
        Finally
            ' The directory is deleted with its files even when an assertion failed.
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Section_DrawsALinePerRowSectionWithoutTotal()
        WithChart(Sub(c, g)
                      ' The method shows a message per series: press OK on each.
                      Using t As New Timer With {.Interval = 200}
                          AddHandler t.Tick, Sub()
                                                 For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                                     FindButton(box, "OK").PerformClick()
                                                 Next
                                             End Sub
                          t.Start()
                          g.MultiplyDimensionsChart_Section(c.sg_pivot)
                          ' Rows are (region, date): a series per sale, none for the regions' totals;
                          ' points per (year, month) column, no totals, 0 where the grid is blank.
                          Dim series = Drawn(g)
                          ' One series per (region, date) row, in region order: Est 1 sale, Nord
                          ' 2, Sud 3.
                          Assert.Equal({"Est", "Nord", "Nord", "Sud", "Sud", "Sud"}, series.Select(Function(s) s.Split(":"c)(0)))
                          Assert.Equal({ViewType.Line}, Types(g))
                          ' series(1) is Nord's January 2024 sale of 10. The sales fall in five
                          ' distinct (year, month) columns, and only the first of them holds a
                          ' value for this series.
                          Assert.EndsWith(": 2024: 1=10 2024: 2=0 2025: 1=0 2025: 2=0 2025: 3=0", series(1))
                          ' With no dim on the columns: one series named after both row dims, a
                          ' point per row section without total, read down the only column.
                          c.sg_pivot.View.Dims("Annee").Axis = DimAxis.Outside
                          c.sg_pivot.View.Dims("Mois").Axis = DimAxis.Outside
                          g.MultiplyDimensionsChart_Section(c.sg_pivot)
                          Dim one = g.ChartControl1.Series.Single()
                          Assert.Equal("Région: date", one.Name)
                          ' The points read down the rows: Est 100; Nord 10 then 20; Sud 1
                          ' (February 2024), 5 (January 2025), 7 (March 2025).
                          Assert.Equal({100.0, 10, 20, 1, 5, 7}, one.Points.Select(Function(p) CDbl(p.Values(0))))
                      End Using
                  End Sub, ByRegionAndDate)
    End Sub

End Class
