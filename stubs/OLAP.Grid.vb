' Stand-in for ContourComponents.OLAP (a pivot grid library that no registry serves): the grid
' control's settings, events and the table it shows; OLAP.GridPaint.vb draws it and handles the mouse.

Namespace ContourComponents.OLAP

    Public Enum GridExportFormat
        Html
        Text
        CSVListing
        XLS
    End Enum

    Public Enum GridDrawOption
        [Default]
        DefaultDim_DimChangeButtons_DimensionColumn
    End Enum

    Public Class GridElementStyle
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
        Public Property Font As Font = New Font("Arial", 8)
        Public Property BackColor As Color = Color.Empty
        Public Property Alignment As HorizontalAlignment = HorizontalAlignment.Left
        Public Property UseParentColor As Boolean = True
    End Class

    Public Class GridHeaderFooter
        Public Property Text As String() = New String() {}
        Public Property Visible As Boolean
        Public Property Font As Font = New Font("Arial", 8)
        Public Property Height As Integer = 20
        Public Property AboveTitle As Boolean
        Public Property UseParentColor As Boolean = True
    End Class

    Public Class GridFactsList
        Public Property Font As Font = New Font("Arial", 8)
        Public Property AllowFilter As Boolean = True
    End Class

    Public Class GridDimFilter
        Public Property AllowFilter As Boolean = True
    End Class

    Public Class GridCurrentCell
        Public Property Col As Integer
        Public Property Row As Integer
        Public Property Fact As ViewFact
    End Class

    Public Class RequestEventArgs
        Inherits EventArgs
        Public Property AllowDefaultHandling As Boolean = True
    End Class

    Public Class DimHandleEventArgs
        Inherits RequestEventArgs
        Public ReadOnly Property [Dim] As ViewDim
        Public Sub New(ByVal d As ViewDim)
            [Dim] = d
        End Sub
    End Class

    Public Class DimTitleClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property [Dim] As ViewDim
        Public Sub New(ByVal d As ViewDim)
            [Dim] = d
        End Sub
    End Class

    Public Class DimValueClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Section As ViewAxisSection
        Public ReadOnly Property Level As Integer
        Public Sub New(ByVal section As ViewAxisSection, ByVal level As Integer)
            Me.Section = section
            Me.Level = level
        End Sub
    End Class

    Public Class FactHeadingClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Fact As ViewFact
        Public Sub New(ByVal fact As ViewFact)
            Me.Fact = fact
        End Sub
    End Class

    Public Class GridAreaClickEventArgs
        Inherits EventArgs
    End Class

    Public Class GridCellClickEventArgs
        Inherits EventArgs
    End Class

    Partial Public Class ContourGrid
        Inherits Control

        Private m_view As GridView
        Private m_active As Boolean
        Public ReadOnly Property TitleSettings As New GridElementStyle With {.Visible = False}
        Public ReadOnly Property Header As New GridHeaderFooter
        Public ReadOnly Property Footer As New GridHeaderFooter
        Public ReadOnly Property FactsList As New GridFactsList
        Public ReadOnly Property DimFilter As New GridDimFilter
        Public ReadOnly Property CurrentCell As New GridCurrentCell
        Public Property AllowDimHorizontal As Boolean = True
        Public Property AllowDimOutside As Boolean = True
        Public Property AllowDimVertical As Boolean = True
        Public Property AllowPivot As Boolean = True
        Public Property WordWrap As Boolean
        Public Property TotalsString As String = "Total"

        ' Appearance settings of the designer, used by the drawing.
        Public Property BorderStyle As BorderStyle
        Public Property DataGridColor As Color = Color.Silver
        Public Property DimLevelGradient As Color = Color.LightSteelBlue
        Public Property FocusRectColor As Color = Color.Black
        Public Property OutsideBarBackColor As Color = Color.Gainsboro
        Public Property TreeLineColor As Color = Color.Gray
        Public Property UnusedDataAreaColor As Color = Color.White
        Public Property UnusedTreeAreaColor As Color = Color.White
        Public Property UseThemes As Boolean
        Public Property FlatStyle As FlatStyle
        Public Property DrawOptions As GridDrawOption
        Public ReadOnly Property DimGrandTotalValueStyle As New GridElementStyle
        Public ReadOnly Property DimTitleDraggingStyle As New GridElementStyle
        Public ReadOnly Property DimTitleFilteredFactStyle As New GridElementStyle
        Public ReadOnly Property DimTitleFilteredStyle As New GridElementStyle
        Public ReadOnly Property DimTitleInactiveStyle As New GridElementStyle
        Public ReadOnly Property DimTitleStyle As New GridElementStyle
        Public ReadOnly Property DimTotalValueStyle As New GridElementStyle
        Public ReadOnly Property DimValueStyle As New GridElementStyle
        Public ReadOnly Property FactsHeading As New GridElementStyle

        Public Event BeforeOpenFilter(ByVal sender As Object, ByVal e As DimHandleEventArgs)
        Public Event DimTitleDoubleClick(ByVal sender As Object, ByVal e As DimTitleClickEventArgs)
        Public Event DimValueDoubleClick(ByVal sender As Object, ByVal e As DimValueClickEventArgs)
        Public Event FactHeadingDoubleClick(ByVal sender As Object, ByVal e As FactHeadingClickEventArgs)

        Public Sub New()
            m_view = New GridView With {.Client = Me}
            DoubleBuffered = True
        End Sub

        ' Bounds given while the grid is docked come back when the dock is lifted (an Anchor set),
        ' as WinForms does on Windows; Mono would keep the docked bounds.
        Private givenBounds As Rectangle?
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            If Dock <> DockStyle.None AndAlso specified <> BoundsSpecified.None Then
                Dim r = If(givenBounds, Bounds)
                If (specified And BoundsSpecified.X) <> 0 Then r.X = x
                If (specified And BoundsSpecified.Y) <> 0 Then r.Y = y
                If (specified And BoundsSpecified.Width) <> 0 Then r.Width = width
                If (specified And BoundsSpecified.Height) <> 0 Then r.Height = height
                givenBounds = r
            ElseIf Dock = DockStyle.None AndAlso givenBounds.HasValue Then
                Dim r = givenBounds.Value
                givenBounds = Nothing
                MyBase.SetBoundsCore(r.X, r.Y, r.Width, r.Height, BoundsSpecified.All)
                Return
            End If
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub
        Protected Overrides Sub OnDockChanged(ByVal e As EventArgs)
            MyBase.OnDockChanged(e)
            If Dock = DockStyle.None AndAlso givenBounds.HasValue Then
                Bounds = givenBounds.Value
                givenBounds = Nothing
            End If
        End Sub

        Public ReadOnly Property View As GridView
            Get
                Return m_view
            End Get
        End Property

        ''' <summary>Gives the grid the view it shows (a loaded cube's view).</summary>
        Friend Sub Attach(ByVal view As GridView)
            m_view = view
            view.Client = Me
        End Sub

        ''' <summary>True recomputes the table and repaints it.</summary>
        Public Property Active As Boolean
            Get
                Return m_active
            End Get
            Set(ByVal value As Boolean)
                m_active = value
                If value Then
                    OlapState.Touch()
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>Orders an axis by the current cell's fact along the current cell, highest first.</summary>
        Public Sub SortByFact(ByVal axis As DimAxis, ByVal col As Integer, ByVal row As Integer)
            Dim fact = If(CurrentCell.Fact, View.VisibleFacts.FirstOrDefault())
            If axis = DimAxis.Columns Then
                View.HorizontalAxis.SortOpposite = View.VerticalAxis.Sections(row)
                View.HorizontalAxis.SortFact = fact
            Else
                View.VerticalAxis.SortOpposite = View.HorizontalAxis.Sections(col)
                View.VerticalAxis.SortFact = fact
            End If
            OlapState.Touch()
            Invalidate()
        End Sub

        ''' <summary>The header text of a section at one level: its value, the totals word, or blank.</summary>
        Friend Function SectionText(ByVal s As ViewAxisSection, ByVal level As Integer) As String
            If level < s.CurrentWidth Then Return s.Dims()(level).Display(s.GetValue(level))
            If s.IsTotal AndAlso level = s.CurrentWidth Then Return TotalsString
            Return ""
        End Function

        ''' <summary>
        ''' One header cell for a tree-mode axis: the values that differ from the previous section,
        ''' joined and indented by the level of the first of them.
        ''' </summary>
        Friend Function TreeText(ByVal s As ViewAxisSection, ByVal previous As ViewAxisSection) As String
            Dim depth = s.CurrentWidth
            If s.IsTotal Then Return New String(" "c, 2 * depth) & TotalsString
            Dim first = 0
            While previous IsNot Nothing AndAlso first < depth - 1 AndAlso first < previous.CurrentWidth AndAlso KeyText(previous.GetValue(first)) = KeyText(s.GetValue(first))
                first += 1
            End While
            Return New String(" "c, 2 * first) & String.Join(" / ", Enumerable.Range(first, depth - first).Select(Function(l) SectionText(s, l)))
        End Function

        ''' <summary>
        ''' The grid's table as text: column header rows (one a horizontal level, then the facts'
        ''' captions), then a row a vertical section with its header cells and one cell a column
        ''' section and visible fact.
        ''' </summary>
        Public Function BuildTable() As List(Of String())
            Dim v = View
            Dim rows As New List(Of String())
            Dim facts = v.VisibleFacts
            Dim cols = v.HorizontalAxis.Sections
            Dim rowSections = v.VerticalAxis.Sections
            Dim vDims = v.VerticalAxis.Dims.Take(v.VerticalAxis.CurrentWidth).ToList()
            Dim hw = v.HorizontalAxis.CurrentWidth
            Dim headCols = If(v.VerticalAxis.TreeMode, 1, Math.Max(1, vDims.Count))
            Dim hLevels = If(v.HorizontalAxis.TreeMode, Math.Min(1, hw), hw)
            For level = 0 To hLevels - 1
                Dim line As New List(Of String)
                For i = 0 To headCols - 1
                    line.Add(If(i = 0, v.HorizontalAxis.Dims(level).Caption, ""))
                Next
                For Each c In cols
                    For Each f In facts
                        line.Add(If(v.HorizontalAxis.TreeMode, TreeText(c, Nothing), SectionText(c, level)))
                    Next
                Next
                rows.Add(line.ToArray())
            Next
            Dim captions As New List(Of String)
            For i = 0 To headCols - 1
                captions.Add(If(i < vDims.Count, If(v.VerticalAxis.TreeMode, String.Join(" / ", vDims.Select(Function(d) d.Caption)), vDims(i).Caption), ""))
            Next
            For Each c In cols
                For Each f In facts
                    captions.Add(f.Caption)
                Next
            Next
            rows.Add(captions.ToArray())
            For r = 0 To rowSections.Count - 1
                Dim s = rowSections(r)
                Dim line As New List(Of String)
                For i = 0 To headCols - 1
                    line.Add(If(v.VerticalAxis.TreeMode, TreeText(s, If(r > 0, rowSections(r - 1), Nothing)), SectionText(s, i)))
                Next
                For c = 0 To cols.Count - 1
                    Dim cell = v.Cell(c, r)
                    For Each f In facts
                        line.Add(f.Display(cell.GetValue(f)))
                    Next
                Next
                rows.Add(line.ToArray())
            Next
            Return rows
        End Function

        ''' <summary>One line a data cell: the row and column dims' values, then each fact's value.</summary>
        Friend Function BuildListing() As List(Of String())
            Dim v = View
            Dim facts = v.VisibleFacts
            Dim dims = v.VerticalAxis.Dims.Take(v.VerticalAxis.CurrentWidth).Concat(v.HorizontalAxis.Dims.Take(v.HorizontalAxis.CurrentWidth)).ToList()
            Dim rows As New List(Of String())
            rows.Add(dims.Select(Function(d) d.Caption).Concat(facts.Select(Function(f) f.Caption)).ToArray())
            Dim rowSections = v.VerticalAxis.Sections
            Dim cols = v.HorizontalAxis.Sections
            For r = 0 To rowSections.Count - 1
                For c = 0 To cols.Count - 1
                    Dim cell = v.Cell(c, r)
                    If cell.CellType <> CellType.Data Then Continue For
                    rows.Add(dims.Select(Function(d) d.Display(cell.Datapoint.GetDimValue(d.Name))).Concat(facts.Select(Function(f) f.Display(cell.GetValue(f)))).ToArray())
                Next
            Next
            Return rows
        End Function

        ''' <summary>Writes the grid's table to a file: HTML, aligned text, a CSV listing or .xls.</summary>
        Public Sub Report(ByVal file As String, ByVal title As String, ByVal format As GridExportFormat)
            Dim heading = If(String.IsNullOrEmpty(title), If(TitleSettings.Visible, TitleSettings.Text, ""), title)
            Select Case format
                Case GridExportFormat.Html : StandIns.TableWriter.WriteHtml(file, heading, BuildTable())
                Case GridExportFormat.Text : StandIns.TableWriter.WriteText(file, heading, BuildTable())
                Case GridExportFormat.CSVListing : StandIns.TableWriter.WriteCsv(file, BuildListing(), ";")
                Case GridExportFormat.XLS : StandIns.TableWriter.WriteXls(file, heading, BuildTable())
            End Select
        End Sub
    End Class

End Namespace
