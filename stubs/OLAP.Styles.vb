' Stand-in for ContourComponents.OLAP (a pivot grid library that no registry serves): the styles,
' stylesheets and style rules that colour the grid's cells.
Imports System.ComponentModel

Namespace ContourComponents.OLAP

    Public Enum ComparisonOperator
        Equal
        NotEqual
        LessThan
        LessOrEqual
        GreaterThan
        GreaterOrEqual
    End Enum

    Public Class ComparatorCondition
        Public Property [Operator] As ComparisonOperator
        Public Property Value As Object
        ''' <summary>Whether a cell value meets the condition.</summary>
        Public Function Holds(ByVal v As Double) As Boolean
            Dim x = CDbl(Value)
            Select Case [Operator]
                Case ComparisonOperator.Equal : Return v = x
                Case ComparisonOperator.NotEqual : Return v <> x
                Case ComparisonOperator.LessThan : Return v < x
                Case ComparisonOperator.LessOrEqual : Return v <= x
                Case ComparisonOperator.GreaterThan : Return v > x
                Case Else : Return v >= x
            End Select
        End Function
    End Class

    Public Class ContourStyle
        Public Property Name As String
        Public Property BackColor As Color = Color.Empty
        Public Property Font As Font
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>A style and the condition under which it colours a cell; the condition is copied.</summary>
    Public Class StyleRule
        Public Property Style As ContourStyle
        Public Property Condition As ComparatorCondition
        Public Sub New()
        End Sub
        Public Sub New(ByVal style As ContourStyle, ByVal condition As ComparatorCondition)
            Me.Style = style
            Me.Condition = New ComparatorCondition With {.Operator = condition.Operator, .Value = condition.Value}
        End Sub
    End Class

    Public Class ContourStyles
        Inherits List(Of ContourStyle)
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As ContourStyle
            Get
                Return Me.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class ContourStyleHolder
        Inherits DesignComponent
        Public ReadOnly Property Styles As New ContourStyles
        ''' <summary>Adds the standard styles that are not there yet.</summary>
        Public Sub PopulateWithStandardStyles(ByVal keepExisting As Boolean)
            For Each name In {"Normal", "Total", "Header"}
                If Styles(name) Is Nothing Then Styles.Add(New ContourStyle(name))
            Next
        End Sub
    End Class

    Public Class ContourStylesheet
        Inherits DesignComponent
        Public ReadOnly Property Rules As New List(Of StyleRule)
        Public Property StyleHolder As ContourStyleHolder
        ''' <summary>The back colour of the first rule whose condition holds for the value.</summary>
        Friend Function BackColorFor(ByVal v As Double) As Color
            For Each r In Rules
                If r.Condition IsNot Nothing AndAlso r.Style IsNot Nothing AndAlso r.Condition.Holds(v) Then Return r.Style.BackColor
            Next
            Return Color.Empty
        End Function
    End Class

End Namespace
