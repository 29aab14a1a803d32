' Builds a DevExpress chart from the OLAP pivot view in le_cube.sg_pivot, so le_cube must be
' assigned before the form loads. On load a title is added, then charge_graphique picks a filling
' routine based on which axes of the pivot view hold dimensions. The cell-based routines clone the
' view with MakeViewClone, walk its cells and add series points: arguments are dimension values,
' values come from the first visible fact, and invalid results are charted as zero. The mon_type
' field selects line, bar, area or pie views; the chart-type menu handlers set it and then call
' charge_graphique again. The section-based routine and ReadAxis read the original view by axis
' sections and label series and points through the Concatenate helpers, while the remaining
' handlers print, export through a save dialog, toggle pie percentages or switch the chart
' appearance.
Imports ContourComponents.OLAP
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Localization
Imports DevExpress.XtraCharts.Printing


Public Class graphique
    ''' <summary>
    ''' Separator placed between labels by ConcatenateStringDimNames, ConcatenateDateDimNames and
    ''' ConcatenateStringDimValues, so the labels Region and Channel become "Region: Channel";
    ''' ConcatenateDateDimValues joins its parts with a plain space instead.
    ''' </summary>
    Public divider As String = ": "
    Public Series2 As New Series
    ''' <summary>
    ''' Chart kind read by every filling routine: "" or "ligne" gives a line, "barre2d" a bar,
    ''' "area" an area, "cam2d" a pie and "cam3d" a 3D pie; the menu handlers set it before
    ''' rebuilding.
    ''' </summary>
    Public mon_type As String = ""
    Public ligne2d As New LineSeriesView
    Public barre2d As New SideBySideBarSeriesLabel
    Private m_cube As sg_cube
    ''' <summary>
    ''' Cube whose sg_pivot grid supplies the view, the title text and fonts; graphique_Load reads
    ''' it, so it has to be set before the form is shown.
    ''' </summary>
    Public Property le_cube() As sg_cube
        Get
            Return Me.m_cube
        End Get
        Set(ByVal value As sg_cube)
            Me.m_cube = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the filling routine from the axes of the pivot view: dimensions on both axes give
    ''' one series per row, only horizontal dimensions give one series over the columns, and only
    ''' vertical dimensions give one series over the rows; with no dimensions on either axis no
    ''' branch runs and the chart keeps its previous content.
    ''' </summary>
    Public Sub charge_graphique()
        Dim depiv As Boolean = False
        If depiv = True Then

            MultiplyDimensionsChart_Section(Me.le_cube.sg_pivot)

        Else
            If Me.le_cube.sg_pivot.View.VerticalAxis.Dims.Count > 0 And Me.le_cube.sg_pivot.View.HorizontalAxis.Dims.Count > 0 Then

                multiplydimensionschart_cell(Me.le_cube.sg_pivot)

            ElseIf Me.le_cube.sg_pivot.View.VerticalAxis.Dims.Count = 0 And Me.le_cube.sg_pivot.View.HorizontalAxis.Dims.Count > 0 Then
                ColumnsChart_Cell(Me.le_cube.sg_pivot)
            ElseIf Me.le_cube.sg_pivot.View.VerticalAxis.Dims.Count > 0 And Me.le_cube.sg_pivot.View.HorizontalAxis.Dims.Count = 0 Then
                RowsChart_Cell(Me.le_cube.sg_pivot)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one series per row of the collapsed clone, named after that row's value of the first
    ''' vertical dimension, and one point per column whose argument is the first horizontal
    ''' dimension's value; rows North and South with columns Q1 and Q2 give two series of two points
    ''' each.
    ''' </summary>
    Public Sub multiplydimensionschart_cell(ByVal le_grid As Object)
        Dim Dimension1 As ViewDim
        Dim Element1 As Double()
        Dim mavue As Object
        Dim mesFacts As ViewFact
        Dim serie1Vis As DevExpress.XtraCharts.Series
        Dim ma_point_op As PiePointOptions
        Dim point3 As SeriesPoint
        Dim monresult2 As CalcResult
        Dim lerow As Long
        Dim mon_titre As ChartTitle
        Dim int_diagram As XYDiagram
        ' The clone is collapsed to the first drill level and has totals switched off, which is
        ' why only Dims(0) of each axis is read below.
        mavue = MakeViewClone(le_grid.View, True)
        Dim axe_lignes As ViewAxis = mavue.VerticalAxis
        Dim axe_colonnes As ViewAxis
        axe_colonnes = mavue.HorizontalAxis

        With mavue
            ' Only the first visible fact is charted; any further facts in the view are ignored.
            mesFacts = .VisibleFacts(0)
            Dimension1 = axe_lignes.Dims(0)

            ' Two slots are allocated, but only Element1(0) is used, as scratch space for the
            ' current point value.
            ReDim Element1(1)

            ' Clearing first makes each rebuild after a menu choice replace the series instead of
            ' appending to them.
            Chartcontrol1.Series.Clear()

            For lerow = 0 To axe_lignes.Length - 1
                With mavue
                    Dim cell_index As ContourComponents.OLAP.ViewCell
                    ' Cell takes the column first and then the row, so this is the row's first
                    ' cell; it supplies the series name and the total check.
                    cell_index = mavue.Cell(0, lerow)

                    ' Rows whose first cell is a row total or grand total produce no series at
                    ' all.
                    If Not cell_index.CellType = ContourComponents.OLAP.CellType.RowTotal And Not cell_index.CellType = ContourComponents.OLAP.CellType.GrandTotal Then

                        ' The series view follows mon_type; the two pie variants also let the user
                        ' rotate and select at run time.
                        If mon_type = "" Or mon_type = "ligne" Then
                            Serie1Vis = New DevExpress.XtraCharts.Series(cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString, ViewType.Line)
                        End If
                        If mon_type = "barre2d" Then Serie1Vis = New DevExpress.XtraCharts.Series(cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString, ViewType.Bar)
                        If mon_type = "cam3d" Then
                            Serie1Vis = New DevExpress.XtraCharts.Series(cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString, ViewType.Pie3D)
                            Chartcontrol1.RuntimeSelection = True
                            Chartcontrol1.RuntimeRotation = True
                        End If
                        If mon_type = "area" Then Serie1Vis = New DevExpress.XtraCharts.Series(cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString, ViewType.Area)
                        If mon_type = "cam2d" Then
                            Serie1Vis = New DevExpress.XtraCharts.Series(cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString, ViewType.Pie)
                            Chartcontrol1.RuntimeSelection = True
                            Chartcontrol1.RuntimeRotation = True
                        End If
                        Chartcontrol1.RuntimeSelection = True
                        Chartcontrol1.Series.Add(Serie1Vis)

                        ' For pies, the series just added shows its argument and raw value rather
                        ' than a percentage; VisuEnToolStripMenuItem_Click toggles this
                        ' afterwards.
                        If mon_type = "cam2d" Or mon_type = "cam3d" Then
                            ma_point_op = Chartcontrol1.Series(Chartcontrol1.Series.Count - 1).PointOptions
                            ma_point_op.PercentOptions.ValueAsPercent = False
                            ma_point_op.PointView = PointView.ArgumentAndValues

                        End If

                        Dim lescol As Long

                        For lescol = 0 To axe_colonnes.Length - 1
                            If Not cell_index.CellType = ContourComponents.OLAP.CellType.RowTotal And Not cell_index.CellType = ContourComponents.OLAP.CellType.GrandTotal Then

                                cell_index = mavue.Cell(lescol, lerow)
                                ' The point argument is this cell's value of the first horizontal
                                ' dimension, converted with ToString.
                                Dim mon_txt3 As String = cell_index.Datapoint.GetDimValue(axe_colonnes.Dims(0).Name).ToString
                                monresult2 = cell_index.GetValue(mesFacts)

                                ' An invalid calculation result, or a value that IsNumeric
                                ' rejects, is plotted as 0 rather than skipped, so every column
                                ' still gets a point.
                                If monresult2.IsValid = True Then
                                    Element1(0) = cell_index.GetValue(mesFacts).Value
                                Else
                                    Element1(0) = 0
                                End If
                                If IsNumeric(Element1(0)) = False Then Element1(0) = 0

                                ' Each point carries a single value, wrapped in the object array
                                ' that SeriesPoint expects.
                                point3 = New SeriesPoint(mon_txt3, New Object() {Element1(0)})
                                Serie1Vis.Points.Add(point3)


                            End If

                        Next

                    End If
                End With
            Next

            ' Pies have no axes, so the fact caption becomes a title instead; because Load adds
            ' one title first, the fewer-than-two check stops repeated rebuilds from stacking
            ' captions: the count goes from 1 to 2 on the first pie build and stays at 2
            ' afterwards.
            If mon_type = "cam2d" Or mon_type = "cam3d" Then
                If Chartcontrol1.Titles.Count < 2 Then
                    mon_titre = New ChartTitle
                    mon_titre.Text = le_cube.sg_pivot.View.Facts(mesFacts.Name).Caption

                    mon_titre.Font = Me.le_cube.sg_pivot.TitleSettings.Font
                    Chartcontrol1.Titles.Add(mon_titre)
                End If
            Else

                ' The other chart kinds use an XY diagram, whose axis titles take the caption of
                ' the first horizontal dimension and of the fact, both read from the original
                ' pivot view and not from the clone.
                int_diagram = CType(Chartcontrol1.Diagram, XYDiagram)


                int_diagram.AxisX.Title.Text = le_cube.sg_pivot.View.HorizontalAxis.Dims(0).Caption
                int_diagram.AxisX.Title.Visible = True
                ' Each rebuild wraps the current label font in a new bold Font; the X labels are
                ' also tilted 20 degrees so that long arguments fit.
                int_diagram.AxisY.Label.Font = New Font(int_diagram.AxisY.Label.Font, System.Drawing.FontStyle.Bold)


                int_diagram.AxisY.Title.Text = le_cube.sg_pivot.View.Facts(mesFacts.Name).Caption

                int_diagram.AxisY.Title.Visible = True
                int_diagram.AxisX.Label.Font = New Font(int_diagram.AxisX.Label.Font, System.Drawing.FontStyle.Bold)


                int_diagram.AxisX.Label.Angle = 20
            End If
        End With
        Chartcontrol1.Show()
    End Sub

    ''' <summary>
    ''' Puts the pivot's configured title in first place, with its text and font, and then fills the
    ''' chart; the pie routines rely on this title being present when they count titles.
    ''' </summary>
    Private Sub graphique_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mon_titre As ChartTitle
        mon_titre = New ChartTitle

        mon_titre.Text = Me.le_cube.sg_pivot.TitleSettings.Text
        mon_titre.Font = Me.le_cube.sg_pivot.TitleSettings.Font


        Chartcontrol1.Titles.Add(mon_titre)
        Call charge_graphique()
    End Sub
    ''' <summary>
    ''' Returns a new ContourView over the same slice as la_view, holding the visible facts,
    ''' optionally collapsed to the first level, without totals or grand totals, and active when the
    ''' source slice is active; full_view is typed Object, so its members are resolved only at run
    ''' time.
    ''' </summary>
    Private Function MakeViewClone(ByVal la_view As ContourView, ByVal collapse As Boolean) As ContourView

        ' Create top-level view object
        Dim full_view As Object = New ContourView(la_view.Slice)

        ' Add fields to view
        Dim fld As ViewFact
        ' Facts are added by name in the source's visible order, each as a new ViewFact built with
        ' True.
        For Each fld In la_view.VisibleFacts
            full_view.Facts.Add(New ViewFact(fld.Name, True))
        Next fld

        ' The following collapses all levels and the final aggregation dimensions
        ' to make the resulting view less complex.  It also specifies that the view
        ' should display active mode, if the source view is in active mode.

        If collapse Then
            ' Collapse horizontal groups beyond first level
            If full_view.HorizontalAxis.Dims.Count > 1 Then
                ' An axis with a single dimension is left as is; only multi-level axes are reset
                ' to drill level 0.
                full_view.HorizontalAxis.DrillDownLevel = 0
            End If

            ' Collapse vertical groups beyond first level
            If full_view.VerticalAxis.Dims.Count > 1 Then
                full_view.VerticalAxis.DrillDownLevel = 0
            End If
        End If

        ' The following excludes the total aggregation dimension from both axes

        full_view.NoTotals = True
        full_view.NoGrandTotals = True

        ' The following restores active mode

        If la_view.Slice.Active Then
            full_view.Active = True
        End If

        ' Return clone
        Return CType(full_view, ContourView)

    End Function
    ''' <summary>
    ''' Charts the original, uncloned view section by section: with dimensions on both axes, each
    ''' non-total vertical section becomes a line series labelled by its concatenated values and
    ''' filled by ReadAxis over the horizontal axis; with only one axis populated, a single series
    ''' named after that axis's dimensions is filled from that axis.
    ''' </summary>
    Public Sub MultiplyDimensionsChart_Section(ByVal le_grid As Object)
        Dim Dimension1, Dimension2 As ViewDim
        Dim Facts0 As Long
        Dim Axis1, Axis2 As ViewAxis
        Dim Serie1 As DevExpress.XtraCharts.Series
        Dim Serie0 As LineSeriesView
        Dim monnum2, rows_total As Long
        Dim Facts1 As ViewFact
        Dim pivot_view As ContourView = CType(le_grid.View, ContourView)


        Serie0 = New LineSeriesView
        With pivot_view
            Axis2 = .VerticalAxis
            Axis1 = .HorizontalAxis

            Facts1 = .VisibleFacts(0)
            Chartcontrol1.Series(0).LegendText = "ma legende"

            If Axis1.Dims.Count > 0 Then
                Dimension1 = Axis1.Dims(0)
            End If
            If Axis2.Dims.Count > 0 Then
                Dimension2 = Axis2.Dims(0)
            End If


            ' Section counts drop by one when the first dimension of the axis shows totals; four
            ' vertical sections with totals give loop indices 0 to 2.
            rows_total = Axis2.Sections.Count
            Facts0 = Axis1.Sections.Count

            ' The empty Then branch leaves the count unchanged when the axis has no dimension or
            ' its first dimension hides totals.
            If Dimension2 Is Nothing OrElse Dimension2.NoTotals Then
            Else
                rows_total = rows_total - 1
            End If

            If Dimension1 Is Nothing OrElse Dimension1.NoTotals Then
            Else
                Facts0 = Facts0 - 1
            End If

            Chartcontrol1.Series.Clear()

            If Axis2.Dims.Count > 0 And Axis1.Dims.Count > 0 Then
                For monnum2 = 0 To rows_total - 1
                    ' Sections that show a total are skipped as well, so a series is built only
                    ' from detail sections.
                    If Not Axis2.Sections(CInt(monnum2)).DoesShowTotal() Then
                        Dim mon_titre As String = ConcatenateDimValues(Axis2.Sections(CInt(monnum2)))

                        Serie1 = New DevExpress.XtraCharts.Series(mon_titre, ViewType.Line)
                        Chartcontrol1.Series.Add(Serie1)
                        MsgBox(mon_titre)
                        ' monnum2 is passed as Opposite, fixing the row that ReadAxis reads while
                        ' it walks the horizontal sections.
                        ReadAxis(Axis1, Facts1, monnum2, Serie1)
                    End If
                Next
            ElseIf Axis2.Dims.Count > 0 Then
                Dim mon_txt As String
                Dim Serie3 As DevExpress.XtraCharts.Series
                mon_txt = ConcatenateDimNames(Axis2)
                Serie3 = New DevExpress.XtraCharts.Series(mon_txt, ViewType.Line)
                Chartcontrol1.Series.Add(Serie3)
                ReadAxis(Axis2, Facts1, 0, Serie3)
                MsgBox(mon_txt)
            ElseIf Axis1.Dims.Count > 0 Then

                Dim mon_txt As String
                Dim Serie3 As DevExpress.XtraCharts.Series
                mon_txt = ConcatenateDimNames(Axis1)
                Serie3 = New DevExpress.XtraCharts.Series(mon_txt, ViewType.Line)
                MsgBox(mon_txt)
                Chartcontrol1.Series.Add(Serie3)
                ReadAxis(Axis1, Facts1, 0, Serie3)
            End If

            ' Later series created from the template take a plain line view.
            Chartcontrol1.SeriesTemplate.View = Serie0
            Chartcontrol1.Show()
        End With
    End Sub
    ''' <summary>
    ''' Builds a single series over the rows of the collapsed clone: each point's argument is the
    ''' row's value of the first vertical dimension, formatted as a short date for date fields, and
    ''' its value is the first visible fact.
    ''' </summary>
    Public Sub RowsChart_Cell(ByVal le_grid As Object)
        Dim myview As ContourView
        Dim Dimension1 As ViewDim
        Dim Facts1 As ViewFact
        Dim Rows As DevExpress.XtraCharts.Series
        Dim Element1 As Double()
        Dim lesRows2 As Long
        Dim myrow As Integer
        Dim mon_axis As ViewAxis
        myview = MakeViewClone(le_grid.View, True)

        mon_axis = myview.VerticalAxis

        Facts1 = myview.VisibleFacts(0)

        Dimension1 = mon_axis.Dims(0)


        ReDim Element1(1)

        ' One row is dropped only when neither the view nor the dimension suppresses totals;
        ' MakeViewClone sets NoTotals on the clone, so normally the full length is kept.
        myrow = mon_axis.Length
        If Not myview.NoTotals And Not Dimension1.NoTotals Then
            myrow = myrow - 1
        End If


        Chartcontrol1.Series.Clear()
        If mon_type = "" Or mon_type = "ligne" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Line)
        If mon_type = "barre2d" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Bar)
        If mon_type = "cam3d" Then
            Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Pie3D)
            Chartcontrol1.RuntimeRotation = True
            Chartcontrol1.RuntimeSelection = True
        End If
        If mon_type = "area" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Area)
        If mon_type = "cam2d" Then
            Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Pie)
            Chartcontrol1.RuntimeRotation = True
            Chartcontrol1.RuntimeSelection = True
        End If
        ' After Clear this is the only series, which is why points are later added through
        ' Series(0).
        Chartcontrol1.Series.Add(Rows)
        If mon_type = "cam2d" Or mon_type = "cam3d" Then
            Dim ma_point_op As PiePointOptions
            ma_point_op = Chartcontrol1.Series(Chartcontrol1.Series.Count - 1).PointOptions
            ma_point_op.PercentOptions.ValueAsPercent = False
            ma_point_op.PointView = PointView.ArgumentAndValues

        End If
        Chartcontrol1.RuntimeSelection = True
        Dim mon_txt As String = ""
        For lesRows2 = 0 To myrow - 1

            With myview
                Dim cell_index As ViewCell
                ' Column 0 of each row supplies both the dimension value and the fact value.
                cell_index = .Cell(0, CInt(lesRows2))
                Dim mondata As DevExpress.XtraCharts.SeriesPoint
                If Not cell_index.CellType = ContourComponents.OLAP.CellType.RowTotal And Not cell_index.CellType = ContourComponents.OLAP.CellType.GrandTotal Then
                    ' Date and date-time dimensions are shown as short dates so that arguments do
                    ' not carry a time part; other types use ToString.
                    If Dimension1.FieldType = CubeFieldType.Date Or Dimension1.FieldType = CubeFieldType.DateAndTime Then
                        mon_txt = cell_index.Datapoint.GetDimValue(Dimension1.Name).ToShortDateString
                    Else
                        mon_txt = cell_index.Datapoint.GetDimValue(Dimension1.Name).ToString
                    End If

                    Dim monresult2 As CalcResult
                    monresult2 = cell_index.GetValue(Facts1)

                    ' Invalid results become 0, so each non-total row still produces a point.
                    If monresult2.IsValid = True Then
                        Element1(0) = cell_index.GetValue(Facts1).Value
                    Else
                        Element1(0) = 0
                    End If

                    mondata = New DevExpress.XtraCharts.SeriesPoint(mon_txt, New Object() {Element1(0)})
                    Chartcontrol1.Series(0).Points.Add(mondata)
                End If


            End With
        Next
        ' Same title and axis handling as in multiplydimensionschart_cell, except that the X title
        ' comes from the clone's own dimension caption.
        If mon_type = "cam2d" Or mon_type = "cam3d" Then
            If Chartcontrol1.Titles.Count < 2 Then
                Dim mon_titre As ChartTitle
                mon_titre = New ChartTitle
                mon_titre.Text = Me.le_cube.sg_pivot.View.Facts(Facts1.Name).Caption

                mon_titre.Font = Me.le_cube.sg_pivot.TitleSettings.Font
                Chartcontrol1.Titles.Add(mon_titre)
            End If
        Else

            Dim int_diagram As XYDiagram
            int_diagram = CType(Chartcontrol1.Diagram, XYDiagram)

            int_diagram.AxisX.Title.Text = Dimension1.Caption
            int_diagram.AxisX.Title.Visible = True

            int_diagram.AxisY.Title.Text = Me.le_cube.sg_pivot.View.Facts(Facts1.Name).Caption
            int_diagram.AxisY.Title.Visible = True

            int_diagram.AxisX.Label.Angle = 20
        End If
        Chartcontrol1.Show()
    End Sub
    ''' <summary>
    ''' Mirror of RowsChart_Cell for the horizontal axis: one series with a point per column of the
    ''' clone, read from Cell(column, 0), labelled by the first horizontal dimension and valued by
    ''' the first visible fact.
    ''' </summary>
    Public Sub ColumnsChart_Cell(ByVal le_grid As Object)
        Dim myview As ContourView
        Dim Dimension1 As ViewDim
        Dim Element1 As Double()
        Dim Facts1 As ViewFact
        Dim Rows As DevExpress.XtraCharts.Series
        Dim Value2 As CalcResult
        Dim mesCols As Integer
        Dim lecol_dim1 As Long
        Dim mon_axis As ViewAxis
        myview = MakeViewClone(le_grid.View, True)

        mon_axis = myview.HorizontalAxis


        Facts1 = myview.VisibleFacts(0)

        Dimension1 = mon_axis.Dims(0)

        ReDim Element1(1)


        ' As for rows, a column is dropped only when neither the view nor the dimension suppresses
        ' totals.
        mesCols = mon_axis.Length
        If Not myview.NoTotals And Not Dimension1.NoTotals Then
            mesCols = mesCols - 1
        End If


        Chartcontrol1.Series.Clear()
        Dim mon_txt As String = ""
        If mon_type = "" Or mon_type = "ligne" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Line)
        If mon_type = "barre2d" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Bar)
        If mon_type = "cam3d" Then
            Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Pie3D)
            Chartcontrol1.RuntimeRotation = True
            Chartcontrol1.RuntimeSelection = True
        End If
        If mon_type = "area" Then Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Area)
        If mon_type = "cam2d" Then
            Rows = New DevExpress.XtraCharts.Series(Dimension1.Caption, ViewType.Pie)
            Chartcontrol1.RuntimeRotation = True
            Chartcontrol1.RuntimeSelection = True
        End If
        Chartcontrol1.RuntimeSelection = True
        Chartcontrol1.Series.Add(Rows)
        If mon_type = "cam2d" Or mon_type = "cam3d" Then
            Dim ma_point_op As PiePointOptions
            ma_point_op = Chartcontrol1.Series(Chartcontrol1.Series.Count - 1).PointOptions
            ma_point_op.PercentOptions.ValueAsPercent = False
            ma_point_op.PointView = PointView.ArgumentAndValues

        End If
        For lecol_dim1 = 0 To mesCols - 1

            With myview
                Dim mondata As DevExpress.XtraCharts.SeriesPoint
                Dim cell_index2 As ViewCell
                cell_index2 = .Cell(lecol_dim1, 0)
                ' The check tests the total type of the cell being read, so total columns add no
                ' point.
                If Not cell_index2.CellType = ContourComponents.OLAP.CellType.RowTotal And Not cell_index2.CellType = ContourComponents.OLAP.CellType.GrandTotal Then

                    If Dimension1.FieldType = CubeFieldType.Date Or Dimension1.FieldType = CubeFieldType.DateAndTime Then
                        mon_txt = cell_index2.Datapoint.GetDimValue(Dimension1.Name).ToShortDateString
                    Else
                        mon_txt = cell_index2.Datapoint.GetDimValue(Dimension1.Name).ToString
                    End If

                    Value2 = cell_index2.GetValue(Facts1)

                    If Value2.IsValid = True Then
                        Element1(0) = cell_index2.GetValue(Facts1).Value
                    Else
                        Element1(0) = 0
                    End If
                    mondata = New DevExpress.XtraCharts.SeriesPoint(mon_txt, New Object() {Element1(0)})

                    Chartcontrol1.Series(0).Points.Add(mondata)
                End If

            End With
        Next

        ' Pies get the fact caption as a second title; other kinds get axis titles and 20-degree
        ' argument labels.
        If mon_type = "cam2d" Or mon_type = "cam3d" Then
            If Chartcontrol1.Titles.Count < 2 Then
                Dim mon_titre As ChartTitle
                mon_titre = New ChartTitle
                mon_titre.Text = Me.le_cube.sg_pivot.View.Facts(Facts1.Name).Caption

                mon_titre.Font = Me.le_cube.sg_pivot.TitleSettings.Font
                Chartcontrol1.Titles.Add(mon_titre)
            End If
        Else
            Dim int_diagram As XYDiagram
            int_diagram = CType(Chartcontrol1.Diagram, XYDiagram)

            int_diagram.AxisX.Title.Text = Dimension1.Caption
            int_diagram.AxisX.Title.Visible = True

            int_diagram.AxisY.Title.Text = Me.le_cube.sg_pivot.View.Facts(Facts1.Name).Caption
            int_diagram.AxisY.Title.Visible = True
            int_diagram.AxisX.Label.Angle = 20

        End If
        Chartcontrol1.Show()

    End Sub

    ''' <summary>
    ''' Appends one point to la_serie1 for each non-total section of Axis, labelled with the
    ''' section's concatenated dimension values; Opposite is the fixed index on the other axis of
    ''' the same view.
    ''' </summary>
    Public Sub ReadAxis(ByVal Axis As ViewAxis, ByVal Fact As ViewFact, ByVal Opposite As Long, ByVal la_serie1 As DevExpress.XtraCharts.Series)
        Dim la_colonne As Long
        Dim Dimension As ViewDim
        Dim i, la_ligne, Elements As Long

        If Axis.Dims.Count > 0 Then
            Dimension = Axis.Dims(0)
        End If


        ' The count drops by one when the first dimension shows totals, matching the section loop
        ' in MultiplyDimensionsChart_Section.
        Elements = Axis.Sections.Count

        Dim Element3(1) As Double


        If Dimension Is Nothing OrElse Dimension.NoTotals Then
        Else
            Elements = Elements - 1
        End If

        For i = 0 To Elements - 1
            If Not Axis.Sections(CInt(i)).DoesShowTotal() Then


                Dim mon_txt As String

                mon_txt = ConcatenateDimValues(Axis.Sections(CInt(i)))

                ' For the horizontal axis the cell read is Cell(i, Opposite); for the vertical
                ' axis it is Cell(Opposite, i).
                If Axis Is Axis.View.HorizontalAxis Then
                    la_colonne = i
                Else
                    la_colonne = Opposite
                End If
                If Axis Is Axis.View.HorizontalAxis Then
                    la_ligne = Opposite
                Else
                    la_ligne = i
                End If
                Dim my_result As CalcResult
                ' The fact value is read through the cell's Datapoint; an invalid result is stored
                ' as 0 so that the point is still added.
                my_result = Axis.View.Cell(CInt(la_colonne), CInt(la_ligne)).Datapoint.GetFactValue(Fact)
                If my_result.IsValid = True Then
                    Element3(0) = Axis.View.Cell(CInt(la_colonne), CInt(la_ligne)).Datapoint.GetFactValue(Fact).Value
                Else
                    Element3(0) = 0
                End If
                Dim mondata3 As DevExpress.XtraCharts.SeriesPoint
                mondata3 = New DevExpress.XtraCharts.SeriesPoint(mon_txt, New Object() {Element3(0)})
                la_serie1.Points.Add(mondata3)

            End If
        Next


    End Sub
    ''' <summary>
    ''' Labels a whole axis from its dimension names: an empty string when the current width is 0,
    ''' otherwise the date or string variant, chosen by applying IsDate to the last dimension within
    ''' the current width.
    ''' </summary>
    Function ConcatenateDimNames(ByVal axis As ViewAxis)
        If axis.CurrentWidth = 0 Then Return ""
        If IsDate(axis.Dims(axis.CurrentWidth - 1)) Then Return ConcatenateDateDimNames(axis)
        Return ConcatenateStringDimNames(axis)

    End Function
    ''' <summary>
    ''' Joins the DisplayLabel of the first CurrentWidth dimensions with divider, so the labels
    ''' Region, Channel and Product give "Region: Channel: Product".
    ''' </summary>
    Function ConcatenateStringDimNames(ByVal axis As ViewAxis)
        Dim result As String
        Dim i As Long

        result = ""

        For i = 0 To axis.CurrentWidth - 1

            If i > 0 Then
                result = result + Me.divider + axis.Dims(i).DisplayLabel
            Else
                result += axis.Dims(i).DisplayLabel

            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Scans the dimensions and records the label of each Year, Quarter, Month or IntervalEndDate
    ''' dimension; the modifier of the last dimension then decides the output, giving "Month: Year"
    ''' for a month, "Quarter: Year" for a quarter, or the interval label.
    ''' </summary>
    Function ConcatenateDateDimNames(ByVal axis As ViewAxis)
        Dim dim_1 As CubeDim
        Dim Dimension As ViewDim
        Dim sub_dim As String = ""
        Dim i As Long
        Dim result, year1, quarter, month1 As String

        result = ""
        year1 = ""
        month1 = ""
        quarter = ""

        For i = 0 To axis.CurrentWidth - 1

            Dimension = axis.Dims(i)
            dim_1 = Dimension.SliceDim.CubeDim
            sub_dim = Dimension.DisplayLabel

            If dim_1.Modifier = DimModifier.Year Then
                year1 = sub_dim
            ElseIf dim_1.Modifier = DimModifier.Quarter Then
                quarter = sub_dim
            ElseIf dim_1.Modifier = DimModifier.Month Then
                month1 = sub_dim
            ElseIf dim_1.Modifier = DimModifier.IntervalEndDate Then
                result = sub_dim
            End If
        Next
        ' When the last dimension matches none of these cases, or its slot stayed empty, sub_dim
        ' still holds that dimension's own label and is returned unchanged.
        If Not dim_1 Is Nothing And Not month1 = "" And dim_1.Modifier = DimModifier.Month Then
            sub_dim = month1 + divider + year1
        ElseIf Not dim_1 Is Nothing And Not quarter = "" And dim_1.Modifier = DimModifier.Quarter Then
            sub_dim = quarter + divider + year1
        ElseIf Not dim_1 Is Nothing And dim_1.Modifier = DimModifier.IntervalEndDate Then
            sub_dim = result
        End If
        Return sub_dim
    End Function

    ''' <summary>
    ''' Labels one axis section from its dimension values, with the same width check and date or
    ''' string dispatch as ConcatenateDimNames.
    ''' </summary>
    Function ConcatenateDimValues(ByVal section As ViewAxisSection)

        If section.CurrentWidth = 0 Then Return ""
        If IsDate(section.Axis.Dims(section.CurrentWidth - 1)) Then Return ConcatenateDateDimValues(section)
        Return ConcatenateStringDimValues(section)
    End Function
    ''' <summary>
    ''' Joins the section's values for the first CurrentWidth dimensions with divider: values North
    ''' and Retail give "North: Retail", and a single dimension yields its bare value.
    ''' </summary>
    Function ConcatenateStringDimValues(ByVal section As ViewAxisSection)
        Dim Mon_Strg, result As String
        Dim i As Long

        result = ""

        For i = 0 To section.CurrentWidth - 1

            Mon_Strg = section.Datapoint.GetDimValue(section.Axis.Dims(i).Name).ToString

            If section.CurrentWidth > 1 Then

                If i > 0 Then
                    result = result + Me.divider + Mon_Strg
                Else
                    result = Mon_strg

                End If

            Else
                result = Mon_strg

            End If
        Next

        Return result
    End Function
    ''' <summary>
    ''' Builds a date-style label from the section's values: a month value is turned into a name
    ''' through MonthName, and the last dimension's modifier picks the format, month name plus a
    ''' space plus year, or "Q" plus quarter plus a space plus year; for example quarter value 3
    ''' gives "Q3 " followed by the year value.
    ''' </summary>
    Function ConcatenateDateDimValues(ByVal section As ViewAxisSection)
        Dim ViewDimens As CubeDim
        Dim sub_value As String
        Dim Dimension As ViewDim
        Dim year1, quarter, month1 As String
        Dim i As Long

        sub_value = ""
        year1 = ""
        month1 = ""
        quarter = ""

        For i = 0 To section.CurrentWidth - 1

            Dimension = section.Axis.Dims(i)
            ViewDimens = Dimension.SliceDim.CubeDim

            If Dimension.CubeDim.FieldType = CubeFieldType.Date Or Dimension.CubeDim.FieldType = CubeFieldType.DateAndTime Then
                sub_value = section.Datapoint.GetDimValue(Dimension.Name).ToShortDateString
            Else
                sub_value = section.Datapoint.GetDimValue(Dimension.Name).ToString
            End If

            If ViewDimens.Modifier = DimModifier.Year Then
                year1 = sub_value
            ElseIf ViewDimens.Modifier = DimModifier.Quarter Then
                quarter = sub_value
            ElseIf ViewDimens.Modifier = DimModifier.Month Then
                ' Convert.ToInt16 needs a numeric month value; month 3 becomes the month name of
                ' the current culture.
                month1 = MonthName(Convert.ToInt16(sub_value))
            End If

        Next

        ' For any other last modifier, sub_value is the formatted value of the last dimension read
        ' in the loop.
        If Not ViewDimens Is Nothing And Not month1 = "" And ViewDimens.Modifier = DimModifier.Month Then
            sub_value = month1 & " " & year1
        ElseIf Not ViewDimens Is Nothing And Not quarter = "" And ViewDimens.Modifier = DimModifier.Quarter Then
            sub_value = "Q" & quarter & " " & year1
        End If
        Return sub_value
    End Function
    ''' <summary>
    ''' Passes the number to DateAndTime.MonthName, which raises ArgumentException for values
    ''' outside 1 to 13.
    ''' </summary>
    Function MonthName(ByVal number As Long)
        Return DateAndTime.MonthName(CInt(number))
    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call charge_graphique()
    End Sub
#Region "Print_Export"

    ' Print the chart.
    Private Sub ImpressionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImpressionToolStripMenuItem.Click
        ' PrintSizeMode.None prints the chart at its current size, without stretching or zooming
        ' it.
        Chartcontrol1.ShowPrintPreview(PrintSizeMode.None)
    End Sub
    Private Sub HtmlToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HtmlToolStripMenuItem.Click
        ExportToHtml()
    End Sub


    Private Sub ExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelToolStripMenuItem.Click
        ExportToXls()
    End Sub

    Private Sub PdfToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PdfToolStripMenuItem.Click
        ExportToPdf()
    End Sub

    Private Sub ImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImageToolStripMenuItem.Click
        ' Image export always writes PNG, matching the dialog filter.
        ExportTo("Image", "PNG Images (*.png)|*.png", "IMAGE")
    End Sub
#End Region

#Region "Export_To"

    Private Sub Barres2dToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Barres2dToolStripMenuItem.CheckedChanged

    End Sub

    ''' <summary>
    ''' The percentage toggle only applies to pies, so its menu item is hidden before the chart is
    ''' rebuilt as bars.
    ''' </summary>
    Private Sub Barres2dToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Barres2dToolStripMenuItem.Click
        VisuEnToolStripMenuItem.Visible = False
        mon_type = "barre2d"
        Call charge_graphique()
    End Sub

    Private Sub LignesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LignesToolStripMenuItem.Click
        VisuEnToolStripMenuItem.Visible = False
        mon_type = "ligne"

        Call charge_graphique()

    End Sub

    ''' <summary>
    ''' Pie charts show the percentage toggle, which works on Series(0).
    ''' </summary>
    Private Sub Camembert3dToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Camembert3dToolStripMenuItem.Click
        VisuEnToolStripMenuItem.Visible = True

        mon_type = "cam3d"
        Call charge_graphique()
    End Sub

    ' Export the chart to Html.
    Public Sub ExportToHtml()
        ExportTo("HTML Document", "HTML Documents (*.htm; *.html)|*.htm; *.html", "HTML")
    End Sub
    Public Sub ExportToMht()
        ExportTo("MHT Document", "MHT Documents (*.mht)|*.mht", "MHT")
    End Sub

    ' Export the chart to Pdf.
    Public Sub ExportToPdf()
        ExportTo("PDF Document", "PDF Documents (*.pdf)|*.pdf", "PDF")
    End Sub

    ' Export the chart to Xls.
    Public Sub ExportToXls()
        ExportTo("XLS Document", "XLS Documents (*.xls)|*.xls", "XLS")
    End Sub

    ''' <summary>
    ''' Asks for a file name and returns without exporting if the dialog is cancelled; otherwise the
    ''' wait cursor is shown while the chart control writes the chosen format, and a format key that
    ''' no Case matches writes nothing.
    ''' </summary>
    Private Sub ExportTo(ByVal title As String, ByVal filter As String, ByVal exportFormat As String)
        Dim fileName As String = ShowSaveFileDialog(title, filter)
        If fileName = "" Then
            Return
        End If
        Dim lastCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Select Case exportFormat
            Case "HTML"
                Chartcontrol1.ExportToHtml(fileName)
            Case "MHT"
                Chartcontrol1.ExportToMht(fileName)
            Case "PDF"
                Chartcontrol1.ExportToPdf(fileName)
            Case "XLS"
                Chartcontrol1.ExportToXls(fileName)
            Case "IMAGE"
                Chartcontrol1.ExportToImage(fileName, Imaging.ImageFormat.Png)
        End Select
        Cursor.Current = lastCursor
    End Sub

    ' Show a standard dialog that allows a user to specify the export file name.
    Private Function ShowSaveFileDialog(ByVal title As String, ByVal filter As String) As String
        ' The suggested file name is the part of Application.ProductName after its last dot, so
        ' "Suite.Viewer" becomes "Viewer"; without a dot, LastIndexOf returns -1, idx becomes 0
        ' and the name is kept whole.
        Dim dlg As SaveFileDialog = New SaveFileDialog()
        Dim Name As String = Application.ProductName
        Dim idx As Integer = Name.LastIndexOf(".") + 1

        If idx > 0 Then
            Name = Name.Substring(idx, Name.Length - idx)
        End If

        dlg.Title = "Export vers " + title
        dlg.FileName = Name
        dlg.Filter = filter

        If dlg.ShowDialog() = DialogResult.OK Then
            Return dlg.FileName
        End If

        Return ""
    End Function

    ' Show a message that allows a user to open the generated file.
    Private Sub OpenFile(ByVal fileName As String)
        ' Opens the file with its associated application through the Open verb; any failure to
        ' start the process is reported in a message box.
        If MsgBox("Voulez-vous ouvrir ce fichier ?", MsgBoxStyle.YesNo, "Export To...") = MsgBoxResult.Yes Then
            Try
                Dim process As New Process()
                process.StartInfo.FileName = fileName
                process.StartInfo.Verb = "Open"
                process.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                process.Start()
            Catch
                MsgBox("Impossible de trouver une application pour ouvrir ce fichier", MsgBoxStyle.OkOnly, Application.ProductName)
            End Try
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets the area kind, hides the pie-only toggle, then rebuilds the chart.
    ''' </summary>
    Private Sub AiresToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AiresToolStripMenuItem.Click
        mon_type = "area"
        VisuEnToolStripMenuItem.Visible = False

        Call charge_graphique()
    End Sub

    ''' <summary>
    ''' Sets the flat pie kind and shows the percentage toggle before rebuilding.
    ''' </summary>
    Private Sub Camembert2DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Camembert2DToolStripMenuItem.Click
        mon_type = "cam2d"
        VisuEnToolStripMenuItem.Visible = True
        Call charge_graphique()

    End Sub

    Private Sub VisuEnToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisuEnToolStripMenuItem.CheckedChanged

    End Sub

    Private Sub VisuEnToolStripMenuItem_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisuEnToolStripMenuItem.CheckStateChanged

    End Sub

    ''' <summary>
    ''' Flips the first series between percentages, shown with 4 decimal places, and raw values,
    ''' keeping the numeric format in step; it casts the point options to PiePointOptions, so it is
    ''' meant for the pie kinds only, and any other series are left unchanged.
    ''' </summary>
    Private Sub VisuEnToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisuEnToolStripMenuItem.Click
        Dim ma_point_op As PiePointOptions
        ma_point_op = Chartcontrol1.Series(0).PointOptions
        ma_point_op.PercentOptions.ValueAsPercent = Not ma_point_op.PercentOptions.ValueAsPercent
        ma_point_op.PercentOptions.ValuePercentPrecision = 4
        If ma_point_op.PercentOptions.ValueAsPercent Then
            Chartcontrol1.Series(0).PointOptions.ValueNumericOptions.Format = NumericFormat.Percent

        Else
            Chartcontrol1.Series(0).PointOptions.ValueNumericOptions.Format = NumericFormat.Number

        End If
    End Sub

    ''' <summary>
    ''' Each of these handlers switches the chart to a built-in appearance by name; the data and
    ''' series stay the same, only colours and styling change.
    ''' </summary>
    Private Sub CameleonToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CameleonToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "Chameleon"
    End Sub

    Private Sub BroullardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BroullardToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "In A Fog"
    End Sub

    Private Sub DéfautToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DéfautToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "Nature Colors"
    End Sub

    Private Sub NordiqueToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NordiqueToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "Northern Lights"
    End Sub

    Private Sub PastelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PastelToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "Pastel Kit"
    End Sub

    Private Sub TerreCuiteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TerreCuiteToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "Terracotta Pie"
    End Sub

    Private Sub ArbresToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArbresToolStripMenuItem.Click
        Chartcontrol1.AppearanceName = "The Trees"
    End Sub
End Class
