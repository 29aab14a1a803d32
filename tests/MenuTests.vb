Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports ContourComponents.OLAP
Imports NPOI.HSSF.UserModel
Imports PdfSharp.Pdf.IO
Imports Xunit

''' <summary>The pivot window's menus Impr/export, Sauvegarde, Lecture and Tree view.</summary>
Public Class MenuTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own new folder under the temp path, created as the field is set. xUnit
    ''' builds a new instance for every test, so the exported and saved files of two tests never
    ''' meet.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "menutests-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test; True deletes the folder with every file the test
        ' wrote in it.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Regions on the rows, products dragged to the columns, CA and Qté.</summary>
    Private Function Open(ParamArray more As String()) As sg_cube
        ' The extra settings in more come after these defaults, so a test can add settings such as
        ' a filter.
        Dim c = Charge({"les_dimensions=produit", "les_titres_dim=Produit", "les_dimensions_inv=region", "les_titres_dim_inv=Région",
                        "les_mesures=ca,qte", "les_titres_mes=CA,Qté", "le_titre=Ventes"}.Concat(more).ToArray())
        ' Putting produit on the horizontal axis gives one column group per product: label, A CA,
        ' A Qté, B CA, B Qté, Total CA, Total Qté.
        c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
        Return c
    End Function

    ''' <summary>
    ''' Clicks item, types name in its file dialog (Cancel when name is Nothing) and answers No to a
    ''' following question. Gives the question's title, or Nothing when none came.
    ''' </summary>
    Private Function Click(item As ToolStripMenuItem, name As String) As String
        ' Title of the question box, read on this thread after the menu click returns; it stays
        ' Nothing when no question was answered.
        Dim question As String = Nothing
        ' The outer answer acts on the file dialog first. Only then does it arm the inner answer,
        ' so the question box opened after the dialog is still a new form for that inner answer.
        Answer(Sub(f)
                   If name Is Nothing Then PressButton("Cancel")(f) Else TypeFileName(Path.Combine(dir, name))(f)
                   Answer(Sub(q)
                              question = q.Text
                              PressButton("No")(q)
                          End Sub, 2000)
               End Sub)
        ' PerformClick runs the menu handler. While a dialog is modal, its message loop keeps the
        ' WinForms timers ticking on this thread.
        item.PerformClick()
        Dim sw = Stopwatch.StartNew()
        ' DoEvents lets the inner timer tick and fill question. Without a question the loop ends
        ' after about 2.3 s, and Click returns Nothing.
        While question Is Nothing AndAlso sw.ElapsedMilliseconds < 2300 ' the unused answer gives up before the next dialog
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return question
    End Function

    Private Function Export(c As sg_cube, item As ToolStripMenuItem, name As String) As String
        ' Each export ends with a question titled "Export vers ..."; Click answers it with No, and
        ' the test fails if no such question came.
        Assert.Equal("Export vers ...", Click(item, name))
        Return Path.Combine(dir, name)
    End Function

    Private Shared Function Joined(c As sg_cube) As String()
        ' Each grid row becomes one ";"-joined string. The export tests compare their files
        ' against these strings.
        Return Grid(c).Select(Function(r) String.Join(";", r)).ToArray()
    End Function

    <Fact>
    Public Sub ExportHtml_WritesTheGridAsATable()
        Dim c = Open()
        Try
            Dim html = File.ReadAllText(Export(c, c.ExportHTMLToolStripMenuItem, "grille.html"))
            Assert.Contains("<h1>Ventes</h1>", html)
            ' The non-greedy patterns take each row and cell in turn. Without
            ' RegexOptions.Singleline a row must sit on one line of the file. Cell text is
            ' HTML-decoded before it is compared with the grid text.
            Dim rows = Regex.Matches(html, "<tr>(.*?)</tr>").Cast(Of Match)().Select(
                Function(m) String.Join(";", Regex.Matches(m.Value, "<td>(.*?)</td>").Cast(Of Match)().Select(Function(d) Net.WebUtility.HtmlDecode(d.Groups(1).Value))))
            Assert.Equal(Joined(c), rows)
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub ExportExcel_WritesAnXlsOfTheGrid()
        Dim c = Open()
        Try
            Dim sheet As NPOI.SS.UserModel.ISheet
            Using fs = File.OpenRead(Export(c, c.ExportMSExcelToolStripMenuItem, "grille.xls"))
                ' NPOI reads the .xls stream into an HSSF workbook; only the first sheet is
                ' checked.
                sheet = New HSSFWorkbook(fs).GetSheetAt(0)
            End Using
            ' Row 0 holds the title, so the grid starts at row 1.
            Assert.Equal("Ventes", sheet.GetRow(0).GetCell(0).StringCellValue)
            ' LastRowNum is the index of the last row, the grand-total row. Cell 5 is Total CA:
            ' 100 + 10 + 20 + 6 + 7 = 143.
            Assert.Equal(143.0, sheet.GetRow(sheet.LastRowNum).GetCell(5).NumericCellValue) ' numbers are numbers
            ' A missing cell reads as "", like an empty grid cell. A numeric cell is printed with
            ' two decimals in the invariant culture, so 143 gives "143.00" and matches the grid
            ' text.
            Dim text = Function(x As NPOI.SS.UserModel.ICell) If(x Is Nothing, "", If(x.CellType = NPOI.SS.UserModel.CellType.Numeric, x.NumericCellValue.ToString("0.00", CultureInfo.InvariantCulture), x.StringCellValue))
            ' LastCellNum is one past the last cell index, so Range(0, LastCellNum) covers every
            ' cell of the row.
            Assert.Equal(Joined(c), Enumerable.Range(1, sheet.LastRowNum).Select(Function(i) String.Join(";", Enumerable.Range(0, sheet.GetRow(i).LastCellNum).Select(Function(j) text(sheet.GetRow(i).GetCell(j))))))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub ExportPdf_WritesAPdfOfTheGrid()
        Dim c = Open()
        Try
            Dim file = Export(c, c.exportpdf, "grille.pdf")
            ' A PDF file starts with the four ASCII bytes "%PDF".
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(file), 0, 4))
            ' PdfSharp opens the file in import mode only to count its pages; the grid must fit on
            ' one page.
            Assert.Equal(1, PdfReader.Open(file, PdfDocumentOpenMode.Import).PageCount)
            If IO.File.Exists("/usr/bin/pdftotext") Then ' poppler-utils: the page's text
                ' -layout keeps the cells of a row on one text line, and "-" sends the text to
                ' standard output.
                Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & file & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                ' Each line is trimmed, runs of spaces become one space and blank lines are
                ' dropped. The standard output is read to its end before WaitForExit, so a full
                ' pipe cannot stall the child process.
                Dim lines = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) Regex.Replace(l.Trim(), "\s+", " ")).Where(Function(l) l <> "")
                p.WaitForExit()
                ' The expected text is the title, then each grid row with its empty cells dropped
                ' and the rest joined by single spaces.
                Assert.Equal({"Ventes"}.Concat(Grid(c).Select(Function(r) String.Join(" ", r.Where(Function(x) x <> "")))), lines)
            End If
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub ExportCsv_WritesOneLineADataCell()
        Dim c = Open()
        Try
            ' There is one line for each region and product, even for Est with A, which has no
            ' sales and so has empty measures. The CA column sums to 143 and the Qté column to 21.
            Assert.Equal({"Région;Produit;CA;Qté", "Est;A;;", "Est;B;100.00;6.00", "Nord;A;10.00;1.00", "Nord;B;20.00;2.00", "Sud;A;6.00;8.00", "Sud;B;7.00;4.00"},
                         File.ReadAllLines(Export(c, c.ExportCSVToolStripMenuItem, "liste.csv")))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub ExportCsvGlobal_WritesTheCurrentView()
        Dim c = Open()
        Try
            ' This export writes the grid as shown, one ";"-joined line per grid row, so it must
            ' equal Joined.
            Assert.Equal(Joined(c), File.ReadAllLines(Export(c, c.ExportCSVGlobalToolStripMenuItem, "vue.csv")))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub ExportTxt_WritesTheGridAsAlignedText()
        Dim c = Open()
        Try
            ' The file opens with the title and a blank line; the grid rows follow.
            Dim lines = File.ReadAllLines(Export(c, c.ExportTXTToolStripMenuItem, "grille.txt"))
            Assert.Equal({"Ventes", ""}, lines.Take(2))
            ' Splitting on two or more spaces keeps a single space inside a value. Empty grid
            ' cells leave only padding, so they are dropped on both sides.
            Assert.Equal(Grid(c).Select(Function(r) String.Join(";", r.Where(Function(x) x <> ""))),
                         lines.Skip(2).Select(Function(l) String.Join(";", Regex.Split(l.Trim(), "\s{2,}"))))
            ' Numbers are right-aligned, so every data line ends at the same column.
            Assert.Single(lines.Skip(4).Select(Function(l) l.Length).Distinct())
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Impression_ShowsAPrintPreviewOfTheGrid()
        Dim c = Open()
        Try
            Dim shown As String = Nothing
            Dim pages As PreviewPageInfo() = Nothing, landscape = False
            ' The first new modal form may be the preview or an error box. Its type name is kept
            ' for the message of the assertion that follows.
            Answer(Sub(f)
                       shown = f.GetType().Name
                       Dim dlg = Application.OpenForms.OfType(Of PrintPreviewDialog)().FirstOrDefault()
                       If f Is dlg Then
                           landscape = dlg.Document.DefaultPageSettings.Landscape
                           Dim preview As New PreviewPrintController
                           ' A PreviewPrintController renders the pages into images, so Print
                           ' needs no printer.
                           dlg.Document.PrintController = preview
                           dlg.Document.Print()
                           pages = preview.GetPreviewPageInfo()
                       End If
                       f.Close()
                       If dlg IsNot Nothing Then dlg.Close() ' with no printer Mono shows an error box over it
                   End Sub)
            c.ImpressionToolStripMenuItem.PerformClick()
            Assert.True(shown = "PrintPreviewDialog", shown & ": Mono shows an error box when CUPS has no printer")
            Assert.True(landscape) ' as the designer sets it
            Assert.Single(pages)
            Dim page = CType(pages(0).Image, Bitmap) ' the table: top third
            ' The loop scans the top third of the page in row-major order; for a page 850 pixels
            ' wide, i = 1700 is x 0, y 2. More than 200 dark pixels, those with brightness under
            ' 0.5, show that the table was drawn there.
            Assert.True(Enumerable.Range(0, page.Width * page.Height \ 3).Count(Function(i) page.GetPixel(i Mod page.Width, i \ page.Width).GetBrightness() < 0.5) > 200)
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub SaveCube_ThenLoadIt_ShowsTheSameValuesCaptionsFormatsAndFilters()
        ' The filter keeps only Nord and Sud, so the totals check a filter that a save and a load
        ' must keep.
        Dim c = Open("p_dim_filtre=region", "p_val_filtre=Nord!Sud")
        Try
            c.sg_pivot.View.Facts("ca").Caption = "Chiffre"
            c.sg_pivot.View.Facts("ca").Appearance.Format = "0.0"
            Dim before = Joined(c)
            ' The new format "0.0" shows CA for A as 10 + 6 = 16.0 and the Total CA as 16 + 27 =
            ' 43.0, while Qté keeps "9.00".
            Assert.Contains("Total;16.0;9.00;27.0;6.00;43.0;15.00", before)
            Assert.Null(Click(c.formatdonnee1, "ventes.cube")) ' a save asks nothing
            Dim old = c.sg_pivot
            ' The caption is changed after the save, so the load must bring "Chiffre" back for
            ' before to match again.
            c.sg_pivot.View.Facts("ca").Caption = "changé"
            Assert.Null(Click(c.FormatEtDonnéesToolStripMenuItem, "ventes.cube"))
            ' The load puts a new grid object in place; the new one is attached to the form and
            ' the old one is detached.
            Assert.NotSame(old, c.sg_pivot)
            Assert.Same(c, c.sg_pivot.Parent)
            Assert.Null(old.Parent)
            Assert.EndsWith("ventes.cube", c.sg_pivot.TitleSettings.Text)
            Assert.Equal(before, Joined(c))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub SaveLayout_ThenLoadIt_PutsItOnTheCurrentData()
        Dim c = Open()
        Try
            c.sg_pivot.View.Facts("qte").Caption = "Unités"
            ' The caption "Unités" is saved in the layout and then undone, so only the load can
            ' show it again.
            Assert.Null(Click(c.FormatSeulement, "ventes.cubes"))
            c.sg_pivot.View.Facts("qte").Caption = "Qté"
            ' The fields are region, produit, date, ca and qte. The new Ouest row checks that the
            ' layout is applied to the current data.
            c.p_DataTable.Rows.Add("Ouest", "A", #1/1/2025#, 50, 9)
            Assert.Null(Click(c.FormatSeulementToolStripMenuItem, "ventes.cubes"))
            Assert.EndsWith("ventes.cubes", c.sg_pivot.TitleSettings.Text)
            Assert.Contains("Région;CA;Unités;CA;Unités;CA;Unités", Joined(c))
            ' Ouest sold only A, so the B cells are empty and the totals equal A's.
            Assert.Equal({"Ouest", "50.00", "9.00", "", "", "50.00", "9.00"}, Line(c, "Ouest"))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub LoadLayout_AfterACubeSave_UsesThatCubesData()
        Dim c = Open()
        Try
            Assert.Null(Click(c.FormatSeulement, "ventes.cubes"))
            ' The cube saved after the layout holds data without the Ouest row.
            Assert.Null(Click(c.formatdonnee1, "ventes.cube"))
            Dim saved = Joined(c)
            c.p_DataTable.Rows.Add("Ouest", "A", #1/1/2025#, 50, 9)
            Assert.Null(Click(c.FormatSeulementToolStripMenuItem, "ventes.cubes"))
            Assert.EndsWith("ventes.cubes", c.sg_pivot.TitleSettings.Text)
            ' Loading the layout now gives the saved cube's grid, without the Ouest row added
            ' later.
            Assert.Equal(saved, Joined(c))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub TreeView_EachClickFlipsItsAxisAndCheckMark()
        Dim c = Charge("les_dimensions_inv=region,produit", "les_mesures=ca", "le_champ_date=date", "le_type_date=YM")
        Try
            Dim v = c.sg_pivot.View
            ' Header rows (Annee, Mois, captions) and columns (region, produit, date); a tree has one.
            Dim shape = Function() New Integer() {Grid(c).Count - v.VerticalAxis.Sections.Count, Grid(c)(0).Length - v.HorizontalAxis.Sections.Count}
            Dim items = {c.VerticalToolStripMenuItem, c.HorizontalToolStripMenuItem}
            Dim axes = {v.VerticalAxis, v.HorizontalAxis}
            ' A vertical tree folds the three row-header columns into one, {3, 1}; a horizontal
            ' tree leaves two header rows, {2, 3}.
            Dim trees = {New Integer() {3, 1}, New Integer() {2, 3}}
            For i = 0 To 1
                Assert.False(items(i).Checked)
                Assert.Equal({3, 3}, shape())
                items(i).PerformClick()
                Assert.True(items(i).Checked)
                Assert.True(axes(i).TreeMode)
                Assert.Equal(trees(i), shape())
                ' A second click undoes the first, so the other item starts from the same {3, 3}
                ' shape.
                items(i).PerformClick()
                Assert.False(items(i).Checked)
                Assert.False(axes(i).TreeMode)
            Next
            Assert.Equal({3, 3}, shape())
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub FailedExportOrLoad_ShowsTheError_KeepsTheGrid_EndsTheWait()
        Dim c = Open()
        Try
            Dim before = Joined(c), grid = c.sg_pivot
            Dim bad = Path.Combine(dir, "bad.cube")
            ' The file exists but is not a cube, so both loads fail while reading it.
            File.WriteAllText(bad, "pas un cube")
            ' No public member exposes the form's thread field, so reflection reads it to check
            ' that the thread has ended after a failure.
            Dim helper = GetType(sg_cube).GetField("thread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' An export that cannot write its file, a cube and a layout that cannot be read.
            For Each attempt In {(c.ExportHTMLToolStripMenuItem, "/proc/x.html"), (c.FormatEtDonnéesToolStripMenuItem, bad), (c.FormatSeulementToolStripMenuItem, bad)}
                Dim shown = False
                Answer(Sub(f)
                           TypeFileName(attempt.Item2)(f)
                           ' The error message is answered with OK; shown proves it appeared for
                           ' each attempt.
                           Answer(Sub(m)
                                      shown = True
                                      PressButton("OK")(m)
                                  End Sub)
                       End Sub)
                attempt.Item1.PerformClick()
                Assert.True(shown)
                ' After the error, the thread must have ended, the wait cursor must be gone and
                ' the same grid must still show unchanged data.
                Assert.False(CType(helper.GetValue(c), Threading.Thread).IsAlive)
                Assert.Same(Cursors.Default, Cursor.Current)
                Assert.Same(grid, c.sg_pivot)
                Assert.Same(c, grid.Parent)
                Assert.Equal(before, Joined(c))
            Next
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub CancelledDialogs_DoNothing()
        Dim c = Open()
        Try
            Dim before = Joined(c), grid = c.sg_pivot
            ' Cancel on each file dialog brings no question, so Click returns Nothing.
            Assert.Null(Click(c.ExportHTMLToolStripMenuItem, Nothing))
            Assert.Null(Click(c.formatdonnee1, Nothing))
            Assert.Null(Click(c.FormatEtDonnéesToolStripMenuItem, Nothing))
            ' An empty folder shows that the cancelled export and the cancelled save wrote
            ' nothing.
            Assert.Empty(Directory.GetFileSystemEntries(dir))
            Assert.Same(grid, c.sg_pivot)
            Assert.Equal(before, Joined(c))
        Finally
            Close(c)
        End Try
    End Sub

End Class
