Imports System.Globalization
Imports System.IO
Imports System.Linq

' Plays the COM caller: loads a ";"-separated file into a DataTable, sets the sg_cube properties
' given as name=value arguments and opens the window.
'   Example.exe ventes.csv les_dimensions=produit les_mesures=ca,qte ...   -> charge()
'   Example.exe lecture p_nom_fichier=ventes.cube ...                       -> lecture()
Module Program

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: Example.exe (data.csv | lecture) [property=value ...]")
            Return 2
        End If
        Dim cube As New sg_cube()
        Dim lecture = args(0) = "lecture"
        If Not lecture Then cube.p_DataTable = ReadTable(args(0))
        For Each a In args.Skip(1)
            Dim i = a.IndexOf("="c)
            If i < 1 Then
                Console.Error.WriteLine("not a name=value argument: " & a)
                Return 2
            End If
            CallByName(cube, a.Substring(0, i), CallType.Let, a.Substring(i + 1))
        Next
        If lecture Then cube.lecture() Else cube.charge()
        Return 0
    End Function

    ' The first line names the columns. A column whose values are all numbers (invariant culture)
    ' is Double, one whose values are all yyyy-MM-dd dates is Date, any other is String.
    Function ReadTable(path As String) As DataTable
        Dim lines = File.ReadAllLines(path).Where(Function(l) l <> "").ToArray()
        Dim names = lines(0).Split(";"c)
        Dim rows = lines.Skip(1).Select(Function(l) l.Split(";"c)).ToArray()
        Dim inv = CultureInfo.InvariantCulture
        Dim d As Double, t As Date
        Dim table As New DataTable("table_cube")
        For c = 0 To names.Length - 1
            Dim col = c
            Dim type = GetType(String)
            If rows.All(Function(r) Double.TryParse(r(col), NumberStyles.Float, inv, d)) Then
                type = GetType(Double)
            ElseIf rows.All(Function(r) Date.TryParseExact(r(col), "yyyy-MM-dd", inv, DateTimeStyles.None, t)) Then
                type = GetType(Date)
            End If
            table.Columns.Add(names(c), type)
        Next
        For Each r In rows
            Dim values(names.Length - 1) As Object
            For c = 0 To names.Length - 1
                Dim type = table.Columns(c).DataType
                If type Is GetType(Double) Then
                    values(c) = Double.Parse(r(c), NumberStyles.Float, inv)
                ElseIf type Is GetType(Date) Then
                    values(c) = Date.ParseExact(r(c), "yyyy-MM-dd", inv)
                Else
                    values(c) = r(c)
                End If
            Next
            table.Rows.Add(values)
        Next
        Dim data As New DataSet()
        data.Tables.Add(table)
        Return table
    End Function

End Module
