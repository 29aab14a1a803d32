' Stand-in for ContourComponents.OLAP (a pivot grid library that no registry serves): the grid's PDF
' and print reports and its header/footer and style editors.
Imports System.ComponentModel

Namespace ContourComponents.OLAP

    Public Class ContourPDFReport
        Inherits Component
        Implements ISupportInitialize
        Public Property Grid As ContourGrid
        Public Sub ShowReportPageSetup()
        End Sub
        Public Sub Export(ByVal file As String)
            Throw New NotImplementedException("issue 4: Export PDF")
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ReportPageSettings
        Public Property Color As Boolean
        Public Property Landscape As Boolean
    End Class

    Public Class ContourPrintReport
        Inherits Component
        Implements ISupportInitialize
        Public Property Grid As ContourGrid
        Public ReadOnly Property PageSettings As New ReportPageSettings
        Public Sub ShowPreview()
            Throw New NotImplementedException("issue 4: Impression")
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ContourHeaderFooterEditor
        Inherits Component
        Implements ISupportInitialize
        Public Property Caption As String
        Public Property EditValue As Object
        Public Property EnabledPages As Integer
        Public Sub Run(ByVal target As Object)
            Throw New NotImplementedException("issue 5: editors")
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ContourStyleEditor
        Inherits ContourHeaderFooterEditor
    End Class

End Namespace
