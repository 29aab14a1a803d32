' Stand-in for ContourComponents.OLAP (an OLAP cube and pivot grid library that no registry serves):
' slices with their axes and dimension filters, views with their axes, sections and cells.
Imports System.ComponentModel

Namespace ContourComponents.OLAP

    Public Enum DimAxis
        Outside = 0
        Vertical = 1
        Row = 1
        Rows = 1
        Horizontal = 2
        Column = 2
        Columns = 2
    End Enum

    Public Enum FilterOperation
        None
        Invert
        Replace
    End Enum

    <Flags>
    Public Enum FilterOptions
        First = 1
        Percent = 2
        Value = 4
        Inverse = 8
        NoSort = 16
    End Enum

    Public Enum CellType
        Data
        RowTotal
        ColumnTotal
        GrandTotal
    End Enum

    Public Class SliceDim
        Inherits ContourField
        Private m_axis As DimAxis
        Friend Slice As ContourSlice
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal axis As DimAxis)
            Me.Name = name
            m_axis = axis
        End Sub
        Public Property Axis As DimAxis
            Get
                Return m_axis
            End Get
            Set(ByVal value As DimAxis)
                m_axis = value
                Touch()
            End Set
        End Property
        Public ReadOnly Property CubeDim As CubeDim
            Get
                If Slice Is Nothing OrElse Slice.Cube Is Nothing Then Return Nothing
                Return Slice.Cube.Dims.Find(Name)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Per dim, the set of hidden values. FilterValue and Filter mark a pending state that Apply
    ''' commits; rows of hidden values leave every aggregate and every axis.
    ''' </summary>
    Public Class DimensionsFilter
        Private ReadOnly owner As ContourSlice
        Friend ReadOnly Hidden As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly pending As New Dictionary(Of String, Dictionary(Of String, Boolean))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly replaced As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal slice As ContourSlice)
            owner = slice
        End Sub

        Private Function Marks(ByVal d As CubeDim) As Dictionary(Of String, Boolean)
            If Not pending.ContainsKey(d.Name) Then pending(d.Name) = New Dictionary(Of String, Boolean)
            Return pending(d.Name)
        End Function

        Friend Function IsHidden(ByVal dimName As String, ByVal value As String) As Boolean
            Return Hidden.ContainsKey(dimName) AndAlso Hidden(dimName).Contains(value)
        End Function

        Public Sub FilterValue(ByVal d As CubeDim, ByVal value As String, ByVal hide As Boolean)
            Marks(d)(If(value, "")) = hide
        End Sub

        Public Sub Filter(ByVal d As CubeDim, ByVal operation As FilterOperation)
            Select Case operation
                Case FilterOperation.None
                    pending.Remove(d.Name)
                    replaced.Add(d.Name)
                Case FilterOperation.Replace
                    replaced.Add(d.Name)
                Case FilterOperation.Invert
                    Dim m = Marks(d)
                    For Each v In d.Values
                        Dim state As Boolean
                        If Not m.TryGetValue(v, state) Then state = IsHidden(d.Name, v) AndAlso Not replaced.Contains(d.Name)
                        m(v) = Not state
                    Next
            End Select
        End Sub

        Public Sub Apply()
            For Each name In replaced
                Hidden.Remove(name)
            Next
            For Each kv In pending
                If Not Hidden.ContainsKey(kv.Key) Then Hidden(kv.Key) = New HashSet(Of String)
                For Each mark In kv.Value
                    If mark.Value Then Hidden(kv.Key).Add(mark.Key) Else Hidden(kv.Key).Remove(mark.Key)
                Next
            Next
            pending.Clear()
            replaced.Clear()
            Touch()
            owner.RaiseFiltered()
        End Sub
    End Class

    ''' <summary>The views of a slice; an item is typed Object, as callers reach a grid view's Client late-bound.</summary>
    Public Class ContourViews
        Implements IEnumerable(Of ContourView)
        Private ReadOnly items As New List(Of ContourView)
        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return items(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
        Friend Sub Add(ByVal v As ContourView)
            If Not items.Contains(v) Then items.Add(v)
        End Sub
        Friend Sub Remove(ByVal v As ContourView)
            items.Remove(v)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of ContourView) Implements IEnumerable(Of ContourView).GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ContourSlice
        Inherits DesignComponent
        Private m_cube As ContourCube
        Public ReadOnly Property Dims As NamedList(Of SliceDim)
        Public ReadOnly Property Views As New ContourViews
        Public ReadOnly Property DimensionsFilter As DimensionsFilter
        Public Property Active As Boolean = True
        Public Event Filtered As EventHandler

        Public Sub New()
            Dims = New NamedList(Of SliceDim)(Sub(d) d.Slice = Me)
            DimensionsFilter = New DimensionsFilter(Me)
        End Sub

        Public Property Cube As ContourCube
            Get
                Return m_cube
            End Get
            Set(ByVal value As ContourCube)
                If m_cube IsNot Nothing Then m_cube.Slices.Remove(Me)
                m_cube = value
                If value IsNot Nothing AndAlso Not value.Slices.Contains(Me) Then value.Slices.Add(Me)
                Touch()
            End Set
        End Property

        Friend Sub RaiseFiltered()
            RaiseEvent Filtered(Me, EventArgs.Empty)
        End Sub

    End Class

    Public Class ViewDim
        Inherits CubeField
        Private m_format As String
        Private m_noTotals As Boolean
        Friend View As ContourView
        Friend Collapsed As Boolean
        Public Property AutoWidth As Boolean

        Friend Sub New(ByVal name As String, ByVal view As ContourView)
            Me.Name = name
            Me.View = view
        End Sub

        Friend Overrides Function DefaultCaption() As String
            Return If(CubeDim Is Nothing, Name, CubeDim.Caption)
        End Function
        Public Property Format As String
            Get
                If String.IsNullOrEmpty(m_format) AndAlso CubeDim IsNot Nothing Then Return CubeDim.Format
                Return m_format
            End Get
            Set(ByVal value As String)
                m_format = value
                Touch()
            End Set
        End Property
        Public Property NoTotals As Boolean
            Get
                Return m_noTotals
            End Get
            Set(ByVal value As Boolean)
                m_noTotals = value
                Touch()
            End Set
        End Property
        Public Property Axis As DimAxis
            Get
                Return If(SliceDim Is Nothing, DimAxis.Outside, SliceDim.Axis)
            End Get
            Set(ByVal value As DimAxis)
                If SliceDim IsNot Nothing Then SliceDim.Axis = value
            End Set
        End Property
        Public ReadOnly Property FieldType As CubeFieldType
            Get
                Return If(CubeDim Is Nothing, CubeFieldType.String, CubeDim.FieldType)
            End Get
        End Property
        Public ReadOnly Property CubeDim As CubeDim
            Get
                Return If(View.Cube Is Nothing, Nothing, View.Cube.Dims.Find(Name))
            End Get
        End Property
        Public ReadOnly Property SliceDim As SliceDim
            Get
                Return If(View.Slice Is Nothing, Nothing, View.Slice.Dims.Find(Name))
            End Get
        End Property

        ''' <summary>The dim's inner dims are no longer expanded on its axis.</summary>
        Public Sub Collapse(ByVal all As Boolean, ByVal deep As Boolean)
            Collapsed = True
            Touch()
        End Sub

        ''' <summary>A value as the grid shows it, through the dim's Format.</summary>
        Friend Function Display(ByVal v As Object) As String
            If v Is Nothing Then Return ""
            If Not String.IsNullOrEmpty(Format) AndAlso Not TypeOf v Is String Then Return Strings.Format(v, Format)
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return KeyText(v)
        End Function
    End Class

    ''' <summary>A ViewDim per slice dim, kept by name so that settings last.</summary>
    Public Class ViewDims
        Implements IEnumerable(Of ViewDim)
        Private ReadOnly owner As ContourView
        Private ReadOnly known As New Dictionary(Of String, ViewDim)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(ByVal view As ContourView)
            owner = view
        End Sub
        Friend Function [Get](ByVal name As String) As ViewDim
            If Not known.ContainsKey(name) Then known(name) = New ViewDim(name, owner)
            Return known(name)
        End Function
        Friend Function List() As List(Of ViewDim)
            If owner.Slice Is Nothing Then Return New List(Of ViewDim)
            Return owner.Slice.Dims.Select(Function(sd) [Get](sd.Name)).ToList()
        End Function
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ViewDim
            Get
                Return List()(index)
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As ViewDim
            Get
                Return [Get](name)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of ViewDim) Implements IEnumerable(Of ViewDim).GetEnumerator
            Return List().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class FactAppearance
        Private m_format As String
        Public Property Format As String
            Get
                Return m_format
            End Get
            Set(ByVal value As String)
                m_format = value
                Touch()
            End Set
        End Property
    End Class

    Public Class ViewFact
        Inherits CubeField
        Private m_engaged As Boolean
        Friend View As ContourView
        Public ReadOnly Property Appearance As New FactAppearance
        Public Property Stylesheet As ContourStylesheet
        Public Property OwnsStylesheet As Boolean
        Public Property AutoWidth As Boolean

        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
        Public Sub New(ByVal name As String, ByVal engaged As Boolean)
            Me.Name = name
            m_engaged = engaged
        End Sub

        Public Property Engaged As Boolean
            Get
                Return m_engaged
            End Get
            Set(ByVal value As Boolean)
                m_engaged = value
                Touch()
            End Set
        End Property
        Friend Overrides Function DefaultCaption() As String
            Return If(CubeFact Is Nothing, Name, CubeFact.Caption)
        End Function
        Public ReadOnly Property CubeFact As CubeFact
            Get
                If View Is Nothing OrElse View.Cube Is Nothing Then Return Nothing
                Return View.Cube.Facts.Find(Name)
            End Get
        End Property

        ''' <summary>A value as the grid shows it, through Appearance.Format.</summary>
        Friend Function Display(ByVal r As CalcResult) As String
            If r Is Nothing OrElse Not r.IsValid Then Return ""
            If String.IsNullOrEmpty(Appearance.Format) Then Return r.Value.ToString()
            Return Strings.Format(r.Value, Appearance.Format).Trim()
        End Function
    End Class

    Public Class GridFact
        Inherits ViewFact
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub
        Public Sub New(ByVal name As String, ByVal engaged As Boolean)
            MyBase.New(name, engaged)
        End Sub
        Public Sub New(ByVal name As String, ByVal engaged As Boolean, ByVal second As Boolean)
            MyBase.New(name, engaged)
        End Sub
    End Class

    ''' <summary>The values of a cell or section: the dims fixed there and the facts computed there.</summary>
    Public Class Datapoint
        Friend ReadOnly Env As CalcEnv
        Private ReadOnly dims As List(Of ViewDim)
        Friend Sub New(ByVal env As CalcEnv, ByVal dims As List(Of ViewDim))
            Me.Env = env
            Me.dims = dims
        End Sub
        Public Function GetDimValue(ByVal name As String) As Object
            Dim v As Object = Nothing
            Env.Coords.TryGetValue(name, v)
            Return v
        End Function
        Public Function GetDim(ByVal level As Integer) As ViewDim
            Return dims(level)
        End Function
        Public Function GetFactValue(ByVal fact As ViewFact) As CalcResult
            If fact Is Nothing OrElse fact.CubeFact Is Nothing Then Return New CalcResult(Nothing)
            Return New CalcResult(Formula.FactValue(fact.CubeFact, Env))
        End Function
    End Class

    Public Class ViewAxisSection
        Public ReadOnly Property Axis As ViewAxis
        Friend ReadOnly Values As List(Of Object)
        Friend ReadOnly IsTotal As Boolean
        Friend Sub New(ByVal axis As ViewAxis, ByVal values As List(Of Object), ByVal isTotal As Boolean)
            Me.Axis = axis
            Me.Values = values
            Me.IsTotal = isTotal
        End Sub
        Public ReadOnly Property CurrentWidth As Integer
            Get
                Return Values.Count
            End Get
        End Property
        Public Function DoesShowTotal() As Boolean
            Return IsTotal
        End Function
        Public Function GetValue(ByVal level As Integer) As Object
            Return If(level < Values.Count, Values(level), Nothing)
        End Function
        Friend Function Dims() As List(Of ViewDim)
            Return Axis.Dims.Take(Values.Count).ToList()
        End Function
        ''' <summary>Adds this section's fixed dim values to a computing place.</summary>
        Friend Sub FillEnv(ByVal env As CalcEnv)
            Dim d = Dims()
            For i = 0 To Values.Count - 1
                env.Coords(d(i).Name) = Values(i)
                If Axis.Kind = DimAxis.Vertical Then env.RowDims.Add(d(i).Name) Else env.ColDims.Add(d(i).Name)
            Next
        End Sub
        Public ReadOnly Property Datapoint As Datapoint
            Get
                Dim env As New CalcEnv With {.View = Axis.View}
                FillEnv(env)
                Return New Datapoint(env, Dims())
            End Get
        End Property
    End Class

    Public Class ViewAxis
        Private m_tree As Boolean
        Private m_drill As Integer = -1
        Private cached As List(Of ViewAxisSection)
        Private cachedAt As Integer = -1
        Friend ReadOnly Kind As DimAxis
        Public ReadOnly Property View As ContourView
        ''' <summary>Fact and opposite section that order this axis, set by the grid's SortByFact.</summary>
        Friend SortFact As ViewFact
        Friend SortOpposite As ViewAxisSection

        Friend Sub New(ByVal view As ContourView, ByVal kind As DimAxis)
            Me.View = view
            Me.Kind = kind
        End Sub

        Public ReadOnly Property Dims As List(Of ViewDim)
            Get
                Return View.Dims.List().Where(Function(d) d.Axis = Kind).ToList()
            End Get
        End Property
        Public Property TreeMode As Boolean
            Get
                Return m_tree
            End Get
            Set(ByVal value As Boolean)
                m_tree = value
                Touch()
            End Set
        End Property
        Public Property DrillDownLevel As Integer
            Get
                Return m_drill
            End Get
            Set(ByVal value As Integer)
                m_drill = value
                Touch()
            End Set
        End Property
        ''' <summary>How many of the axis dims are expanded: up to the drill level and the first collapsed dim.</summary>
        Public ReadOnly Property CurrentWidth As Integer
            Get
                Dim d = Dims
                Dim w = d.Count
                If m_drill >= 0 Then w = Math.Min(w, m_drill + 1)
                For i = 0 To w - 1
                    If d(i).Collapsed Then Return i + 1
                Next
                Return w
            End Get
        End Property
        Public ReadOnly Property Length As Integer
            Get
                Return Sections.Count
            End Get
        End Property

        ''' <summary>
        ''' The visible values of the axis dims nested in value order, a total after each group of a
        ''' dim with totals and a grand total at the end; an axis with no dims has one section.
        ''' </summary>
        Public ReadOnly Property Sections As List(Of ViewAxisSection)
            Get
                If cached IsNot Nothing AndAlso cachedAt = OlapState.Version Then Return cached
                Dim result As New List(Of ViewAxisSection)
                Dim d = Dims
                Dim w = CurrentWidth
                If w = 0 OrElse View.Cube Is Nothing OrElse View.Cube.Table Is Nothing Then
                    result.Add(New ViewAxisSection(Me, New List(Of Object), False))
                Else
                    Expand(0, New List(Of Object), View.VisibleRows(), result, d, w)
                    If Not View.NoGrandTotals AndAlso Not d(0).NoTotals Then result.Add(New ViewAxisSection(Me, New List(Of Object), True))
                End If
                cached = result
                cachedAt = OlapState.Version
                Return result
            End Get
        End Property

        Private Sub Expand(ByVal level As Integer, ByVal prefix As List(Of Object), ByVal rows As List(Of DataRow), ByVal result As List(Of ViewAxisSection), ByVal d As List(Of ViewDim), ByVal w As Integer)
            Dim cd = d(level).CubeDim
            Dim values = cd.TypedValues(rows)
            Dim spec As FactFilterSpec = Nothing
            If View.FactFilters.TryGetValue(d(level).Name, spec) Then
                values = values.Where(Function(v) spec.Keep.Contains(KeyText(v))).ToList()
                If spec.Order IsNot Nothing Then values = values.OrderBy(Function(v) spec.Order.IndexOf(KeyText(v))).ToList()
            End If
            If SortFact IsNot Nothing Then
                Dim scores As New Dictionary(Of String, Double)
                For Each v In values
                    Dim env As New CalcEnv With {.View = View}
                    If SortOpposite IsNot Nothing Then SortOpposite.FillEnv(env)
                    Dim own As New ViewAxisSection(Me, New List(Of Object)(prefix) From {v}, False)
                    own.FillEnv(env)
                    Dim r = New Datapoint(env, Nothing).GetFactValue(SortFact)
                    scores(KeyText(v)) = If(r.IsValid, r.Value, Double.MinValue)
                Next
                values = values.OrderByDescending(Function(v) scores(KeyText(v))).ToList()
            End If
            For Each v In values
                Dim key = KeyText(v)
                Dim subRows = rows.Where(Function(r) KeyText(cd.ValueOf(r)) = key).ToList()
                Dim p As New List(Of Object)(prefix) From {v}
                If level = w - 1 Then
                    result.Add(New ViewAxisSection(Me, p, False))
                Else
                    Expand(level + 1, p, subRows, result, d, w)
                    If Not View.NoTotals AndAlso Not d(level + 1).NoTotals Then result.Add(New ViewAxisSection(Me, p, True))
                End If
            Next
        End Sub
    End Class

    Public Class ViewCell
        Public ReadOnly Property CellType As CellType
        Public ReadOnly Property Datapoint As Datapoint
        Friend Sub New(ByVal col As ViewAxisSection, ByVal row As ViewAxisSection)
            Dim env As New CalcEnv With {.View = row.Axis.View}
            row.FillEnv(env)
            col.FillEnv(env)
            Datapoint = New Datapoint(env, row.Dims().Concat(col.Dims()).ToList())
            If row.IsTotal AndAlso col.IsTotal Then
                CellType = CellType.GrandTotal
            ElseIf row.IsTotal Then
                CellType = CellType.RowTotal
            ElseIf col.IsTotal Then
                CellType = CellType.ColumnTotal
            Else
                CellType = CellType.Data
            End If
        End Sub
        Public Function GetValue(ByVal fact As ViewFact) As CalcResult
            Return Datapoint.GetFactValue(fact)
        End Function
    End Class

    Friend Class FactFilterSpec
        Friend Keep As New HashSet(Of String)
        Friend Order As List(Of String)
    End Class

    Public Class ContourView
        Private m_slice As ContourSlice
        Private m_noTotals, m_noGrand As Boolean
        Private visibleAt As Integer = -1
        Private visible As List(Of DataRow)
        Private ReadOnly byCoords As New Dictionary(Of String, List(Of DataRow))
        Friend ReadOnly FactFilters As New Dictionary(Of String, FactFilterSpec)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Dims As ViewDims
        Public ReadOnly Property Facts As NamedList(Of ViewFact)
        Public ReadOnly Property VerticalAxis As ViewAxis
        Public ReadOnly Property HorizontalAxis As ViewAxis
        Public Property Stylesheet As ContourStylesheet
        Public Property Active As Boolean = True

        Public Sub New()
            Dims = New ViewDims(Me)
            Facts = New NamedList(Of ViewFact)(Sub(f) f.View = Me)
            VerticalAxis = New ViewAxis(Me, DimAxis.Vertical)
            HorizontalAxis = New ViewAxis(Me, DimAxis.Horizontal)
        End Sub
        Public Sub New(ByVal slice As ContourSlice)
            Me.New()
            Me.Slice = slice
        End Sub

        Public Property Slice As ContourSlice
            Get
                Return m_slice
            End Get
            Set(ByVal value As ContourSlice)
                If m_slice IsNot Nothing Then m_slice.Views.Remove(Me)
                m_slice = value
                If value IsNot Nothing Then value.Views.Add(Me)
                Touch()
            End Set
        End Property
        Public ReadOnly Property Cube As ContourCube
            Get
                Return If(m_slice Is Nothing, Nothing, m_slice.Cube)
            End Get
        End Property
        Public Property NoTotals As Boolean
            Get
                Return m_noTotals
            End Get
            Set(ByVal value As Boolean)
                m_noTotals = value
                Touch()
            End Set
        End Property
        Public Property NoGrandTotals As Boolean
            Get
                Return m_noGrand
            End Get
            Set(ByVal value As Boolean)
                m_noGrand = value
                Touch()
            End Set
        End Property
        Public ReadOnly Property VisibleFacts As List(Of ViewFact)
            Get
                Return Facts.Where(Function(f) f.Engaged AndAlso f.CubeFact IsNot Nothing).ToList()
            End Get
        End Property

        ''' <summary>The cell at a column section and a row section.</summary>
        Public Function Cell(ByVal col As Integer, ByVal row As Integer) As ViewCell
            Return New ViewCell(HorizontalAxis.Sections(col), VerticalAxis.Sections(row))
        End Function

        ''' <summary>The bound table's rows that no dimension filter hides.</summary>
        Friend Function VisibleRows() As List(Of DataRow)
            If visibleAt <> OlapState.Version Then
                byCoords.Clear()
                visible = New List(Of DataRow)
                If Cube IsNot Nothing AndAlso Cube.Table IsNot Nothing Then
                    Dim filters = Slice.DimensionsFilter.Hidden.Where(Function(kv) kv.Value.Count > 0 AndAlso Cube.Dims.Find(kv.Key) IsNot Nothing).ToList()
                    For Each r As DataRow In Cube.Table.Rows
                        If r.RowState = DataRowState.Deleted Then Continue For
                        If Not filters.Any(Function(kv) kv.Value.Contains(KeyText(Cube.Dims.Find(kv.Key).ValueOf(r)))) Then visible.Add(r)
                    Next
                End If
                visibleAt = OlapState.Version
            End If
            Return visible
        End Function

        ''' <summary>The visible rows whose dims have the given values.</summary>
        Friend Function RowsAt(ByVal coords As Dictionary(Of String, Object)) As List(Of DataRow)
            Dim rows = VisibleRows()
            Dim key = String.Join(ChrW(1), coords.OrderBy(Function(kv) kv.Key.ToLower()).Select(Function(kv) kv.Key.ToLower() & "=" & KeyText(kv.Value)))
            Dim found As List(Of DataRow) = Nothing
            If byCoords.TryGetValue(key, found) Then Return found
            Dim tests = coords.Select(Function(kv) New With {.D = Cube.Dims.Find(kv.Key), .V = KeyText(kv.Value)}).ToList()
            If tests.Any(Function(t) t.D Is Nothing) Then
                found = New List(Of DataRow)
            Else
                found = rows.Where(Function(r) tests.All(Function(t) KeyText(t.D.ValueOf(r)) = t.V)).ToList()
            End If
            byCoords(key) = found
            Return found
        End Function

        Public Function CanFilterByFact(ByVal fact As ViewFact, ByVal d As ViewDim) As Boolean
            Return fact IsNot Nothing AndAlso d IsNot Nothing AndAlso d.CubeDim IsNot Nothing AndAlso d.Axis <> DimAxis.Outside
        End Function

        ''' <summary>
        ''' Keeps the members of a grid dim chosen by a fact: the first N, those making up N percent
        ''' of the total, or those at or above N; Inverse keeps the others, and unless NoSort the kept
        ''' members are ordered highest first.
        ''' </summary>
        Public Sub FilterByFact(ByVal fact As ViewFact, ByVal d As ViewDim, ByVal level As Integer, ByVal value As Double, ByVal options As UInteger)
            Dim scores As New List(Of KeyValuePair(Of String, Double))
            Dim members = d.CubeDim.TypedValues(VisibleRows())
            For Each m In members
                Dim env As New CalcEnv With {.View = Me}
                env.Coords(d.Name) = m
                If d.Axis = DimAxis.Vertical Then env.RowDims.Add(d.Name) Else env.ColDims.Add(d.Name)
                Dim r = New Datapoint(env, Nothing).GetFactValue(fact)
                scores.Add(New KeyValuePair(Of String, Double)(KeyText(m), If(r.IsValid, r.Value, Double.MinValue)))
            Next
            Dim ranked = scores.OrderByDescending(Function(s) s.Value).ToList()
            Dim kept As IEnumerable(Of KeyValuePair(Of String, Double)) = ranked
            If (options And FilterOptions.First) <> 0 Then
                kept = ranked.Take(CInt(value))
            ElseIf (options And FilterOptions.Percent) <> 0 Then
                Dim total = ranked.Where(Function(s) s.Value > Double.MinValue).Sum(Function(s) s.Value)
                Dim sum = 0.0
                Dim upTo As New List(Of KeyValuePair(Of String, Double))
                For Each s In ranked
                    If sum >= total * value / 100 Then Exit For
                    upTo.Add(s)
                    sum += s.Value
                Next
                kept = upTo
            ElseIf (options And FilterOptions.Value) <> 0 Then
                kept = ranked.Where(Function(s) s.Value >= value)
            End If
            Dim keepNames = kept.Select(Function(s) s.Key).ToList()
            If (options And FilterOptions.Inverse) <> 0 Then keepNames = ranked.Select(Function(s) s.Key).Where(Function(k) Not keepNames.Contains(k)).ToList()
            Dim spec As New FactFilterSpec
            spec.Keep.UnionWith(keepNames)
            If (options And FilterOptions.NoSort) = 0 Then spec.Order = ranked.Select(Function(s) s.Key).ToList()
            FactFilters(d.Name) = spec
            Touch()
        End Sub

        Public Sub CancelFactFiltering(ByVal axis As DimAxis)
            For Each name In FactFilters.Keys.ToList()
                If Dims.Item(name).Axis = axis Then FactFilters.Remove(name)
            Next
            Touch()
        End Sub

        Public Sub CancelFactSorting()
            VerticalAxis.SortFact = Nothing
            HorizontalAxis.SortFact = Nothing
            Touch()
        End Sub
    End Class

    ''' <summary>A view shown by a grid control, its Client.</summary>
    Public Class GridView
        Inherits ContourView
        Public Property Client As ContourGrid
        Public Sub New()
        End Sub
        Public Sub New(ByVal slice As ContourSlice)
            MyBase.New(slice)
        End Sub
    End Class

End Namespace
