' Stand-in for ContourComponents.OLAP (an OLAP cube and pivot grid library that no registry serves):
' the cube, its dims, base facts, facts and formula context, written from how src/ calls them.
Imports System.ComponentModel
Imports System.Globalization

Namespace ContourComponents.OLAP

    Public Enum CubeFieldType
        [Default]
        [String]
        [Boolean]
        DateTime
        [Double]
        [Date]
        DateAndTime
    End Enum

    Public Enum DimModifier
        None
        Year
        Quarter
        Month
        Week
        IntervalEndDate
    End Enum

    Public Enum DatasetAggregator
        Sum
        Min
        Max
        Count
    End Enum

    Public Enum CSVFormat
        CurrentView
        GeneralDelimited
    End Enum

    Public Enum FormulaCheckLevel
        DataSource
        Prepare
        SyntaxCheck
    End Enum

    ''' <summary>Every change to a cube, slice or view bumps this stamp so cached layouts are rebuilt.</summary>
    Friend Module OlapState
        Friend Version As Integer
        Friend Sub Touch()
            Version += 1
        End Sub
        Friend Function SameName(ByVal a As String, ByVal b As String) As Boolean
            Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
        End Function
        ''' <summary>The text under which a dim value is shown in lists and filters.</summary>
        Friend Function KeyText(ByVal v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return v.ToString()
        End Function
        Friend Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, If(b Is Nothing, 0, -1), 1)
            If TypeOf a Is Date AndAlso TypeOf b Is Date Then Return Date.Compare(CDate(a), CDate(b))
            If TypeOf a Is Boolean AndAlso TypeOf b Is Boolean Then Return CBool(a).CompareTo(CBool(b))
            If IsNumeric(a) AndAlso IsNumeric(b) AndAlso Not TypeOf a Is String AndAlso Not TypeOf b Is String Then Return CDbl(a).CompareTo(CDbl(b))
            Return String.Compare(KeyText(a), KeyText(b), StringComparison.OrdinalIgnoreCase)
        End Function
    End Module

    ''' <summary>Name, caption and label shared by every cube and view field.</summary>
    Public Class ContourField
        Private m_caption As String
        Public Overridable Property Name As String
        Public Property Caption As String
            Get
                If String.IsNullOrEmpty(m_caption) Then Return DefaultCaption()
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = value
                Touch()
            End Set
        End Property
        Public ReadOnly Property DisplayLabel As String
            Get
                Return Caption
            End Get
        End Property
        Friend ReadOnly Property OwnCaption As String
            Get
                Return m_caption
            End Get
        End Property
        ''' <summary>The caption shown when none is set: the name, or a view field's cube field's caption.</summary>
        Friend Overridable Function DefaultCaption() As String
            Return Name
        End Function
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class CubeField
        Inherits ContourField
    End Class

    ''' <summary>A list of named fields: Item by index or by name (case ignored), Find, Add, Remove.</summary>
    Public Class NamedList(Of T As ContourField)
        Implements IEnumerable(Of T)
        Protected ReadOnly items As New List(Of T)
        Private ReadOnly adopt As Action(Of T)

        Public Sub New()
        End Sub
        ''' <summary>A list whose added fields are first handed to adopt (to learn their owner).</summary>
        Friend Sub New(ByVal adopt As Action(Of T))
            Me.adopt = adopt
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return items(index)
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                Return Find(name)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
        Public Function Find(ByVal name As String) As T
            For Each f In items
                If SameName(f.Name, name) Then Return f
            Next
            Return Nothing
        End Function
        Public Sub Add(ByVal field As T)
            If adopt IsNot Nothing Then adopt(field)
            items.Add(field)
            Touch()
        End Sub
        Public Sub Remove(ByVal field As T)
            items.Remove(field)
            Touch()
        End Sub
        Public Sub Clear()
            items.Clear()
            Touch()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CubeDim
        Inherits CubeField
        Private m_type As CubeFieldType
        Friend Cube As ContourCube
        Public Property SrcName As String
        Public Property Format As String
        Public Property Modifier As DimModifier

        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal srcName As String, ByVal fieldType As CubeFieldType)
            Me.Name = name
            Me.SrcName = srcName
            m_type = fieldType
        End Sub
        Public Sub New(ByVal name As String, ByVal srcName As String, ByVal modifier As DimModifier)
            Me.Name = name
            Me.SrcName = srcName
            Me.Modifier = modifier
            m_type = CubeFieldType.Double
        End Sub

        Public Property FieldType As CubeFieldType
            Get
                Return m_type
            End Get
            Set(ByVal value As CubeFieldType)
                m_type = value
                Touch()
            End Set
        End Property

        ''' <summary>The dim's value in a data row, typed by FieldType and Modifier.</summary>
        Friend Function ValueOf(ByVal row As DataRow) As Object
            Dim raw As Object = row(SrcName)
            If TypeOf raw Is DBNull Then Return Nothing
            If Modifier <> DimModifier.None AndAlso Modifier <> DimModifier.IntervalEndDate Then
                Dim d As Date = CDate(raw)
                Select Case Modifier
                    Case DimModifier.Year : Return d.Year
                    Case DimModifier.Quarter : Return (d.Month - 1) \ 3 + 1
                    Case DimModifier.Month : Return d.Month
                    Case Else : Return CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d.AddDays(If(d.DayOfWeek = DayOfWeek.Sunday, -3, 4 - CInt(d.DayOfWeek))), CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
                End Select
            End If
            Select Case m_type
                Case CubeFieldType.String : Return raw.ToString()
                Case CubeFieldType.Boolean : Return CBool(raw)
                Case CubeFieldType.DateTime, CubeFieldType.Date, CubeFieldType.DateAndTime : Return CDate(raw)
                Case CubeFieldType.Double : Return CDbl(raw)
            End Select
            Return raw
        End Function

        ''' <summary>The distinct values of the dim over the cube's rows, in value order.</summary>
        Friend Function TypedValues(ByVal rows As IEnumerable(Of DataRow)) As List(Of Object)
            Dim seen As New Dictionary(Of String, Object)
            For Each r In rows
                Dim v = ValueOf(r)
                Dim k = KeyText(v)
                If Not seen.ContainsKey(k) Then seen.Add(k, v)
            Next
            Dim result = seen.Values.ToList()
            result.Sort(AddressOf CompareValues)
            Return result
        End Function

        Public ReadOnly Property Values As List(Of String)
            Get
                If Cube Is Nothing OrElse Cube.Table Is Nothing Then Return New List(Of String)
                Return TypedValues(Cube.Table.Rows.Cast(Of DataRow)()).Select(Function(v) KeyText(v)).ToList()
            End Get
        End Property
    End Class

    Public Class CubeBaseFact
        Inherits CubeField
        Public Property SrcName As String
        Public Property Aggregator As DatasetAggregator
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal srcName As String, ByVal aggregator As DatasetAggregator)
            Me.Name = name
            Me.SrcName = srcName
            Me.Aggregator = aggregator
        End Sub
    End Class

    Public Class CubeFact
        Inherits CubeField
        Private m_formula As String
        Public Property Active As Boolean = True
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal formula As String)
            Me.Name = name
            m_formula = formula
        End Sub
        Public Property Formula As String
            Get
                Return m_formula
            End Get
            Set(ByVal value As String)
                m_formula = value
                Touch()
            End Set
        End Property
    End Class

    Public Class CalcFunction
        Public ReadOnly Property Text As String
        Friend ReadOnly FunctionName As String
        Friend ReadOnly Parameters As New List(Of String)
        Friend ReadOnly Body As String
        ''' <summary>Text of the form "Name(a, b)=expression".</summary>
        Public Sub New(ByVal text As String)
            Me.Text = text
            Dim eq = text.IndexOf("="c)
            Dim head = text.Substring(0, eq)
            Body = text.Substring(eq + 1)
            Dim open = head.IndexOf("("c)
            FunctionName = head.Substring(0, open).Trim()
            For Each p In head.Substring(open + 1).TrimEnd().TrimEnd(")"c).Split(","c)
                If p.Trim() <> "" Then Parameters.Add(p.Trim())
            Next
        End Sub
    End Class

    Public Class CalcContext
        Private ReadOnly owner As ContourCube
        Public ReadOnly Property Functions As New List(Of CalcFunction)
        Friend Sub New(ByVal cube As ContourCube)
            owner = cube
        End Sub

        ''' <summary>
        ''' DataSource passes when the cube has a bound table; Prepare and SyntaxCheck parse the text
        ''' and resolve its names. A failure throws when raise is True, else gives False.
        ''' </summary>
        Public Function CheckFormula(ByVal text As String, ByVal level As FormulaCheckLevel, ByVal raise As Boolean) As Boolean
            Try
                If level = FormulaCheckLevel.DataSource Then
                    If owner.Table Is Nothing Then Throw New InvalidOperationException("The cube has no data source.")
                Else
                    Formula.Check(Formula.Parse(text), owner, New List(Of String))
                End If
                Return True
            Catch ex As Exception
                If raise Then Throw
                Return False
            End Try
        End Function
    End Class

    ''' <summary>A component the designer initializes (BeginInit, EndInit), with nothing to do then.</summary>
    Public Class DesignComponent
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ContourCube
        Inherits DesignComponent

        Private m_source As Object
        Private m_member As String
        Private m_table As DataTable
        Public ReadOnly Property Dims As NamedList(Of CubeDim)
        Public ReadOnly Property BaseFacts As New NamedList(Of CubeBaseFact)
        Public ReadOnly Property Facts As New NamedList(Of CubeFact)
        Public ReadOnly Property CalcContext As CalcContext
        Public ReadOnly Property Slices As New List(Of ContourSlice)
        Public Property Active As Boolean = True

        Public Sub New()
            Dims = New NamedList(Of CubeDim)(Sub(d) d.Cube = Me)
            CalcContext = New CalcContext(Me)
        End Sub

        ''' <summary>
        ''' Binds a DataSet table by name, or, with no source, the data saved in the .cube file whose
        ''' path is the member.
        ''' </summary>
        Public Sub SetDataBinding(ByVal source As Object, ByVal member As String)
            m_source = source
            m_member = member
            If source Is Nothing Then
                m_table = If(String.IsNullOrEmpty(member), Nothing, MicroCube.ReadData(member))
            ElseIf TypeOf source Is DataSet Then
                m_table = CType(source, DataSet).Tables(member)
            Else
                m_table = CType(source, DataTable)
            End If
            Touch()
        End Sub

        Public ReadOnly Property DataSource As Object
            Get
                Return m_source
            End Get
        End Property
        Public ReadOnly Property DataMember As String
            Get
                Return m_member
            End Get
        End Property
        Friend ReadOnly Property Table As DataTable
            Get
                Return m_table
            End Get
        End Property

        ''' <summary>Writes the table of the cube's current view (its first grid) as delimited text.</summary>
        Public Sub ExportToCSV(ByVal file As String, ByVal format As CSVFormat, ByVal separator As String)
            For Each s In Slices
                For Each v In s.Views
                    If TypeOf v Is GridView AndAlso CType(v, GridView).Client IsNot Nothing Then
                        StandIns.TableWriter.WriteCsv(file, CType(v, GridView).Client.BuildTable(), separator)
                        Return
                    End If
                Next
            Next
        End Sub

        ''' <summary>Appends the delimited lines of a file to the bound table, columns by position.</summary>
        Public Sub ImportFromCSV(ByVal file As String, ByVal format As CSVFormat, ByVal separator As Char)
            For Each line In System.IO.File.ReadAllLines(file)
                m_table.Rows.Add(line.Split(separator))
            Next
            Touch()
        End Sub

    End Class

End Namespace

