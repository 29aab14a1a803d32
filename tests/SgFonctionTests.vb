Imports Xunit

Public Class SgFonctionTests

    Private ReadOnly f As New sg_fonction()

    ''' <summary>fn's result, failing the test rather than waiting when fn hangs or asks something.</summary>
    Private Shared Function Within(Of T)(fn As Func(Of T)) As T
        Dim task = Threading.Tasks.Task.Run(fn)
        Assert.True(task.Wait(5000), "no answer within 5 s")
        Return task.Result
    End Function

    <Fact>
    Public Sub Entry_GivesTheFieldAtAPosition()
        Assert.Equal("bc", f.entry("a|bc|d", "2"))
        Assert.Equal("d", f.entry("a|bc|d", "3"))
        Assert.Equal("", f.entry("a|bc|d", "4"))
        Assert.Equal("y", f.entry("x;;y", "2", ";;"))
    End Sub

    <Fact>
    Public Sub NumEntries_CountsTheFields()
        Assert.Equal(3, f.num_entries("a|b|c"))
        Assert.Equal(2, f.num_entries("a,b", ","))
        Assert.Equal(1, f.num_entries(""))
        ' An empty separator stands for "|", as in lookup.
        Assert.Equal(2, Within(Function() f.num_entries("a|b", "")))
    End Sub

    <Fact>
    Public Sub Lookup_GivesThePositionIgnoringCase()
        Assert.Equal(2L, f.lookup("a|b|c", "B"))
        Assert.Equal(3L, f.lookup("Nord,Sud,Est", "est", ","))
        Assert.Equal(0L, f.lookup("a|b|c", "z"))
    End Sub

    <Fact>
    Public Sub LaPolice_ReadsNameSizeAndStyle()
        Dim p = f.la_police("Arial,12,gras")
        Assert.Equal("Arial", p.OriginalFontName)
        Assert.Equal(12.0F, p.Size)
        Assert.True(p.Bold)
        Assert.Equal(GraphicsUnit.Point, p.Unit)

        ' Without a name: the generic sans-serif family, in points.
        p = f.la_police("14,italique")
        Assert.Equal(FontFamily.GenericSansSerif.Name, p.FontFamily.Name)
        Assert.Equal(FontStyle.Italic, p.Style)

        ' A size of 0, or none, becomes 10.
        Assert.Equal(10.0F, f.la_police("Arial,0").Size)
        Assert.Equal(10.0F, Within(Function() f.la_police("Arial")).Size)
    End Sub

    <Fact>
    Public Sub LaPolice_TakesAnyOtherWordAsTheFontName()
        Assert.Equal("Zorglub", f.la_police("Zorglub,12").OriginalFontName)
        ' The last word wins.
        Assert.Equal("Arial", f.la_police("12,Zorglub,Arial").OriginalFontName)
    End Sub

End Class
