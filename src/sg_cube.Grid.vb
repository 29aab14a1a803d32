' Drives a pivot grid over an OLAP cube: it applies preset dimension filters, exports the grid or
' cube to files, loads saved cubes or layouts in place of the current grid, and reacts to mouse
' and menu actions on the grid. Menu handlers pass a dialog title, filter and format code to
' ExportTo. ExportTo picks a file, runs the format-specific step while a helper thread waits, then
' stops that thread with EndExport. The methods share sg_pivot, ContourCube1 and ContourSlice1,
' the filter lists p_dim_filtre and p_val_filtre, the saved file path p_nom_fichier, and the
' stopThread flag and thread.
Option Strict Off

Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports ContourComponents.OLAP
Imports ContourComponents.Design
Imports System.Data.OleDb

Partial Class sg_cube
    Inherits System.Windows.Forms.Form
    Implements i_sg_cube

    ''' <summary>
    ''' Walks p_dim_filtre and p_val_filtre in step, so entry i of the value list belongs to
    ''' dimension i. Entries are split on "," and each value entry on "!". Example: dimensions
    ''' "Region,Year" with values "North!South,2020": each Region value is compared, ignoring case,
    ''' with North and South. A match passes False as the last FilterValue argument, and every other
    ''' value passes True.
    ''' </summary>
    Private Sub applique_filtre()
        Dim i, j As Integer
        Dim listeElement As String = ""
        Dim memeelement As Boolean = False
        Dim element As String = ""
        Try

            For i = 1 To mes_fonctions.num_entries(p_dim_filtre, ",")


                For Each element In ContourCube1.Dims(mes_fonctions.entry(p_dim_filtre, i, ",")).Values

                    listeElement = mes_fonctions.entry(p_val_filtre, i, ",")
                    memeelement = False
                    ' The inner loop stops at the first match, so memeelement ends True only when
                    ' the value appears somewhere in this dimension's "!" list.
                    For j = 1 To mes_fonctions.num_entries(listeElement, "!")

                        memeelement = UCase(element) = UCase(mes_fonctions.entry(listeElement, j, "!"))
                        If memeelement Then Exit For

                    Next

                    If element <> "" Then
                        sg_pivot.View.Slice.DimensionsFilter.FilterValue(ContourCube1.Dims(mes_fonctions.entry(p_dim_filtre, i, ",")), element, Not memeelement)
                    Else
                        sg_pivot.View.Slice.DimensionsFilter.FilterValue(ContourCube1.Dims(mes_fonctions.entry(p_dim_filtre, i, ",")), "", Not memeelement)
                    End If

                Next
            Next



            ' Apply runs once, after every value of every listed dimension has been set, so all
            ' the changes take effect together. An exception partway through skips Apply, and the
            ' message box shows the error.
            sg_pivot.View.Slice.DimensionsFilter.Apply()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub ExportTo(ByVal title As String, ByVal filter As String, ByVal exportFormat As String)
        If sg_pivot Is Nothing Then
            Return
        End If
        Try
            Dim fileName As String
            ' Like "CUBEL*" matches both CUBEL and CUBELS, the two formats that read a file; every
            ' other format writes one.
            If exportFormat Like "CUBEL*" Then
                fileName = ShowOpenFileDialog(title, filter)
            Else
                fileName = ShowSaveFileDialog(title, filter)
            End If
            Dim titre As String
            ' An empty name means the dialog was cancelled, so nothing else runs: no thread is
            ' started and no cursor changes.
            If fileName <> "" Then
                Refresh()
                stopThread = False
                thread = New Threading.Thread(New Threading.ThreadStart(AddressOf StartExport))
                thread.Start()

                Dim cur As Cursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor

                Select Case exportFormat
                    Case "PDF"
                        Dim report As New ContourPDFReport
                        sg_pivot.Header.Height = 30
                        report.Grid = sg_pivot
                        report.ShowReportPageSetup()
                        report.Export(fileName)
                        report = Nothing
                    Case "HTML"
                        sg_pivot.Report(fileName, "", GridExportFormat.Html)
                    Case "XLS"
                        sg_pivot.Header.Height = 30
                        sg_pivot.Report(fileName, "", GridExportFormat.XLS)
                    Case "TXT"
                        sg_pivot.Report(fileName, "", GridExportFormat.Text)
                    Case "CSV"
                        sg_pivot.Header.Height = 30
                        ContourCube1.ExportToCSV(fileName, CSVFormat.CurrentView, ";")
                    Case "CSVM"
                        sg_pivot.Header.Height = 30
                        sg_pivot.Report(fileName, "", GridExportFormat.CSVListing)
                    Case "CUBES"
                        MicroCube.SaveCube(sg_pivot.View.Cube, fileName)
                        ' Remembering the saved path lets a later CUBELS layout load bind its data
                        ' to this cube file.
                        p_nom_fichier = fileName
                    Case "CUBESS"
                        sg_pivot.Header.Height = 30
                        MicroCube.SaveMetadata(sg_pivot.View.Cube, fileName)
                    Case "CUBEL"

                        ' The file is read first, so a file that fails to load leaves the grid
                        ' in place. The current grid is then taken off the form because it is
                        ' replaced by the grid that belongs to the loaded cube.
                        Dim mcb As MicroCube = MicroCube.LoadCube(fileName)
                        Me.Controls.Remove(sg_pivot)
                        sg_pivot = Nothing
                        sg_pivot = New ContourGrid()
                        ' When the loaded slice has more than one view, the second view's client
                        ' grid is used; otherwise the first.
                        If mcb.Cube.Slices(0).Views.Count > 1 Then
                            sg_pivot = mcb.Cube.Slices(0).Views(1).Client
                        Else
                            sg_pivot = mcb.Cube.Slices(0).Views(0).Client
                        End If
                        ' ContourCube1 and ContourSlice1 are repointed so applique_filtre and the
                        ' CSV export work on the loaded cube rather than the discarded one.
                        ContourCube1 = mcb.Cube
                        ContourSlice1.Cube = ContourCube1
                        ContourSlice1 = mcb.Cube.Slices(0)
                        sg_pivot.View.Slice = ContourSlice1
                        Me.Controls.Add(sg_pivot)
                        ' The title is the last "\"-separated part of the path. For example,
                        ' "C:\data\ventes.cube" gives "ventes.cube".
                        titre = mes_fonctions.entry(fileName, mes_fonctions.num_entries(fileName, "\"), "\")
                        sg_pivot.TitleSettings.Text = titre
                        sg_pivot.TitleSettings.Visible = True
                        p_nom_fichier = fileName
                        ' Places the grid under the menu strip, 40 pixels shorter than the form
                        ' and 10 narrower. The four-side anchor then makes it resize with the
                        ' form.
                        sg_pivot.Top = MenuStrip1.Height
                        sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
                        sg_pivot.Width = Me.Width - 10
                        sg_pivot.Anchor = (AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top)
                        sg_pivot.Active = True
                        mcb = Nothing
                    Case "CUBELS"

                        ' Only the layout is loaded here, and the data is bound on the next step.
                        ' As above, the file is read before the current grid is taken off.
                        Dim mcb As MicroCube = MicroCube.LoadMetadata(fileName)
                        Me.Controls.Remove(sg_pivot)
                        sg_pivot = Nothing
                        sg_pivot = New ContourGrid()
                        If mcb.Cube.Slices(0).Views.Count > 1 Then
                            sg_pivot = mcb.Cube.Slices(0).Views(1).Client
                        Else
                            sg_pivot = mcb.Cube.Slices(0).Views(0).Client
                        End If
                        ' p_nom_fichier is set by a CUBES save or a CUBEL load. When it is empty,
                        ' the layout reuses the data source and member of the cube currently held
                        ' in ContourCube1.
                        If p_nom_fichier <> "" Then
                            sg_pivot.View.Cube.SetDataBinding(Nothing, p_nom_fichier)
                        Else
                            sg_pivot.View.Cube.SetDataBinding(ContourCube1.DataSource, ContourCube1.DataMember)
                        End If
                        sg_pivot.TitleSettings.Visible = True
                        titre = mes_fonctions.entry(fileName, mes_fonctions.num_entries(fileName, "\"), "\")
                        sg_pivot.TitleSettings.Text = titre
                        sg_pivot.Top = MenuStrip1.Height
                        sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
                        sg_pivot.Width = Me.Width - 10
                        sg_pivot.Anchor = (AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top)
                        sg_pivot.Header.Visible = True
                        sg_pivot.Header.Font = New System.Drawing.Font("Arial", 6, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        sg_pivot.Header.Height = 25
                        Me.Controls.Add(sg_pivot)
                        mcb = Nothing
                        sg_pivot.Active = True
                        sg_pivot.Header.AboveTitle = True
                End Select
                ' Must run on every path that started the thread (the Catch below runs it on a
                ' failure); it blocks until StartExport returns.
                EndExport()
                Cursor.Current = cur

                ' Cube saves and loads are not offered for opening; every other export asks
                ' whether to open the written file.
                If Not (exportFormat Like "CUBE*") Then
                    OpenFile(fileName)
                End If
            End If
        Catch ex As Exception
            ' A failure stops the helper thread and puts the cursor back too.
            If thread IsNot Nothing Then EndExport()
            Cursor.Current = Cursors.Default
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Function showcube(ByVal cubeSource) As Object
        For i As Short = 0 To cubeSource.Cube.Slices.count
            For p As Short = 0 To cubeSource.cube.slices(i).Views
                Dim tab As New TabPage(cubeSource.cube.slices(i).Views(p).Caption)
                sg_pivot = cubeSource.cube.slices(i).Views(p)
                sg_pivot.Active = True

            Next p
        Next i
    End Function
    ''' <summary>
    ''' Runs on the helper thread while the UI thread exports. If EndExport sets stopThread within
    ''' the first 400 ms, it returns at once. Otherwise it pumps messages every 100 ms until the
    ''' flag is set. Exceptions are swallowed so the thread always ends and Join can return.
    ''' </summary>
    Private Sub StartExport()
        Threading.Thread.Sleep(400)
        If stopThread Then Return
        Try
            While Not stopThread
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            End While
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The prompt asks whether to open the exported file. On yes, the file is started through the
    ''' shell "Open" verb, so the application registered for its extension opens it. A failure to
    ''' start shows an error saying no application can open this file type.
    ''' </summary>
    Private Sub OpenFile(ByVal fileName As String)
        If MessageBox.Show("Voulez-vous ouvrir ce fichier ?" _
        , "Export vers ...", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                Dim myProcess As New Process()
                myProcess.StartInfo.FileName = fileName
                myProcess.StartInfo.Verb = "Open"
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                myProcess.Start()
            Catch
                MessageBox.Show("Il n'y a pas d'application pour ouvrir ce type de fichier ", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The flag is set before Join, so the helper loop sees it within about 100 ms, or immediately
    ''' if it is still in its first sleep.
    ''' </summary>
    Private Sub EndExport()
        stopThread = True
        thread.Join()
    End Sub
    ''' <summary>
    ''' The proposed file name is the part of Application.ProductName after its last dot.
    ''' "Suite.Cube" gives "Cube". With no dot, LastIndexOf returns -1, num is 0, and the whole name
    ''' is kept. A cancelled dialog returns "", which ExportTo treats as doing nothing.
    ''' </summary>
    Private Function ShowSaveFileDialog(ByVal title As String, ByVal filter As String) As String
        Dim dlg As SaveFileDialog = New SaveFileDialog()

        Dim fileName As String = Application.ProductName
        Dim num As Integer = fileName.LastIndexOf(".") + 1
        If num > 0 Then fileName = fileName.Substring(num, fileName.Length - num)
        dlg.Title = "Export To " & title
        dlg.FileName = fileName
        dlg.Filter = filter
        If dlg.ShowDialog() = DialogResult.OK Then
            Return dlg.FileName
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Builds the default name the same way as ShowSaveFileDialog, but uses the caller's title
    ''' without the "Export To " prefix.
    ''' </summary>
    Private Function ShowOpenFileDialog(ByVal title As String, ByVal filter As String) As String
        Dim dlg As OpenFileDialog = New OpenFileDialog()

        Dim fileName As String = Application.ProductName
        Dim num As Integer = fileName.LastIndexOf(".") + 1
        If num > 0 Then fileName = fileName.Substring(num, fileName.Length - num)
        dlg.Title = title
        dlg.FileName = fileName
        dlg.Filter = filter
        If dlg.ShowDialog() = DialogResult.OK Then
            Return dlg.FileName
        Else
            Return ""
        End If
    End Function
    Private Sub ExportHTMLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportHTMLToolStripMenuItem.Click
        ExportTo("HTML Document", "HTML Documents|*.html", "HTML")
    End Sub
    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ExportTo("MHT Document", "MHT Documents|*.mht", "MHT")
    End Sub
    Private Sub ExportPDFToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ExportTo("PDF Document", "PDF Documents|*.pdf", "PDF")
    End Sub
    Private Sub ExportMSExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMSExcelToolStripMenuItem.Click
        ExportTo("Microsoft Excel Document", "Microsoft Excel|*.xls", "XLS")
    End Sub
    Private Sub ExportTXTToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportTXTToolStripMenuItem.Click
        ExportTo("Text Document", "Text Files|*.txt", "TXT")
    End Sub
    ''' <summary>
    ''' Sets the header to the same 30-pixel height the exports use, then hands the current grid to
    ''' the print report for a preview.
    ''' </summary>
    Private Sub ImpressionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImpressionToolStripMenuItem.Click
        If sg_pivot Is Nothing Then
            Return
        End If
        sg_pivot.Header.Height = 30
        ContourPrintReport1.Grid = sg_pivot
        ContourPrintReport1.ShowPreview()
    End Sub

    Private Sub DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        sg_pivot.FlatStyle = FlatStyle.System
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim stylesheet As New ContourStylesheet()
        Dim rule As New StyleRule()
        Dim style As New ContourStyle
        Dim styles As New ContourStyleHolder

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub sg_pivot_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub sg_pivot_AreaDblClick(ByVal sender As Object, ByVal e As ContourComponents.OLAP.GridAreaClickEventArgs)

    End Sub
    Private Sub sg_pivot_CellDblClick(ByVal sender As Object, ByVal e As ContourComponents.OLAP.GridCellClickEventArgs)


    End Sub

    Private Sub sg_pivot_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub sg_pivot_DimTitleDoubleClick(ByVal sender As Object, ByVal e As ContourComponents.OLAP.DimTitleClickEventArgs)

    End Sub

    ''' <summary>
    ''' For any dimension named in p_dim_filtre (compared ignoring case), turns off the grid's
    ''' default handling when its filter is about to open. This keeps the filters set by
    ''' applique_filtre from being changed through that route.
    ''' </summary>
    Private Sub sg_pivot_BeforeOpenFilter(ByVal sender As Object, ByVal e As ContourComponents.OLAP.DimHandleEventArgs) Handles sg_pivot.BeforeOpenFilter

        Dim i As Short
        Dim nomdim As String = ""
        nomdim = e.Dim.Name
        For i = 1 To mes_fonctions.num_entries(p_dim_filtre, ",")

            If UCase(nomdim) = UCase(mes_fonctions.entry(p_dim_filtre, i, ",")) Then

                e.AllowDefaultHandling = False
            End If
        Next i

    End Sub

    Private Sub sg_pivot_DimTitleDoubleClick1(ByVal sender As Object, ByVal e As ContourComponents.OLAP.DimTitleClickEventArgs) Handles sg_pivot.DimTitleDoubleClick


    End Sub

    ''' <summary>
    ''' Nothing happens when p_frooze is "O" in either case. A negative level is ignored, because
    ''' GetDim and GetValue below need a valid level index.
    ''' </summary>
    Private Sub sg_pivot_DimValueDoubleClick(ByVal sender As Object, ByVal e As ContourComponents.OLAP.DimValueClickEventArgs) Handles sg_pivot.DimValueDoubleClick

        If UCase(p_frooze) = "O" Then Return
        If e.Level < 0 Then Return

        ' The dimension and value come from the same level of the double-clicked section. The
        ' value is set on the slice filter and the dimension is filtered with Replace; the result
        ' shows only after Apply.
        Dim mydim As String = e.Section.Datapoint.GetDim(e.Level).Name
        Dim myvalue As String = e.Section.GetValue(e.Level).ToString
        sg_pivot.View.Slice.DimensionsFilter.FilterValue(sg_pivot.View.Cube.Dims(mydim), myvalue, True)
        sg_pivot.View.Slice.DimensionsFilter.Filter(sg_pivot.View.Cube.Dims(mydim), FilterOperation.Replace)
        sg_pivot.View.Slice.DimensionsFilter.Apply()
    End Sub

    ''' <summary>
    ''' Unless the grid is frozen by p_frooze, a double-click opens the header and footer editor on
    ''' the grid.
    ''' </summary>
    Private Sub sg_pivot_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles sg_pivot.DoubleClick
        If UCase(p_frooze) = "O" Then Return

        ContourHeaderFooterEditor1.Run(sg_pivot)

    End Sub

    Private Sub sg_pivot_FactHeadingDoubleClick(ByVal sender As Object, ByVal e As ContourComponents.OLAP.FactHeadingClickEventArgs) Handles sg_pivot.FactHeadingDoubleClick

        If UCase(p_frooze) = "O" Then Return
        ' Only an exact, case-sensitive "N" selects 4 pages; any other value, including an empty
        ' string, selects 7.
        If p_superutilisateur = "N" Then
            ContourStyleEditor1.EnabledPages = 4

        Else
            ContourStyleEditor1.EnabledPages = 7
        End If
        ContourStyleEditor1.Run(e.Fact)


    End Sub

    Private Sub sg_pivot_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Only the right button opens the menu. The position is the form's location plus the click
    ''' coordinates within the grid, moved 50 pixels down.
    ''' </summary>
    Private Sub sg_pivot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles sg_pivot.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.menucube.Show(Me.Location.X + e.X, Me.Location.Y + e.Y + 50)
            Me.menucube.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Sorts by the fact under the current cell along the column axis; the Lignes handler does the
    ''' same on the row axis. AnnulerToolStripMenuItem cancels either sort.
    ''' </summary>
    Private Sub ColonnesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColonnesToolStripMenuItem.Click
        sg_pivot.SortByFact(ContourComponents.OLAP.DimAxis.Columns, sg_pivot.CurrentCell.Col, sg_pivot.CurrentCell.Row)
    End Sub

    Private Sub LignesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LignesToolStripMenuItem.Click
        sg_pivot.SortByFact(ContourComponents.OLAP.DimAxis.Rows, sg_pivot.CurrentCell.Col, sg_pivot.CurrentCell.Row)

    End Sub

    Private Sub AnnulerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnnulerToolStripMenuItem.Click
        sg_pivot.View.CancelFactSorting()
    End Sub

    ''' <summary>
    ''' Removes the facts derived from the current cell's fact, named with suffixes "pourc_0",
    ''' "pourc_1" and "pourc_2". For fact "CA", the first is "CApourc_0". Each is removed from the
    ''' cube's facts and the view's facts only if found there, so repeating the command, or running
    ''' it when none exist, changes nothing.
    ''' </summary>
    Private Sub AnnulerToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnnulerToolStripMenuItem1.Click

        Dim myFactName As String = sg_pivot.CurrentCell.Fact.Name + "pourc_0"
        Dim myFact As ContourComponents.OLAP.ViewFact = sg_pivot.View.Facts.Find(myFactName)
        Dim myfact1 As CubeFact = sg_pivot.View.Cube.Facts.Find(myFactName)
        If myfact1 IsNot Nothing Then sg_pivot.View.Cube.Facts.Remove(myfact1)
        If myFact IsNot Nothing Then sg_pivot.View.Facts.Remove(myFact)
        myFactName = sg_pivot.CurrentCell.Fact.Name + "pourc_1"
        myFact = sg_pivot.View.Facts.Find(myFactName)
        myfact1 = sg_pivot.View.Cube.Facts.Find(myFactName)
        If myfact1 IsNot Nothing Then sg_pivot.View.Cube.Facts.Remove(myfact1)
        If myFact IsNot Nothing Then sg_pivot.View.Facts.Remove(myFact)
        myFactName = sg_pivot.CurrentCell.Fact.Name + "pourc_2"
        myFact = sg_pivot.View.Facts.Find(myFactName)
        myfact1 = sg_pivot.View.Cube.Facts.Find(myFactName)
        If myfact1 IsNot Nothing Then sg_pivot.View.Cube.Facts.Remove(myfact1)
        If myFact IsNot Nothing Then sg_pivot.View.Facts.Remove(myFact)
        ' Clears the menu check once the derived facts are gone, so the menu shows they are no
        ' longer displayed.
        ColonnesToolStripMenuItem1.Checked = False
    End Sub


End Class
