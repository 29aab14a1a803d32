' Stand-in for ContourComponents.OLAP (a pivot grid library that no registry serves): the grid
' control's drawing and mouse handling, a plain drawing of the header, title, outside bar, dim titles
' and BuildTable()'s table; a click sets CurrentCell or opens a dim's filter, a dim title dragged
' onto the outside bar, the rows or the columns moves that dim there, a double-click raises the
' grid's events. Written from how src/ uses the grid.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Tests")>

Namespace ContourComponents.OLAP

    Partial Public Class ContourGrid

        ''' <summary>A drawn box: what it shows and, for the mouse, what it stands for.</summary>
        Friend Class GridBox
            ''' <summary>"dimtitle", "value", "fact", "cell", or "" for a box the mouse ignores.</summary>
            Friend Kind As String = ""
            Friend Key As String = ""
            Friend Rect As Rectangle
            Friend Text As String
            Friend Font As Font
            Friend Back As Color
            Friend Align As StringAlignment
            ''' <summary>0: text only, 1: table cell with grid lines, 2: button.</summary>
            Friend Look As Integer
            Friend [Dim] As ViewDim
            Friend Section As ViewAxisSection
            Friend Level As Integer
            Friend Fact As ViewFact
            Friend Col, Row As Integer
        End Class

        ''' <summary>The boxes of the last layout, in content coordinates (before scrolling).</summary>
        Friend ReadOnly Boxes As New List(Of GridBox)
        ''' <summary>Where a dragged dim title may be dropped, in content coordinates, and the axis it goes to.</summary>
        Private ReadOnly dropZones As New List(Of Tuple(Of Rectangle, DimAxis))
        ''' <summary>The dim title under the left button, from its press to its release.</summary>
        Private pressed As GridBox
        Private layoutKey As String
        Private contentSize As Size
        Private scrollPos As Point
        Private rowHeight As Integer = 16
        Private lastMouse As Point
        Private paintedAt As Integer = -1
        Private boldFont As Font
        Private WithEvents staleTimer As System.Windows.Forms.Timer

        ''' <summary>The centre, in control coordinates, of the first box of a kind and key, or Point.Empty.</summary>
        Friend Function LayoutPoint(ByVal kind As String, ByVal key As String) As Point
            EnsureLayout()
            For Each b In Boxes
                If b.Kind = kind AndAlso String.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase) Then
                    Return New Point(b.Rect.X + b.Rect.Width \ 2 - scrollPos.X, b.Rect.Y + b.Rect.Height \ 2 - scrollPos.Y)
                End If
            Next
            Return Point.Empty
        End Function

        ''' <summary>Lays the grid out again when the view or a drawn setting has changed.</summary>
        Private Sub EnsureLayout()
            Dim key = String.Join("|", OlapState.Version, ClientSize.Width, Font, ForeColor, BackColor, TotalsString,
                TitleSettings.Visible, TitleSettings.Text, TitleSettings.Font, TitleSettings.Alignment,
                Header.Visible, Header.AboveTitle, Header.Height, Header.Font, String.Join(vbLf, If(Header.Text, New String() {})),
                OutsideBarBackColor, DimLevelGradient, DimTitleStyle.Font, DimTitleFilteredStyle.BackColor, DimTitleFilteredFactStyle.BackColor)
            If key = layoutKey Then Return
            layoutKey = key
            If boldFont IsNot Nothing Then boldFont.Dispose()
            boldFont = New Font(Font, FontStyle.Bold)
            Boxes.Clear()
            dropZones.Clear()
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
                BuildLayout(g)
            End Using
            contentSize = New Size(Boxes.Max(Function(b) b.Rect.Right) + 4, Boxes.Max(Function(b) b.Rect.Bottom) + 4)
        End Sub

        Private Function Add(ByVal kind As String, ByVal key As String, ByVal rect As Rectangle, ByVal text As String, ByVal font As Font, ByVal back As Color, ByVal align As StringAlignment, ByVal look As Integer) As GridBox
            Dim b As New GridBox With {.Kind = kind, .Key = key, .Rect = rect, .Text = text, .Font = font, .Back = back, .Align = align, .Look = look}
            Boxes.Add(b)
            Return b
        End Function

        Private Sub BuildLayout(ByVal g As Graphics)
            Dim v = View
            Dim width = Math.Max(ClientSize.Width, 1)
            Dim y = 0
            If Header.Visible AndAlso Header.AboveTitle Then y = AddHeader(g, y, width)
            If TitleSettings.Visible Then
                Dim h = CInt(TitleSettings.Font.GetHeight(g)) + 8
                Dim align = If(TitleSettings.Alignment = HorizontalAlignment.Center, StringAlignment.Center, If(TitleSettings.Alignment = HorizontalAlignment.Right, StringAlignment.Far, StringAlignment.Near))
                Add("", "", New Rectangle(0, y, width, h), TitleSettings.Text, TitleSettings.Font, TitleSettings.BackColor, align, 0)
                y += h
            End If
            If Header.Visible AndAlso Not Header.AboveTitle Then y = AddHeader(g, y, width)

            ' The outside bar: a button per dim that is not on the grid.
            Dim titleH = CInt(Math.Max(DimTitleStyle.Font.GetHeight(g), DimTitleFilteredStyle.Font.GetHeight(g))) + 8
            Dim bar = Add("", "", New Rectangle(0, y, width, titleH + 8), "", Font, OutsideBarBackColor, StringAlignment.Near, 0)
            Dim x = 4
            For Each d In v.Dims.Where(Function(vd) vd.Axis = DimAxis.Outside)
                x = AddDimTitle(g, d, x, y + 4, titleH)
            Next
            y += titleH + 12

            ' The table: header rows (a level of the column dims each, then the facts' captions),
            ' then a row a vertical section; its left columns hold the row headers.
            Dim rows = BuildTable()
            Dim facts = v.VisibleFacts
            Dim nf = facts.Count
            Dim cols = v.HorizontalAxis.Sections
            Dim rowSections = v.VerticalAxis.Sections
            Dim headCols = rows(0).Length - cols.Count * nf
            Dim headRows = rows.Count - rowSections.Count
            rowHeight = CInt(Math.Max(Font.GetHeight(g), FactsHeading.Font.GetHeight(g))) + 6
            Dim fontOf = Function(r As Integer, c As Integer) As Font
                             If r = headRows - 1 AndAlso c >= headCols Then Return FactsHeading.Font
                             If r >= headRows AndAlso rowSections(r - headRows).IsTotal Then Return boldFont
                             If c >= headCols AndAlso cols((c - headCols) \ nf).IsTotal Then Return boldFont
                             Return Font
                         End Function
            Dim lefts(rows(0).Length) As Integer
            lefts(0) = 4
            For c = 0 To rows(0).Length - 1
                Dim w = 40
                For r = 0 To rows.Count - 1
                    w = Math.Max(w, CInt(g.MeasureString(rows(r)(c), fontOf(r, c)).Width) + 24)
                Next
                lefts(c + 1) = lefts(c) + w
            Next

            ' The dim titles of the rows, then those of the columns over the data part.
            Dim rowDims = v.VerticalAxis.Dims
            Dim colDims = v.HorizontalAxis.Dims
            Dim titlesTop = y
            Dim colTitlesLeft = lefts(headCols)
            If rowDims.Count + colDims.Count > 0 Then
                x = 4
                For Each d In rowDims
                    x = AddDimTitle(g, d, x, y, titleH)
                Next
                x = Math.Max(If(rowDims.Count > 0, x + 12, 4), lefts(headCols))
                colTitlesLeft = x
                For Each d In colDims
                    x = AddDimTitle(g, d, x, y, titleH)
                Next
                y += titleH + 6
            End If

            Dim headBack = If(DimValueStyle.BackColor.IsEmpty, ControlPaint.LightLight(DimLevelGradient), DimValueStyle.BackColor)
            For r = 0 To rows.Count - 1
                Dim top = y + r * rowHeight
                Dim c = 0
                While c < rows(r).Length
                    Dim text = rows(r)(c)
                    Dim span = If(r < headRows - 1 AndAlso c >= headCols AndAlso nf > 1, nf, 1)
                    Dim rect As New Rectangle(lefts(c), top, lefts(c + span) - lefts(c), rowHeight)
                    If r < headRows AndAlso c >= headCols Then
                        Dim j = c - headCols
                        If r = headRows - 1 Then
                            Add("fact", facts(j Mod nf).Name, rect, text, fontOf(r, c), headBack, StringAlignment.Center, 1).Fact = facts(j Mod nf)
                        Else
                            AddValue(cols(j \ nf), r, v.HorizontalAxis.TreeMode, rect, text, fontOf(r, c), headBack, StringAlignment.Center)
                        End If
                    ElseIf c < headCols Then
                        If r < headRows Then
                            Add("", "", rect, text, fontOf(r, c), headBack, StringAlignment.Near, 1)
                        Else
                            AddValue(rowSections(r - headRows), c, v.VerticalAxis.TreeMode, rect, text, fontOf(r, c), headBack, StringAlignment.Near)
                        End If
                    Else
                        Dim j = c - headCols
                        Dim fact = facts(j Mod nf)
                        Dim b = Add("cell", (j \ nf) & "," & (r - headRows) & "," & fact.Name, rect, text, fontOf(r, c), Color.Empty, StringAlignment.Far, 1)
                        b.Col = j \ nf
                        b.Row = r - headRows
                        b.Fact = fact
                        If fact.Stylesheet IsNot Nothing AndAlso fact.Stylesheet.Rules.Count > 0 Then
                            Dim result = v.Cell(b.Col, b.Row).GetValue(fact)
                            If result.IsValid Then b.Back = fact.Stylesheet.BackColorFor(result.Value)
                        End If
                    End If
                    c += span
                End While
            Next
            bar.Rect.Width = Math.Max(width, lefts(lefts.Length - 1) + 4)

            ' Drop zones: the outside bar; the row dims' titles, the row dims' captions and the row
            ' headers; the column dims' titles and the column header rows.
            Dim captionsTop = y + (headRows - 1) * rowHeight
            dropZones.Add(Tuple.Create(bar.Rect, DimAxis.Outside))
            dropZones.Add(Tuple.Create(Rectangle.FromLTRB(0, titlesTop, colTitlesLeft, y), DimAxis.Vertical))
            dropZones.Add(Tuple.Create(Rectangle.FromLTRB(0, captionsTop, lefts(headCols), y + rows.Count * rowHeight), DimAxis.Vertical))
            dropZones.Add(Tuple.Create(Rectangle.FromLTRB(colTitlesLeft, titlesTop, bar.Rect.Right, y), DimAxis.Horizontal))
            dropZones.Add(Tuple.Create(Rectangle.FromLTRB(lefts(headCols), y, bar.Rect.Right, captionsTop + rowHeight), DimAxis.Horizontal))
        End Sub

        ''' <summary>Header lines in Header.Font, Header.Height tall or more.</summary>
        Private Function AddHeader(ByVal g As Graphics, ByVal y As Integer, ByVal width As Integer) As Integer
            Dim lines = If(Header.Text, New String() {})
            Dim lineH = CInt(Header.Font.GetHeight(g)) + 2
            For i = 0 To lines.Length - 1
                Add("", "", New Rectangle(4, y + 2 + i * lineH, Math.Max(width - 8, 1), lineH), lines(i), Header.Font, Color.Empty, StringAlignment.Near, 0)
            Next
            Return y + Math.Max(Header.Height, lines.Length * lineH + 4)
        End Function

        ''' <summary>A dim's title button, coloured when the dim has hidden values or a fact filter.</summary>
        Private Function AddDimTitle(ByVal g As Graphics, ByVal d As ViewDim, ByVal x As Integer, ByVal y As Integer, ByVal h As Integer) As Integer
            Dim hidden As HashSet(Of String) = Nothing
            Dim style = DimTitleStyle
            If View.Slice IsNot Nothing AndAlso View.Slice.DimensionsFilter.Hidden.TryGetValue(d.Name, hidden) AndAlso hidden.Count > 0 Then
                style = DimTitleFilteredStyle
            ElseIf View.FactFilters.ContainsKey(d.Name) Then
                style = DimTitleFilteredFactStyle
            End If
            Dim w = CInt(g.MeasureString(d.Caption, style.Font).Width) + 16
            Dim back = If(style.BackColor.IsEmpty, SystemColors.Control, style.BackColor)
            Add("dimtitle", d.Name, New Rectangle(x, y, w, h), d.Caption, style.Font, back, StringAlignment.Center, 2).Dim = d
            Return x + w + 4
        End Function

        ''' <summary>
        ''' A header cell of a section: a dim value at its level, the totals word (level -1, no dim
        ''' value), or a blank cell the mouse ignores.
        ''' </summary>
        Private Sub AddValue(ByVal s As ViewAxisSection, ByVal level As Integer, ByVal tree As Boolean, ByVal rect As Rectangle, ByVal text As String, ByVal font As Font, ByVal back As Color, ByVal align As StringAlignment)
            If tree Then level = s.CurrentWidth - 1
            If s.IsTotal AndAlso (tree OrElse level >= s.CurrentWidth) Then level = -1
            Dim b = Add(If(String.IsNullOrEmpty(text), "", "value"), text, rect, text, font, back, align, 1)
            b.Section = s
            b.Level = level
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            If e.ClipRectangle.Contains(ClientRectangle) Then paintedAt = OlapState.Version
            ClampScroll()
            Dim g = e.Graphics
            g.TranslateTransform(-scrollPos.X, -scrollPos.Y)
            Using lines As New Pen(DataGridColor), ink As New SolidBrush(ForeColor),
                  fmt As New StringFormat With {.LineAlignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoWrap, .Trimming = StringTrimming.EllipsisCharacter}
                For Each b In Boxes
                    If Not b.Back.IsEmpty Then
                        Using fill As New SolidBrush(b.Back)
                            g.FillRectangle(fill, b.Rect)
                        End Using
                    End If
                    If b.Look = 1 Then g.DrawRectangle(lines, b.Rect)
                    If b.Look = 2 Then ControlPaint.DrawBorder3D(g, b.Rect, Border3DStyle.Raised)
                    If Not String.IsNullOrEmpty(b.Text) Then
                        fmt.Alignment = b.Align
                        g.DrawString(b.Text, b.Font, ink, New RectangleF(b.Rect.X + 4, b.Rect.Y, b.Rect.Width - 10, b.Rect.Height), fmt)
                    End If
                Next
            End Using
            g.ResetTransform()
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Private Sub ClampScroll()
            scrollPos = New Point(Math.Max(0, Math.Min(scrollPos.X, contentSize.Width - ClientSize.Width)),
                                  Math.Max(0, Math.Min(scrollPos.Y, contentSize.Height - ClientSize.Height)))
        End Sub

        ''' <summary>A point of the control in content coordinates of the current layout.</summary>
        Private Function ContentPoint(ByVal p As Point) As Point
            EnsureLayout()
            Return New Point(p.X + scrollPos.X, p.Y + scrollPos.Y)
        End Function

        ''' <summary>The box under a point of the control that the mouse acts on, or Nothing.</summary>
        Private Function HitTest(ByVal p As Point) As GridBox
            Dim q = ContentPoint(p)
            Return Boxes.LastOrDefault(Function(b) b.Kind <> "" AndAlso b.Rect.Contains(q))
        End Function

        ''' <summary>The axis of the drop zone under a point of the control, or Nothing.</summary>
        Private Function DropAxis(ByVal p As Point) As DimAxis?
            Dim q = ContentPoint(p)
            Dim zone = dropZones.FirstOrDefault(Function(z) z.Item1.Contains(q))
            Return If(zone Is Nothing, CType(Nothing, DimAxis?), zone.Item2)
        End Function

        ''' <summary>
        ''' A click on a data cell makes it the current cell before MouseDown is raised; a left press
        ''' on a dim title starts what its release decides (OnMouseUp).
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            lastMouse = e.Location
            If CanFocus Then Focus()
            Dim hit = HitTest(e.Location)
            If hit IsNot Nothing AndAlso hit.Kind = "cell" Then
                CurrentCell.Col = hit.Col
                CurrentCell.Row = hit.Row
                CurrentCell.Fact = hit.Fact
            End If
            MyBase.OnMouseDown(e)
            If hit IsNot Nothing AndAlso hit.Kind = "dimtitle" AndAlso e.Button = MouseButtons.Left AndAlso e.Clicks < 2 Then pressed = hit
            Invalidate()
        End Sub

        ''' <summary>
        ''' The release of a pressed dim title: on that title, a click (BeforeOpenFilter, then, still
        ''' allowed, the dim's filter); over a drop zone of another axis, the dim moves there if the
        ''' grid's locks allow it; anywhere else, nothing.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim start = pressed
            pressed = Nothing
            If start Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
            Dim hit = HitTest(e.Location)
            If hit IsNot Nothing AndAlso hit.Kind = "dimtitle" AndAlso hit.Dim Is start.Dim Then
                Dim args As New DimHandleEventArgs(start.Dim)
                RaiseEvent BeforeOpenFilter(Me, args)
                If args.AllowDefaultHandling AndAlso DimFilter.AllowFilter Then OpenFilter(start.Dim)
                Return
            End If
            Dim target = DropAxis(e.Location)
            Dim from = start.Dim.Axis
            If Not target.HasValue OrElse target.Value = from Then Return
            If from = DimAxis.Outside OrElse target.Value = DimAxis.Outside Then
                If Not AllowDimOutside Then Return
            ElseIf Not AllowPivot Then
                Return
            End If
            If target.Value = DimAxis.Vertical AndAlso Not AllowDimVertical Then Return
            If target.Value = DimAxis.Horizontal AndAlso Not AllowDimHorizontal Then Return
            start.Dim.Axis = target.Value
            Invalidate()
        End Sub

        ''' <summary>Decided by where the last mouse button went down.</summary>
        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            Dim hit = HitTest(lastMouse)
            Select Case If(hit Is Nothing, "", hit.Kind)
                Case "value" : RaiseEvent DimValueDoubleClick(Me, New DimValueClickEventArgs(hit.Section, hit.Level))
                Case "fact" : RaiseEvent FactHeadingDoubleClick(Me, New FactHeadingClickEventArgs(hit.Fact))
                Case "dimtitle" : RaiseEvent DimTitleDoubleClick(Me, New DimTitleClickEventArgs(hit.Dim))
                Case Else : MyBase.OnDoubleClick(e)
            End Select
            Invalidate()
        End Sub

        ''' <summary>The wheel scrolls the table down and up, with Shift left and right.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            Dim move = -(e.Delta \ 120) * 3 * rowHeight
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then scrollPos.X += move Else scrollPos.Y += move
            ClampScroll()
            Invalidate()
            MyBase.OnMouseWheel(e)
        End Sub

        ''' <summary>A modal checked list of the dim's values (checked: shown); OK replaces the dim's filter.</summary>
        Private Sub OpenFilter(ByVal d As ViewDim)
            Dim cubeDim = If(View.Cube Is Nothing, Nothing, View.Cube.Dims.Find(d.Name))
            If cubeDim Is Nothing OrElse View.Slice Is Nothing Then Return
            Dim filter = View.Slice.DimensionsFilter
            Using form As New Form With {.Text = d.Caption, .ClientSize = New Size(260, 320), .StartPosition = FormStartPosition.CenterScreen,
                                         .ShowInTaskbar = False, .MinimizeBox = False, .MaximizeBox = False}
                Dim list As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
                For Each value In cubeDim.Values
                    list.Items.Add(value, Not filter.IsHidden(cubeDim.Name, value))
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
                Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
                buttons.Controls.AddRange(New Control() {cancel, ok})
                form.Controls.Add(list)
                form.Controls.Add(buttons)
                form.AcceptButton = ok
                form.CancelButton = cancel
                If form.ShowDialog() <> DialogResult.OK Then Return
                For i = 0 To list.Items.Count - 1
                    filter.FilterValue(cubeDim, CStr(list.Items(i)), Not list.GetItemChecked(i))
                Next
                filter.Filter(cubeDim, FilterOperation.Replace)
                filter.Apply()
            End Using
            Invalidate()
        End Sub

        ' Any change to the cube, slice or view bumps OlapState.Version; a timer repaints when the
        ' drawing is older than that, so the grid follows changes made from outside (menus, filters).
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            If staleTimer Is Nothing Then
                staleTimer = New System.Windows.Forms.Timer With {.Interval = 300}
                staleTimer.Start()
            End If
        End Sub

        Private Sub staleTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles staleTimer.Tick
            If paintedAt <> OlapState.Version Then Invalidate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso staleTimer IsNot Nothing Then
                staleTimer.Dispose()
                staleTimer = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
