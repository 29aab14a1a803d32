Imports System.IO
Imports System.Linq
Imports Xunit
Imports ContourComponents.OLAP

' The settings charge() and lecture() read, set as name=value like a caller, checked in the grid.
Public Class SettingsTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "settings_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Unlike MenuTests, this class creates its folder in the constructor.
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function Column(c As sg_cube, i As Integer) As String()
        ' Takes the cell at index i of every grid row, header rows included.
        Return Grid(c).Select(Function(r) r(i)).ToArray()
    End Function

    <Fact>
    Public Sub Dimensions_TypeFormatAndNoTotalsFlag()
        ' The parts of a dimension are name!flag!type!format. Produit's flag O removes its Total
        ' column, and the date is shown as yyyy-MM.
        Dim c = Charge("les_dimensions=produit!O!string!", "les_dimensions_inv=date!!date!yyyy-MM", "les_mesures=ca")
        Try
            c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal ' dragged to the columns: no Total column
            Assert.Equal({"produit", "A", "B"}, Grid(c)(0))
            ' Two rows show 2024-02: the format changes the label, not the grouping of distinct
            ' dates.
            Assert.Equal({"2024-01", "2024-02", "2024-02", "2025-01", "2025-02", "2025-03", "Total"}, Column(c, 0).Skip(2))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Dimensions_BooleenDoubleAndUnknownTypeWords()
        Dim c = NewCube("les_dimensions=qte!!double!0.0,region!!texte!", "les_dimensions_inv=promo!!BOOLEEN!", "les_mesures=ca")
        ' The computed column promo, true when qte is above 3, is added before charge() so the
        ' cube sees it.
        c.p_DataTable.Columns.Add("promo", GetType(Boolean), "qte > 3")
        c.charge()
        Try
            Dim v = c.sg_pivot.View
            ' The type words are read in any case: BOOLEEN gives Boolean, double gives Double, and
            ' the unknown word texte falls back to Default.
            Assert.Equal("Boolean Double Default", String.Join(" ", {"promo", "qte", "region"}.Select(Function(n) v.Dims(n).FieldType)))
            v.Dims("qte").Axis = DimAxis.Horizontal
            Assert.Equal({"qte", "1.0", "2.0", "3.0", "4.0", "5.0", "6.0", "Total"}, Grid(c)(0))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Measures_FormatAndMinMaxCount()
        ' The parts of a measure are name!format!aggregate. Qté has no format, so it takes
        ' format_defaut "#0.0". Date is counted with format "0".
        Dim c = Charge("les_dimensions_inv=region", "les_mesures=ca!0.00!min,qte!!MAX,date!0!count", "format_defaut=#0.0")
        Try
            ' For Nord, the lowest CA is 10, the highest Qté is 2 and there are 2 rows. Over all
            ' regions: 1, 6 and 6 rows.
            Assert.Equal({"Nord", "10.00", "2.0", "2"}, Line(c, "Nord"))
            Assert.Equal({"Total", "1.00", "6.0", "6"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Formulas_EachKindComputedAndFormatted()
        ' Formula names and formulas are matched by position. Inside if(), ¤ separates the
        ' arguments, because "," separates the formulas and "!" separates the parts of a formula.
        Dim c = Charge("les_dimensions_inv=region", "les_mesures=ca,qte", "les_champs_formules=rd,ru,av,nb,mi,ratio",
                       "les_formules=rankdown!ca!0,rankup!ca,avg!ca!0.000,count!ca!0,min!ca,if(qte>3¤ca/qte¤0)!!0.0000")
        Try
            ' Nord's CA is 30. It ranks second both from the top (Est 100) and from the bottom
            ' (Sud 13). Its average is 30 / 2 = 15.000. Its Qté of 3 is not above 3, so the ratio
            ' is 0.0000.
            Assert.Equal({"Nord", "30.00", "3.00", "2", "2.00", "15.000", "2", "10.00", "0.0000"}, Line(c, "Nord"))
            ' On the Total row: the average is 143 / 6 = 23.833, the ratio is 143 / 21 = 6.8095
            ' and both ranks are 1.
            Assert.Equal({"Total", "143.00", "21.00", "1", "1.00", "23.833", "6", "1.00", "6.8095"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub SafeValOfPrev_ChangeOnTheSameMonthOfThePreviousYear()
        ' "ym": read in either case. Columns 2024-1, 2024-2, 2024, 2025-1, 2025-2, 2025-3, 2025, total.
        Dim c = Charge("les_dimensions_inv=region", "le_champ_date=date", "le_type_date=ym", "les_mesures=ca",
                       "les_champs_formules=evol", "les_formules=safevalofprev!ca")
        Try
            ' last is the final vertical section, the row of all regions.
            Dim v = c.sg_pivot.View, f = v.Facts("evol"), last = v.VerticalAxis.Length - 1
            ' Only the first seven columns are read; the grand-total column is left out.
            Dim evol = Enumerable.Range(0, 7).Select(Function(i) Math.Round(v.Cell(i, last).GetValue(f).Value, 4)).ToArray()
            ' 2024 has no earlier year, so its changes are 0. January 2025 compares 5 with 10:
            ' -0.5. March 2025 has no March 2024, so 0. The year compares 112 with 31.
            Assert.Equal({0, 0, 0, (5 - 10) / 10, Math.Round((100 - 21) / 21, 4), 0, Math.Round((112 - 31) / 31, 4)}, evol)
            ' Spaces are removed before comparing the formatted percent text.
            Assert.Equal("-50.00%", Grid(c).Last()(2 + 2 * 3 + 1).Replace(" ", ""))
            ' A negative value is coloured salmon, a positive one blue, and zero gets no colour.
            Assert.Equal({Color.LightSalmon, Color.LightBlue, Color.Empty}, {-0.5, 0.1, 0}.Select(Function(x) f.Stylesheet.BackColorFor(x)))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub TypesMesures_ColourTheNamedFactBySign()
        ' Only the fact named in les_types_mesures, marge, is coloured by its sign.
        Dim c = Charge("les_dimensions_inv=region", "les_mesures=ca,qte", "les_champs_formules=marge", "les_formules=ca-10*qte", "les_types_mesures=marge")
        Try
            Dim v = c.sg_pivot.View
            Dim colour = Function(fact As String, row As Integer) v.Facts(fact).Stylesheet.BackColorFor(v.Cell(0, row).GetValue(v.Facts(fact)).Value)
            ' Each region's marge is ca - 10 * qte: Est 100 - 60 = 40, Nord 30 - 30 = 0, Sud 13 -
            ' 120 = -107.
            Assert.Equal({Color.LightBlue, Color.Empty, Color.LightSalmon}, {colour("marge", 0), colour("marge", 1), colour("marge", 2)}) ' 40, 0, -107
            Assert.Equal(Color.Empty, colour("ca", 0))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub DateTypes_DateOnTheRowsAndItsPartsOnTheColumns()
        ' Values of the column dims; YMW's second one holds months (named Trimestre by the code).
        For Each t In {"YM:2024 2025|1 2 3", "YQMW:2024 2025|1|1 2 3|3 4 7 8 12", "YQM:2024 2025|1|1 2 3",
                       "YMW:2024 2025|1 2 3|3 4 7 8 12", "YW:2024 2025|3 4 7 8 12", "MW:1 2 3|3 4 7 8 12", "Y:2024 2025"}
            ' The letters of le_type_date choose the date parts put on the columns; the date
            ' itself is the only row dimension.
            Dim c = Charge("le_champ_date=date", "le_type_date=" & t.Split(":"c)(0), "les_mesures=ca")
            Try
                Dim v = c.sg_pivot.View
                Assert.Equal("date", v.VerticalAxis.Dims.Single().Name)
                Assert.Equal(t.Split(":"c)(1), String.Join("|", v.HorizontalAxis.Dims.Select(Function(d) String.Join(" ", d.CubeDim.Values))))
            Finally
                Close(c)
            End Try
        Next
    End Sub

    <Fact>
    Public Sub Ouvert_CollapsesTheNthOutsideAndHorizontalDim()
        Dim c = Charge("les_dimensions=produit,region", "le_champ_date=date", "le_type_date=YQM", "les_mesures=ca", "ouvert_v=1", "ouvert_h=2")
        Try
            ' Both dimensions are moved to the rows, so ouvert_v and ouvert_h act on a layout with
            ' date parts on the columns.
            c.sg_pivot.View.Dims("produit").Axis = DimAxis.Vertical
            c.sg_pivot.View.Dims("region").Axis = DimAxis.Vertical
            ' Column 0 lists the Annee and Trimestre header rows and only the produit values; no
            ' region or Mois level shows.
            Assert.Equal({"Annee", "Trimestre", "produit", "A", "B", "Total"}, Column(c, 0))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub HeaderTextAndTitle()
        Dim c = Charge("les_mesures=ca", "p_texte_entete=  Exercice 2024 ", "le_titre=Ventes")
        Try
            Assert.True(c.sg_pivot.Header.Visible)
            ' The header text is stored trimmed.
            Assert.Equal("Exercice 2024", c.sg_pivot.Header.Text(0))
            Assert.Equal("Ventes", c.sg_pivot.TitleSettings.Text)
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Frooze_LocksMenusAndGrid_DemiFroozeHidesItems()
        ' The lower-case o is accepted as the frooze flag.
        Dim c = Charge("les_mesures=ca", "p_frooze=o")
        Try
            Assert.All({c.OutilsToolStripMenuItem, c.TreeViewToolStripMenuItem, c.SauvegardeToolStripMenuItem, c.LectureToolStripMenuItem}, Sub(m) Assert.False(m.Enabled))
            Dim g = c.sg_pivot
            Assert.False(g.AllowPivot OrElse g.AllowDimOutside OrElse g.AllowDrop OrElse g.FactsList.AllowFilter OrElse g.DimFilter.AllowFilter)
            ' Printing and exports stay enabled under frooze, and the advanced filters stay
            ' available.
            Assert.True(c.ImprexportToolStripMenuItem.Enabled AndAlso c.FiltresAvancésToolStripMenuItem.Available)
        Finally
            Close(c)
        End Try
        c = Charge("les_mesures=ca", "p_demi_frooze=O")
        Try
            ' Demi-frooze hides these items by making them unavailable, where frooze disables
            ' menus.
            Assert.All({c.SuppressionFiltresToolStripMenuItem, c.formatdonnee1, c.FormatEtDonnéesToolStripMenuItem, c.FiltresAvancésToolStripMenuItem}, Sub(m) Assert.False(m.Available))
            ' Under demi-frooze the tools menu stays enabled and pivoting stays allowed.
            Assert.True(c.OutilsToolStripMenuItem.Enabled AndAlso c.CréationFormuleToolStripMenuItem.Available AndAlso c.sg_pivot.AllowPivot)
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Filter_KeepsOnlyTheListedValues()
        ' Filter dimensions are separated by ","; their value lists follow in the same order, with
        ' "!" between values. The case of nord and SUD does not have to match the data.
        Dim c = Charge("les_dimensions_inv=region", "le_champ_date=date", "le_type_date=YM", "les_mesures=ca",
                       "p_dim_filtre=region,annee", "p_val_filtre=nord!SUD,2024")
        Try
            ' Skip(3) passes the header rows.
            Assert.Equal({"Nord", "Sud", "Total"}, Column(c, 0).Skip(3).Distinct())
            Assert.Equal({"Annee", "", "2024", "Total"}, Grid(c)(0).Distinct())
            ' 31.00 is the 2024 CA of Nord and Sud, against 143.00 with no filter.
            Assert.Equal("31.00", Line(c, "Total").Last())
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Look_SavedLayoutOnTheNewData()
        Dim look = Path.Combine(dir, "ventes.cubes").Replace("/", "\") ' a Windows caller's path (MONO_IOMAP)
        Dim a = Charge("les_dimensions=produit", "les_dimensions_inv=region", "les_mesures=ca,qte")
        a.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
        ' The layout saved next has produit on the columns and Qté not engaged.
        a.sg_pivot.View.Facts("qte").Engaged = False
        MicroCube.SaveMetadata(a.sg_pivot.View.Cube, look)
        Close(a)
        Dim c = NewCube("les_dimensions=produit", "les_dimensions_inv=region", "les_mesures=ca,qte", "le_titre=Autre", "p_look=" & look)
        ' The Ouest row is added before charge(), so it is part of the new data that the layout is
        ' applied to.
        c.p_DataTable.Rows.Add("Ouest", "A", #3/1/2024#, 50, 1)
        c.charge()
        Try
            Assert.Equal({"produit", "A", "B", "Total"}, Grid(c)(0))
            Assert.Equal({"Ouest", "50.00", "", "50.00"}, Line(c, "Ouest"))
            ' With a layout file, the title shown is the file name rather than le_titre.
            Assert.Equal("ventes.cubes", c.sg_pivot.TitleSettings.Text)
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub OnExporte_SavesTheCubeAndClosesUnseen()
        Dim file = Path.Combine(dir, "ventes.cube")
        ' p_on_exporte asks charge() to save the cube to p_nom_fichier, and p_modale is left
        ' empty.
        Dim c = NewCube("les_dimensions_inv=region", "les_mesures=ca", "p_on_exporte=O", "p_nom_fichier=" & file, "p_modale=")
        Dim seen = False
        AddHandler c.Shown, Sub() seen = True
        c.charge()
        ' The form is disposed without Shown firing, so it was never displayed.
        Assert.True(c.IsDisposed AndAlso Not seen)
        Dim saved = CType(MicroCube.LoadCube(file).Cube.Slices(0).Views(0), GridView).Client
        ' Reading the file back gives the saved grid, whose last row totals 143.00.
        Assert.Equal({"Total", "143.00"}, saved.BuildTable().Last())
    End Sub

    <Fact>
    Public Sub Lecture_ShowsTheSavedCube_WithLook_AndNothingWithoutFile()
        Dim file = Path.Combine(dir, "ventes.cube"), look = Path.Combine(dir, "qte.cubes")
        Dim a = Charge("les_dimensions=produit", "les_dimensions_inv=region", "les_mesures=ca,qte")
        a.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
        ' The cube file keeps both facts. The layout saved after it keeps only Qté, because ca is
        ' disengaged.
        MicroCube.SaveCube(a.sg_pivot.View.Cube, file)
        a.sg_pivot.View.Facts("ca").Engaged = False
        MicroCube.SaveMetadata(a.sg_pivot.View.Cube, look)
        Close(a)
        For Each lk In {"", look}
            Dim c = NewCube("p_nom_fichier=" & file, "p_look=" & lk)
            c.lecture()
            Try
                Assert.True(c.Visible)
                Assert.Equal({"produit", "A", "B", "Total"}, Grid(c)(0).Distinct())
                ' Without a layout, A shows 10 + 6 = 16 and 1 + 8 = 9, B shows 127 and 12, and the
                ' totals are 143 and 21. The layout leaves only Qté: 9, 12, 21.
                Assert.Equal(If(lk = "", {"Total", "16.00", "9.00", "127.00", "12.00", "143.00", "21.00"}, {"Total", "9.00", "12.00", "21.00"}), Line(c, "Total"))
            Finally
                c.ferme()
            End Try
            ' ferme() both closes the window and disposes it.
            Assert.True(c.IsDisposed)
        Next
        Dim none = NewCube("p_nom_fichier=")
        ' With no file name, lecture() shows no window.
        none.lecture()
        Assert.False(none.Visible)
        none.Dispose()
    End Sub

    <Fact>
    Public Sub Modale_ByDefaultChargeReturnsOnceTheWindowCloses()
        ' The properties are set directly, with no p_modale, so charge() shows the window modally
        ' and blocks.
        Dim c As New sg_cube With {.p_DataTable = SampleTable(), .les_dimensions_inv = "region", .les_mesures = "ca"}
        Dim modal = False
        Answer(Sub(f)
                   ' The answer runs inside the modal loop. It checks that the new form is the
                   ' cube itself, that it is modal and that it already shows the total, then
                   ' closes it so charge() can return.
                   modal = f Is c AndAlso c.Modal AndAlso Line(c, "Total")(1) = "143.00"
                   f.Close()
               End Sub)
        c.charge()
        Assert.True(modal AndAlso c.IsDisposed)
        ' With p_modale=NON, charge() returns while the window stays open and not modal.
        c = Charge("les_mesures=ca", "p_modale=NON")
        Dim shown = c.Visible AndAlso Not c.Modal
        Close(c)
        Assert.True(shown)
    End Sub

    <Fact>
    Public Sub WrongOrEmptySettings_LeaveTheWindowWorking()
        ' Unknown type word and flag, lower-case date code, ouvert past the end, values without dims.
        Dim c = Charge("les_dimensions_inv=region!!texte!", "les_mesures=ca!!moyenne", "le_champ_date=date", "le_type_date=yqm",
                       "ouvert_h=3", "ouvert_v=2", "p_val_filtre=Nord", "p_frooze=N")
        Try
            Assert.Equal({"region", "Est", "Nord", "Sud", "Total"}, Column(c, 0))
            ' The bad settings leave the data whole: the CA total is still 143.00.
            Assert.Equal("143.00", Line(c, "Total")(1))
            Assert.True(c.OutilsToolStripMenuItem.Enabled AndAlso c.sg_pivot.AllowPivot)
        Finally
            Close(c)
        End Try
        ' A filter on a dim the cube lacks: a message, then the unfiltered grid.
        Answer(PressButton("OK"))
        c = Charge("les_dimensions_inv=region", "les_mesures=ca", "p_dim_filtre=pays", "p_val_filtre=France")
        Try
            Assert.Equal({"Total", "143.00"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
        ' With no settings at all, the window opens with no visible facts.
        c = Charge() ' nothing set: an empty grid
        Try
            Assert.True(c.Visible AndAlso c.sg_pivot.View.VisibleFacts.Count = 0)
        Finally
            Close(c)
        End Try
    End Sub

End Class
