' Stand-in for ContourComponents.OLAP (an OLAP cube library that no registry serves): MicroCube saves
' and loads cubes (.cube: data and metadata; .cubes: metadata alone) in an XML format of its own.

Namespace ContourComponents.OLAP

    Public Class MicroCube
        Public Property Cube As ContourCube

        Public Shared Function LoadCube(ByVal file As String) As MicroCube
            Throw New NotImplementedException("issue 4: Lecture")
        End Function
        Public Shared Function LoadMetadata(ByVal file As String) As MicroCube
            Throw New NotImplementedException("issue 4: Lecture")
        End Function
        Public Shared Sub SaveCube(ByVal cube As ContourCube, ByVal file As String)
            Throw New NotImplementedException("issue 4: Sauvegarde")
        End Sub
        Public Shared Sub SaveMetadata(ByVal cube As ContourCube, ByVal file As String)
            Throw New NotImplementedException("issue 4: Sauvegarde")
        End Sub
        Friend Shared Function ReadData(ByVal file As String) As DataTable
            Throw New NotImplementedException("issue 4: Lecture")
        End Function
    End Class

End Namespace
