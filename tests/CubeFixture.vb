Imports System.Linq

''' <summary>Opens the pivot window the way a COM caller does, on a small table of sales.</summary>
Public Module CubeFixture

    ''' <summary>Six sales over two years: region, produit, date, ca, qte.</summary>
    Public Function SampleTable() As DataTable
        Dim ds As New DataSet
        Dim t = ds.Tables.Add("ventes")
        t.Columns.Add("region", GetType(String))
        t.Columns.Add("produit", GetType(String))
        t.Columns.Add("date", GetType(Date))
        t.Columns.Add("ca", GetType(Double))
        t.Columns.Add("qte", GetType(Double))
        t.Rows.Add("Nord", "A", #1/15/2024#, 10, 1)
        t.Rows.Add("Nord", "B", #2/15/2024#, 20, 2)
        t.Rows.Add("Sud", "A", #1/20/2025#, 5, 3)
        t.Rows.Add("Sud", "B", #3/20/2025#, 7, 4)
        t.Rows.Add("Sud", "A", #2/20/2024#, 1, 5)
        t.Rows.Add("Est", "B", #2/10/2025#, 100, 6)
        Return t
    End Function

    ''' <summary>A new window on the sample data with the given name=value settings, not yet shown.</summary>
    Public Function NewCube(ParamArray settings As String()) As sg_cube
        Dim c As New sg_cube
        c.p_DataTable = SampleTable()
        c.p_modale = "NON"
        For Each s In settings
            Dim i = s.IndexOf("="c)
            CallByName(c, s.Substring(0, i), CallType.Let, s.Substring(i + 1))
        Next
        Return c
    End Function

    ''' <summary>charge() on the sample data, modeless unless the settings say otherwise.</summary>
    Public Function Charge(ParamArray settings As String()) As sg_cube
        Dim c = NewCube(settings)
        c.charge()
        Return c
    End Function

    ''' <summary>The grid's table as text rows.</summary>
    Public Function Grid(c As sg_cube) As List(Of String())
        Return c.sg_pivot.BuildTable()
    End Function

    ''' <summary>The data row of the grid's table whose first cell is first.</summary>
    Public Function Line(c As sg_cube, first As String) As String()
        Return Grid(c).First(Function(r) r(0) = first)
    End Function

    ''' <summary>Closes a window if a test left it open.</summary>
    Public Sub Close(c As sg_cube)
        If Not c.IsDisposed Then c.ferme()
    End Sub

End Module
