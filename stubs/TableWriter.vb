' Not a stand-in for a product: a small table writer shared by the stand-ins for the Contour pivot
' grid and for DevExpress.XtraCharts, whose exports (HTML, text, CSV, XLS, PDF) and print previews
' all come down to "a title and a table". XLS goes through NPOI, PDF through PDFsharp.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace StandIns

    ''' <summary>
    ''' Turns a title and a list of string rows into an HTML page, aligned plain text, CSV, an XLS
    ''' sheet, a landscape A4 PDF, or a table drawn on a GDI+ surface, with cells made single-line
    ''' by Flat. The text, PDF and drawn outputs right-align cells that LooksNumeric accepts, and
    ''' the XLS writer stores a cell as a number when TryNumber can parse it with a comma or a dot
    ''' as the decimal mark. Column widths come from the longest or widest cell in each column; when
    ''' the PDF or drawn table is too wide, widths and font size shrink by the same factor, with the
    ''' font no smaller than 5. WritePdf installs MachineFontResolver only if no PDFsharp font
    ''' resolver is set yet, and it starts a new page when a row would reach the bottom margin,
    ''' while DrawTable stops at the bottom of its bounds.
    ''' </summary>
    Public Module TableWriter

        ' ---------- HTML ----------

        Public Sub WriteHtml(file As String, title As String, rows As IList(Of String()))
            System.IO.File.WriteAllText(file, HtmlText(title, rows), New UTF8Encoding(False))
        End Sub

        Public Function HtmlText(title As String, rows As IList(Of String())) As String
            Dim sb As New StringBuilder()
            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html><head><meta charset=""utf-8""><title>" & Enc(title) & "</title></head><body>")
            If Not String.IsNullOrEmpty(title) Then sb.AppendLine("<h1>" & Enc(title) & "</h1>")
            sb.AppendLine("<table border=1>")
            For Each row In rows
                sb.Append("<tr>")
                For Each cell In row
                    sb.Append("<td>" & Enc(cell) & "</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table>")
            sb.AppendLine("</body></html>")
            Return sb.ToString()
        End Function

        Private Function Enc(s As String) As String
            Return If(s, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
        End Function

        ' ---------- aligned text ----------

        Public Sub WriteText(file As String, title As String, rows As IList(Of String()))
            Dim widths = ColumnWidths(rows)
            Dim sb As New StringBuilder()
            If Not String.IsNullOrEmpty(title) Then
                sb.Append(title & vbCrLf & vbCrLf)
            End If
            For Each row In rows
                Dim line As New StringBuilder()
                For i = 0 To row.Length - 1
                    Dim cell = Flat(row(i))
                    If i > 0 Then line.Append("  ")
                    If LooksNumeric(cell) Then
                        line.Append(cell.PadLeft(widths(i)))
                    Else
                        line.Append(cell.PadRight(widths(i)))
                    End If
                Next
                sb.Append(line.ToString().TrimEnd() & vbCrLf)
            Next
            System.IO.File.WriteAllText(file, sb.ToString(), New UTF8Encoding(False))
        End Sub

        Private Function ColumnWidths(rows As IList(Of String())) As List(Of Integer)
            Dim widths As New List(Of Integer)
            For Each row In rows
                For i = 0 To row.Length - 1
                    If widths.Count <= i Then widths.Add(0)
                    widths(i) = Math.Max(widths(i), Flat(row(i)).Length)
                Next
            Next
            Return widths
        End Function

        ' A cell on one line, for the text, PDF and drawn tables.
        Private Function Flat(s As String) As String
            Return If(s, "").Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

        Private Function NoSpaces(s As String) As String
            Return s.Replace(" ", "").Replace(ChrW(160), "").Replace(ChrW(&H202F), "")
        End Function

        Private Function LooksNumeric(cell As String) As Boolean
            Dim t = NoSpaces(cell)
            If t = "" Then Return False
            Return IsNumeric(t) OrElse t.EndsWith("%")
        End Function

        ' ---------- CSV ----------

        Public Sub WriteCsv(file As String, rows As IList(Of String()), sep As String)
            Dim sb As New StringBuilder()
            For Each row In rows
                Dim cells As New List(Of String)
                For Each cell In row
                    Dim c = If(cell, "")
                    If c.Contains(sep) OrElse c.Contains("""") OrElse c.Contains(vbCr) OrElse c.Contains(vbLf) Then
                        c = """" & c.Replace("""", """""") & """"
                    End If
                    cells.Add(c)
                Next
                sb.Append(String.Join(sep, cells) & vbCrLf)
            Next
            System.IO.File.WriteAllText(file, sb.ToString(), Encoding.UTF8)
        End Sub

        ' ---------- XLS (BIFF, NPOI) ----------

        Public Sub WriteXls(file As String, title As String, rows As IList(Of String()))
            Dim wb As New HSSFWorkbook()
            Dim sheet = wb.CreateSheet("Sheet1")
            Dim r = 0
            If Not String.IsNullOrEmpty(title) Then
                sheet.CreateRow(0).CreateCell(0).SetCellValue(title)
                r = 1
            End If
            For Each row In rows
                Dim xrow = sheet.CreateRow(r)
                For i = 0 To row.Length - 1
                    Dim text = If(row(i), "")
                    If text = "" Then Continue For
                    Dim number As Double
                    If TryNumber(text, number) Then
                        xrow.CreateCell(i).SetCellValue(number)
                    Else
                        xrow.CreateCell(i).SetCellValue(text)
                    End If
                Next
                r += 1
            Next
            Dim widths = ColumnWidths(rows)
            For i = 0 To widths.Count - 1
                sheet.SetColumnWidth(i, Math.Min(255, widths(i) + 2) * 256)
            Next
            Using fs As New FileStream(file, FileMode.Create, FileAccess.Write)
                wb.Write(fs)
            End Using
            wb.Close()
        End Sub

        ' A number after removing spaces (thousands separators), with a comma or a dot as decimal mark.
        Private Function TryNumber(text As String, ByRef value As Double) As Boolean
            Dim t = NoSpaces(text).Replace(",", ".")
            If t = "" Then Return False
            If Not Double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Return False
            Return Not (Double.IsNaN(value) OrElse Double.IsInfinity(value))
        End Function

        ' ---------- PDF (PDFsharp) ----------

        ' PDFsharp's core build finds no system fonts by itself: this serves DejaVu Sans (or any .ttf).
        Private Class MachineFontResolver
            Implements IFontResolver

            Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                If isBold AndAlso FontPath(True) <> FontPath(False) Then Return New FontResolverInfo("bold")
                Return New FontResolverInfo("regular", isBold, isItalic)
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(FontPath(faceName = "bold"))
            End Function

            Private Shared Function FontPath(bold As Boolean) As String
                Dim dir = "/usr/share/fonts/truetype/dejavu/"
                Dim wanted = dir & If(bold, "DejaVuSans-Bold.ttf", "DejaVuSans.ttf")
                If System.IO.File.Exists(wanted) Then Return wanted
                If bold AndAlso System.IO.File.Exists(dir & "DejaVuSans.ttf") Then Return dir & "DejaVuSans.ttf"
                Dim roots = {"/usr/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts)}
                For Each root In roots
                    If root <> "" AndAlso Directory.Exists(root) Then
                        Dim found = Directory.GetFiles(root, "*.ttf", SearchOption.AllDirectories)
                        If found.Length > 0 Then
                            Array.Sort(found)
                            Return found(0)
                        End If
                    End If
                Next
                Throw New FileNotFoundException("No TrueType font found for the PDF export")
            End Function
        End Class

        Public Sub WritePdf(file As String, title As String, rows As IList(Of String()))
            If GlobalFontSettings.FontResolver Is Nothing Then
                GlobalFontSettings.FontResolver = New MachineFontResolver()
            End If
            Const margin As Double = 36
            Dim doc As New PdfDocument()
            Dim page As PdfPage = Nothing
            Dim gfx As XGraphics = Nothing
            Dim newPage = Sub()
                              If gfx IsNot Nothing Then gfx.Dispose()
                              page = doc.AddPage()
                              page.Size = PdfSharp.PageSize.A4
                              page.Orientation = PdfSharp.PageOrientation.Landscape
                              gfx = XGraphics.FromPdfPage(page)
                          End Sub
            newPage()
            Dim pageW = page.Width.Point, pageH = page.Height.Point
            Dim avail = pageW - 2 * margin
            Dim y = margin

            If Not String.IsNullOrEmpty(title) Then
                Dim tfont As New XFont("DejaVu Sans", 14, XFontStyleEx.Bold)
                gfx.DrawString(title, tfont, XBrushes.Black, New XRect(margin, y, avail, 20), XStringFormats.TopLeft)
                y += 28
            End If

            ' Column widths from the text, shrunk with the font when the table is wider than the page.
            Dim size As Double = 9
            Dim font As New XFont("DejaVu Sans", size)
            Dim widths As New List(Of Double)
            For Each row In rows
                For i = 0 To row.Length - 1
                    If widths.Count <= i Then widths.Add(0)
                    widths(i) = Math.Max(widths(i), gfx.MeasureString(Flat(row(i)), font).Width + 8)
                Next
            Next
            Dim total = widths.Sum()
            If total > avail Then
                Dim f = avail / total
                size = Math.Max(5, size * f)
                font = New XFont("DejaVu Sans", size)
                For i = 0 To widths.Count - 1
                    widths(i) *= f
                Next
            End If
            Dim rowH = size * 1.8
            Dim pen As New XPen(XColors.Black, 0.5)

            For Each row In rows
                If y + rowH > pageH - margin Then
                    newPage()
                    y = margin
                End If
                Dim x = margin
                For i = 0 To row.Length - 1
                    Dim cell = Flat(row(i))
                    Dim rect As New XRect(x, y, widths(i), rowH)
                    gfx.DrawRectangle(pen, rect)
                    Dim inner As New XRect(x + 3, y, widths(i) - 6, rowH)
                    Dim state = gfx.Save()
                    gfx.IntersectClip(rect)
                    gfx.DrawString(cell, font, XBrushes.Black, inner, If(LooksNumeric(cell), XStringFormats.CenterRight, XStringFormats.CenterLeft))
                    gfx.Restore(state)
                    x += widths(i)
                Next
                y += rowH
            Next
            gfx.Dispose()
            doc.Save(file)
            doc.Close()
        End Sub

        ' ---------- GDI+ (print previews) ----------

        Public Sub DrawTable(g As Graphics, bounds As Rectangle, title As String, rows As IList(Of String()), font As Font)
            Dim y As Single = bounds.Top
            If Not String.IsNullOrEmpty(title) Then
                Using tfont As New Font(font.FontFamily, font.Size * 1.5F, FontStyle.Bold)
                    g.DrawString(title, tfont, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, tfont.GetHeight(g) + 2))
                    y += tfont.GetHeight(g) * 1.6F
                End Using
            End If

            Dim f As Font = font
            Dim widths As New List(Of Single)
            For Each row In rows
                For i = 0 To row.Length - 1
                    If widths.Count <= i Then widths.Add(0)
                    widths(i) = Math.Max(widths(i), g.MeasureString(Flat(row(i)), font).Width + 6)
                Next
            Next
            Dim total = widths.Sum()
            If total > bounds.Width AndAlso total > 0 Then
                Dim k = bounds.Width / total
                f = New Font(font.FontFamily, Math.Max(5.0F, font.Size * k), font.Style)
                For i = 0 To widths.Count - 1
                    widths(i) *= k
                Next
            End If
            Dim rowH = f.GetHeight(g) + 4
            Dim right As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            Dim left As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}

            For Each row In rows
                If y + rowH > bounds.Bottom Then Exit For
                Dim x As Single = bounds.Left
                For i = 0 To row.Length - 1
                    Dim cell = Flat(row(i))
                    g.DrawRectangle(Pens.Black, x, y, widths(i), rowH)
                    g.DrawString(cell, f, Brushes.Black, New RectangleF(x + 2, y, widths(i) - 4, rowH), If(LooksNumeric(cell), right, left))
                    x += widths(i)
                Next
                y += rowH
            Next
            If f IsNot font Then f.Dispose()
            right.Dispose()
            left.Dispose()
        End Sub

    End Module

End Namespace
