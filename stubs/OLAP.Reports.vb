' Stand-in for ContourComponents.OLAP (a pivot grid library that no registry serves): the grid's PDF
' and print reports (the grid's title and table through StandIns.TableWriter) and its header/footer
' and style editors (a modal window with a PropertyGrid). Written from how src/ calls them.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace ContourComponents.OLAP

    Public Class ContourPDFReport
        Inherits DesignComponent
        Public Property Grid As ContourGrid
        ''' <summary>No dialog: the PDF takes the table as it is.</summary>
        Public Sub ShowReportPageSetup()
        End Sub
        ''' <summary>A PDF of the grid's title (when shown) and table.</summary>
        Public Sub Export(ByVal file As String)
            StandIns.TableWriter.WritePdf(file, If(Grid.TitleSettings.Visible, Grid.TitleSettings.Text, ""), Grid.BuildTable())
        End Sub
    End Class

    Public Class ReportPageSettings
        Public Property Color As Boolean
        Public Property Landscape As Boolean
    End Class

    Public Class ContourPrintReport
        Inherits DesignComponent
        Public Property Grid As ContourGrid
        Public ReadOnly Property PageSettings As New ReportPageSettings

        ''' <summary>
        ''' A modal print preview of the grid's title and table; the header rows are repeated on
        ''' every page and the rows that do not fit go on to the next page.
        ''' </summary>
        Public Sub ShowPreview()
            Dim title = If(Grid.TitleSettings.Visible, Grid.TitleSettings.Text, "")
            Dim rows = Grid.BuildTable()
            Dim headRows = rows.Count - Grid.View.VerticalAxis.Sections.Count
            Dim nextRow = headRows
            ' Draws the next page within bounds; True while rows are left.
            Dim drawPage = Function(g As Graphics, bounds As Rectangle) As Boolean
                               Dim pageTitle = If(nextRow = headRows, title, "")
                               Dim lineH = Grid.Font.GetHeight(g) + 4
                               Dim room = bounds.Height - If(pageTitle = "", 0, lineH * 2.4F)
                               Dim count = Math.Max(1, CInt(Math.Floor(room / lineH)) - headRows)
                               Dim page = rows.Take(headRows).Concat(rows.Skip(nextRow).Take(count)).ToList()
                               StandIns.TableWriter.DrawTable(g, bounds, pageTitle, page, Grid.Font)
                               nextRow += count
                               Return nextRow < rows.Count
                           End Function
            Using doc As New PrintDocument, dlg As New PrintPreviewDialog
                doc.DefaultPageSettings.Landscape = PageSettings.Landscape
                AddHandler doc.BeginPrint, Sub(s, e) nextRow = headRows
                ' The page's own size less its margins: Mono hands a landscape MarginBounds on a
                ' page it keeps portrait.
                AddHandler doc.PrintPage, Sub(s, e)
                                              Dim m = e.PageSettings.Margins
                                              e.HasMorePages = drawPage(e.Graphics, New Rectangle(m.Left, m.Top, e.PageBounds.Width - m.Left - m.Right, e.PageBounds.Height - m.Top - m.Bottom))
                                          End Sub
                dlg.Document = doc
                dlg.ShowDialog()
            End Using
        End Sub
    End Class

    Public Class ContourHeaderFooterEditor
        Inherits DesignComponent
        Private Shared expandable As Boolean
        Public Property Caption As String
        Public Property EditValue As Object
        Public Property EnabledPages As Integer

        ''' <summary>
        ''' A modal window titled Caption with a PropertyGrid on target and an OK button; then the
        ''' grid showing target (the grid itself or a fact's grid) is drawn again.
        ''' </summary>
        Public Sub Run(ByVal target As Object)
            EditValue = target
            If Not expandable Then
                ' Lets the grid's nested settings (Header, TitleSettings, a fact's Appearance) open up.
                For Each t In {GetType(GridHeaderFooter), GetType(GridElementStyle), GetType(FactAppearance)}
                    TypeDescriptor.AddAttributes(t, New TypeConverterAttribute(GetType(ExpandableObjectConverter)))
                Next
                expandable = True
            End If
            Using form As New Form With {.Text = WindowText(), .ClientSize = New Size(420, 480), .StartPosition = FormStartPosition.CenterScreen, .ShowInTaskbar = False}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                form.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = target})
                form.Controls.Add(ok)
                form.CancelButton = ok
                form.ShowDialog()
            End Using
            Dim grid = TryCast(target, ContourGrid)
            Dim fact = TryCast(target, ViewFact)
            If grid Is Nothing AndAlso fact IsNot Nothing AndAlso TypeOf fact.View Is GridView Then grid = CType(fact.View, GridView).Client
            OlapState.Touch()
            If grid IsNot Nothing Then grid.Invalidate()
        End Sub

        Protected Overridable Function WindowText() As String
            Return Caption
        End Function

    End Class

    ''' <summary>The same window on a fact; its title also shows EnabledPages.</summary>
    Public Class ContourStyleEditor
        Inherits ContourHeaderFooterEditor
        Protected Overrides Function WindowText() As String
            Return Caption & " (pages " & EnabledPages & ")"
        End Function
    End Class

End Namespace
