Imports System.Linq
Imports System.Reflection
Imports Xunit
Imports ContourComponents.OLAP

' Outils menu, the grid's context menu and mouse. By region: ca Est 100, Nord 30, Sud 13 (143);
' qte Est 6, Nord 3, Sud 12. By produit A/B: Nord ca 10/20 qte 1/2; Sud ca 6/7 qte 8/4; Est B 100/6.
Public Class ToolsTests

    ''' <summary>Charges produit outside, region on rows, ca and qte, then more (space-separated); runs act.</summary>
    Private Shared Sub Run(more As String, act As Action(Of sg_cube))
        ' The extra arguments from more are appended after the three fixed ones;
        ' RemoveEmptyEntries makes an empty more, or doubled spaces, add nothing.
        Dim c = Charge({"les_dimensions=produit", "les_dimensions_inv=region", "les_mesures=ca,qte"}.Concat(more.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).ToArray())
        ' Close(c) sits in Finally, so it runs even when an assertion inside act throws, and the
        ' next Run starts after this cube whatever the outcome.
        Try
            act(c)
        Finally
            Close(c)
        End Try
    End Sub

    ''' <summary>The grid's first column, then "=" and the Total row's first value.</summary>
    Private Shared Function Shown(c As sg_cube) As String
        ' Index 1 skips the row label that Line puts first. With rows region, Est, Nord, Sud and
        ' Total, and a Total row whose first value is ca 143.00, this gives
        ' "region,Est,Nord,Sud,Total=143.00".
        Return String.Join(",", Grid(c).Select(Function(r) r(0))) & "=" & Line(c, "Total")(1)
    End Function

    ''' <summary>
    ''' A click or double-click on the grid at LayoutPoint(kind, key); kind "": an empty corner.
    ''' With dropKind, the button goes up at LayoutPoint(dropKind, dropKey): a drag.
    ''' </summary>
    Private Shared Sub Mouse(c As sg_cube, kind As String, key As String, Optional dbl As Boolean = False, Optional right As Boolean = False,
                             Optional dropKind As String = Nothing, Optional dropKey As String = Nothing)
        Dim g = c.sg_pivot
        ' kind "" aims 5 pixels in from the bottom-right of the client area, the spot these tests
        ' use as the grid's empty corner.
        Dim p = If(kind = "", New Point(g.ClientSize.Width - 5, g.ClientSize.Height - 5), g.LayoutPoint(kind, key))
        ' Without dropKind the button goes up where it went down, giving a plain click; otherwise
        ' it goes down at p and up at q, giving a drag.
        Dim q = If(dropKind Is Nothing, p, g.LayoutPoint(dropKind, dropKey))
        ' Point.Empty is refused at both ends, so a target that LayoutPoint gave as empty never
        ' turns into a silent click at the origin.
        Assert.NotEqual(Point.Empty, p)
        Assert.NotEqual(Point.Empty, q)
        Dim f = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim button = If(right, MouseButtons.Right, MouseButtons.Left)
        ' The non-public handlers are reached through reflection. They run down, then up, then
        ' OnDoubleClick, so a double-click reaches the grid with the press already finished.
        GetType(ContourGrid).GetMethod("OnMouseDown", f).Invoke(g, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
        GetType(ContourGrid).GetMethod("OnMouseUp", f).Invoke(g, {New MouseEventArgs(button, 1, q.X, q.Y, 0)})
        If dbl Then GetType(ContourGrid).GetMethod("OnDoubleClick", f).Invoke(g, {EventArgs.Empty})
    End Sub

    ''' <summary>Runs act; each modal window it opens goes to answer (default: closed). Gives their texts.</summary>
    Private Shared Function Modals(act As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        ' Forms already open before act go into seen and are never reported. seen.Add in the tick
        ' filter also reports each new modal only once, even if it is still visible on a later
        ' tick.
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim texts As New List(Of String)
        ' act runs on this thread. While a dialog's ShowDialog runs its own message loop, this
        ' WinForms timer still ticks every 100 ms, so the handler can answer the dialog and let
        ' act return. Disposal stops the ticks.
        Using t As New System.Windows.Forms.Timer With {.Interval = 100}
            ' The first ToList snapshots OpenForms before Answered closes anything, so the
            ' collection is not changed mid-enumeration. The second ToList makes Answered run on
            ' this tick.
            AddHandler t.Tick, Sub() texts.AddRange(Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso seen.Add(x)).ToList().Select(Function(f) Answered(f, answer)).ToList())
            t.Start()
            act()
        End Using
        Return texts
    End Function

    ''' <summary>A message box's text (Mono's field) or the title; then answer (else Close) acts.</summary>
    Private Shared Function Answered(f As Form, answer As Action(Of Form)) As String
        ' Mono's message box keeps its text in a private msgbox_text field. Any other form falls
        ' back to its title, as the editor windows do.
        Dim msg = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim text = If(msg Is Nothing, f.Text, CStr(msg.GetValue(f)))
        ' The text is read before the form is answered, because answering closes it.
        If answer Is Nothing Then f.Close() Else answer(f)
        Return text
    End Function

    ''' <summary>
    ''' State shared across the thread: Grab writes it on a timer tick, and the test reads it after
    ''' Modals returns. Each Grab overwrites the last value.
    ''' </summary>
    Private Shared grabbed As Object

    ''' <summary>For an editor: keeps its PropertyGrid's object, closes it.</summary>
    Private Shared Sub Grab(f As Form)
        ' Single fails the test unless the editor holds exactly one PropertyGrid.
        grabbed = AllControls(f).OfType(Of PropertyGrid)().Single().SelectedObject
        f.Close()
    End Sub

    ''' <summary>For the dim filter window: unchecks Nord, presses OK.</summary>
    Private Shared Sub UncheckNord(f As Form)
        Dim list = AllControls(f).OfType(Of CheckedListBox)().Single()
        ' If "Nord" is not among the items, IndexOf gives -1 and SetItemChecked throws.
        list.SetItemChecked(list.Items.IndexOf("Nord"), False)
        FindButton(f, "OK").PerformClick()
    End Sub

    ''' <summary>The one message box a click shows, answered OK.</summary>
    Private Shared Function Message(b As Button) As String
        ' Single also asserts that the click showed exactly one modal window.
        Return Modals(AddressOf b.PerformClick, PressButton("OK")).Single()
    End Function

    ''' <summary>Filtre sur résultat on region: measure, value, type (a radio button), Inversion, Sans tri, Ok.</summary>
    Private Shared Function Fsr(c As sg_cube, fact As String, value As String, mode As RadioButton, Optional inv As Boolean = False, Optional nosort As Boolean = False) As String
        c.FiltreSurRésultatToolStripMenuItem.PerformClick()
        c.liste_facts.Text = fact : c.liste_dims.Text = "region" : c.valeur.Text = value
        mode.Checked = True : c.Inversion.Checked = inv : c.sanstri.Checked = nosort
        ' An empty list means Ok raised no message box, so the inputs were accepted.
        Assert.Empty(Modals(AddressOf c.Bok1.PerformClick))
        ' Only the part before "=" is kept: the row labels. For example, "region,Sud,Est,Total".
        Return Shown(c).Split("="c)(0)
    End Function

    ''' <summary>Filtres avancés on a dim: contains, starts with, at or above, at or below, inv_filtre, Ok.</summary>
    Private Shared Function Fa(c As sg_cube, d As String, has As String, starts As String, from As String, upTo As String, Optional inv As Boolean = False) As String
        c.FiltresAvancésToolStripMenuItem.PerformClick()
        c.liste_dims_filtre.Text = d : c.contient_filtre.Text = has : c.commence_filtre.Text = starts
        c.Sup_filtre.Text = from : c.inf_filtre.Text = upTo : c.inv_filtre.Checked = inv
        Assert.Empty(Modals(AddressOf c.bok_filtre.PerformClick))
        Return Shown(c)
    End Function

    <Fact>
    Public Sub AnnulationDeTousLesFiltres_ShowsEveryValueAgain()
        ' Filtered to Nord and Sud with produit A, the ca of A is Nord 10 plus Sud 6, which gives
        ' 16.
        Run("p_dim_filtre=region,produit p_val_filtre=Nord!Sud,A", Sub(c)
            Assert.Equal("region,Nord,Sud,Total=16.00", Shown(c))
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            ' Once the filters are removed, all regions are back: 100 + 30 + 13 = 143.
            Assert.Equal("region,Est,Nord,Sud,Total=143.00", Shown(c))
        End Sub)
    End Sub

    <Fact>
    Public Sub CreationFormule_PickTestOkAddsTheFact_AnnulationCloses()
        Run("", Sub(c)
            c.CréationFormuleToolStripMenuItem.PerformClick()
            ' Bok stays disabled until btest has passed a formula.
            Assert.True(c.formules.Visible AndAlso Not c.Bok.Enabled)
            Assert.Equal({"ca", "qte"}, c.liste_des_facts.Items.Cast(Of String)())
            c.le_nom_formule.Text = "prix" : c.le_titre_formule.Text = "Prix moyen"
            ' Selecting ca puts " ca", with its leading space, into la_formule, as the saved
            ' Formula shows.
            c.liste_des_facts.SelectedIndex = 0
            c.la_formule.Text &= " / qte"
            Assert.Empty(Modals(AddressOf c.btest.PerformClick))
            c.Bok.PerformClick()
            Assert.False(c.formules.Visible)
            Assert.Equal(" ca / qte", c.ContourCube1.Facts("prix").Formula)
            Assert.Equal({"region", "ca", "qte", "Prix moyen"}, Grid(c)(0))
            ' Prix moyen for Nord is 30 / 3 = 10, shown without decimals.
            Assert.Equal({"Nord", "30.00", "3.00", "10"}, Line(c, "Nord"))
            c.CréationFormuleToolStripMenuItem.PerformClick()
            c.Bcancel.PerformClick()
            Assert.False(c.formules.Visible)
        End Sub)
    End Sub

    <Fact>
    Public Sub FiltreSurResultat_KeepsTheFirstByAMeasure_ResetCancels()
        Run("", Sub(c)
            ' bpremier 2 keeps the top two by qte (Sud 12, Est 6, Nord 3), listed from largest to
            ' smallest.
            Assert.Equal("region,Sud,Est,Total", Fsr(c, "qte", "2", c.bpremier))
            Assert.Equal({"ca", "qte", "produit", "region"}, c.liste_facts.Items.Cast(Of String)().Concat(c.liste_dims.Items.Cast(Of String)()))
            c.FiltreSurRésultatToolStripMenuItem.PerformClick()
            ' breset hides the panel and brings back every region.
            c.breset.PerformClick()
            Assert.False(c.pfiltre.Visible)
            Assert.Equal("region,Est,Nord,Sud,Total=143.00", Shown(c))
        End Sub)
    End Sub

    <Fact>
    Public Sub FiltresAvances_Contains_AndThePanelsOwnInversionBox()
        Run("", Sub(c)
            ' Contains ignores case: Nord and Sud hold a "d" and Est does not, so ca is 30 + 13 =
            ' 43.
            Assert.Equal("region,Nord,Sud,Total=43.00", Fa(c, "region", "D", "", "", ""))
            Assert.False(c.Pfiltre_avance.Visible)
            c.Inversion.Checked = True ' Filtre sur résultat's box plays no part here
            Assert.Equal("region,Nord,Sud,Total=43.00", Fa(c, "region", "D", "", "", ""))
            ' inv_filtre keeps the regions that do not match, which leaves only Est with 100.
            Assert.Equal("region,Est,Total=100.00", Fa(c, "region", "D", "", "", "", inv:=True))
        End Sub)
    End Sub

    <Fact>
    Public Sub Graphique_EachClickOpensAChartWindowOnThisCube()
        Run("", Sub(c)
            c.GraphiqueToolStripMenuItem.PerformClick()
            c.GraphiqueToolStripMenuItem.PerformClick()
            Dim charts = Application.OpenForms.OfType(Of graphique)().Where(Function(g) g.le_cube Is c).ToList()
            Dim shownOk = charts.Select(Function(g) g.Visible AndAlso Not g.Modal AndAlso g.ChartControl1.Series.Count > 0).ToList()
            ' The windows are closed before the assertion, so a failure does not leave them open.
            charts.ForEach(Sub(g) g.Close())
            Assert.Equal({True, True}, shownOk)
        End Sub)
    End Sub

    <Fact>
    Public Sub ContextMenu_TrierLignesEtColonnes_AnnulerRestores()
        Run("", Sub(c)
            ' The axis is set directly, standing in for a drag to the columns.
            c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal ' dragged to the columns
            ' The key is column, row, fact: the right-click makes this cell current and opens
            ' menucube.
            Mouse(c, "cell", "1,0,qte", right:=True) ' B, Est
            Assert.True(c.menucube.Visible)
            c.menucube.Close()
            Assert.Equal("1,0,qte", String.Join(",", c.sg_pivot.CurrentCell.Col, c.sg_pivot.CurrentCell.Row, c.sg_pivot.CurrentCell.Fact.Name))
            c.LignesToolStripMenuItem.PerformClick()
            ' The Total value is the ca of A: Nord 10 + Sud 6 = 16, the same before and after
            ' sorting.
            Assert.Equal("produit,region,Est,Sud,Nord,Total=16.00", Shown(c)) ' qte in B: 6, 4, 2
            c.AnnulerToolStripMenuItem.PerformClick()
            Assert.Equal("produit,region,Est,Nord,Sud,Total=16.00", Shown(c))
            Mouse(c, "cell", "0,1,qte", right:=True) ' A, Nord: qte 1, B 2
            c.menucube.Close()
            c.ColonnesToolStripMenuItem.PerformClick()
            ' Row Nord has qte A 1 and B 2, so the columns sort B first. Each produit has ca and
            ' qte columns.
            Assert.Equal({"produit", "B", "B", "A", "A", "Total", "Total"}, Grid(c)(0))
            c.AnnulerToolStripMenuItem.PerformClick()
            Assert.Equal({"produit", "A", "A", "B", "B", "Total", "Total"}, Grid(c)(0))
        End Sub)
    End Sub

    <Fact>
    Public Sub ContextMenu_AffichageEnPourcent_AddsThreeFactsOnce_AnnulerRemoves()
        Run("les_titres_mes=CA,Qté", Sub(c)
            c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
            Mouse(c, "cell", "0,1,ca", right:=True) ' A, Nord
            c.menucube.Close()
            c.ColonnesToolStripMenuItem1.PerformClick()
            ' A second click adds no more facts: the three percent columns appear once.
            c.ColonnesToolStripMenuItem1.PerformClick()
            ' Row 1 is used because row 0 holds the produit header.
            Assert.Equal({"region", "CA", "Qté", "CA % sous total", "CA % total", "CA% total Géné", "CA"}, Grid(c)(1).Take(7))
            ' For Nord, ca A is 10: 10 / 16 (A's total) = 62.50%, 10 / 30 (Nord's total) = 33.33%,
            ' and 10 / 143 = 6.99%.
            Assert.Equal({"Nord", "10.00", "1.00", "62.50%", "33.33%", "6.99%"}, Line(c, "Nord").Take(6))
            c.AnnulerToolStripMenuItem1.PerformClick()
            Assert.Equal({"ca", "qte"}, c.sg_pivot.View.VisibleFacts.Select(Function(f) f.Name))
            ' Annuler removes the added fact from the cube itself, not only from the view.
            Assert.Null(c.ContourCube1.Facts.Find("capourc_1"))
        End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOnARowOrColumnValue_FiltersItOut()
        Run("", Sub(c)
            c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
            Mouse(c, "value", "Nord", dbl:=True)
            ' With Nord gone, A's ca is only Sud's 6, because Est has no A.
            Assert.Equal("produit,region,Est,Sud,Total=6.00", Shown(c))
            Mouse(c, "value", "A", dbl:=True)
            ' With only B left, ca is Est 100 + Sud 7 = 107 and qte is 6 + 4 = 10, so B and the
            ' Total columns match.
            Assert.Equal({"Total", "107.00", "10.00", "107.00", "10.00"}, Line(c, "Total"))
        End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClick_HeaderEditorOnTheGrid_StyleEditorOnAMeasure()
        Run("p_superutilisateur=N", Sub(c)
            ' With p_superutilisateur=N, the empty corner opens the header editor on the grid
            ' itself. A measure opens pages 4, where the run without that key shows pages 7.
            Assert.Equal({"Editeur de l'en-tête/pied de page "}, Modals(Sub() Mouse(c, "", "", dbl:=True), AddressOf Grab))
            Assert.Same(c.sg_pivot, grabbed)
            Assert.Equal({"Editeur de styles et règles (pages 4)"}, Modals(Sub() Mouse(c, "fact", "qte", dbl:=True), AddressOf Grab))
            Assert.Same(c.sg_pivot.View.Facts("qte"), grabbed)
        End Sub)
    End Sub

    <Fact>
    Public Sub DimTitleClick_OpensTheValueList_RefusedForTheDimsOfPDimFiltre()
        Run("p_dim_filtre=produit p_val_filtre=A!B", Sub(c)
            ' Unchecking Nord leaves Est 100 + Sud 13 = 113 under the A!B produit filter.
            Assert.Single(Modals(Sub() Mouse(c, "dimtitle", "region"), AddressOf UncheckNord))
            Assert.Equal("region,Est,Sud,Total=113.00", Shown(c))
            ' produit is named in p_dim_filtre, so clicking its title opens nothing.
            Assert.Empty(Modals(Sub() Mouse(c, "dimtitle", "produit")))
        End Sub)
    End Sub

    <Fact>
    Public Sub DimTitleDraggedOntoTheColumns_MovesTheDim_ButNotWithPFrooze()
        Run("les_dimensions=produit!O", Sub(c)
            Mouse(c, "dimtitle", "produit", dropKind:="fact", dropKey:="ca")
            Assert.Equal(DimAxis.Horizontal, c.sg_pivot.View.Dims("produit").Axis)
            Assert.Equal({"A", "A", "B", "B"}, Grid(c)(0).Skip(1))
            ' Sud's columns read A ca 6, qte 8, then B ca 7, qte 4.
            Assert.Equal({"Sud", "6.00", "8.00", "7.00", "4.00"}, Line(c, "Sud"))
        End Sub)
        Run("p_frooze=O", Sub(c)
            Mouse(c, "dimtitle", "produit", dropKind:="fact", dropKey:="ca")
            ' With p_frooze=O, the same drag leaves produit outside.
            Assert.Equal(DimAxis.Outside, c.sg_pivot.View.Dims("produit").Axis)
        End Sub)
    End Sub

    <Fact>
    Public Sub FiltreSurResultat_FirstPercentValue_InversionSansTri_AndMessages()
        Run("", Sub(c)
            ' Sans tri keeps the same two regions (Sud, Est) but in grid order, not sorted by
            ' value.
            Assert.Equal("region,Est,Sud,Total", Fsr(c, "qte", "2", c.bpremier, nosort:=True))
            ' Inversion with 1 drops the top region, Sud, and keeps the rest.
            Assert.Equal("region,Est,Nord,Total", Fsr(c, "qte", "1", c.bpremier, inv:=True))
            ' The 21 is the qte total: 6 + 3 + 12.
            Assert.Equal("region,Sud,Total", Fsr(c, "qte", "50", c.bpourc))     ' 12 of 21 makes 50 %
            Assert.Equal("region,Sud,Est,Total", Fsr(c, "qte", "80", c.bpourc)) ' 18 of 21 makes 80 %
            ' By value, ca 30 keeps Est 100 and also Nord 30, so the bound itself is kept.
            Assert.Equal("region,Est,Nord,Total", Fsr(c, "ca", "30", c.bvaleur))
            ' qte 6 or more matches Est 6 and Sud 12; inverted, only Nord is left.
            Assert.Equal("region,Nord,Total", Fsr(c, "qte", "6", c.bvaleur, True, True))
            ' Each fault: its message; the panel stays open, the grid as it was.
            c.FiltreSurRésultatToolStripMenuItem.PerformClick()
            c.liste_facts.Text = "ca" : c.liste_dims.Text = "region" : c.valeur.Text = "abc"
            Assert.Equal("La valeur de filtre n'est pas numérique ", Message(c.Bok1))
            c.valeur.Text = "1" : c.liste_facts.Text = ""
            Assert.Equal("Vous n'avez pas selectionné de mesure ", Message(c.Bok1))
            c.liste_facts.Text = "ca" : c.liste_dims.Text = ""
            Assert.Equal("Vous n'avez pas selectionné de dimension ", Message(c.Bok1))
            Assert.True(c.pfiltre.Visible)
            ' The grid still shows the last accepted filter, and its Total still reads 143.00 with
            ' only Nord listed.
            Assert.Equal("region,Nord,Total=143.00", Shown(c))
        End Sub)
    End Sub

    <Fact>
    Public Sub FiltresAvances_StartsWith_TextNumberDateBounds_AndMessages()
        Run("les_dimensions=ca,date les_mesures=qte", Sub(c)
            ' Starts-with ignores case: "n" keeps Nord, whose qte is 3.
            Assert.Equal("region,Nord,Total=3.00", Fa(c, "region", "", "n", "", ""))
            Assert.Equal("region,Est,Total=6.00", Fa(c, "region", "", "", "", "N")) ' as text: "Nord" > "N"
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            ' ca is a dimension here. Values 7 to 20 keep Sud B (4), Nord A (1) and Nord B (2), so
            ' qte is 7.
            Assert.Equal("region,Nord,Sud,Total=7.00", Fa(c, "ca", "", "", "7", "20")) ' as numbers: 7, 10, 20
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            Assert.Equal("region,Nord,Sud,Total=10.00", Fa(c, "date", "", "", "2024-02-01", "2025-01-31"))
            c.FiltresAvancésToolStripMenuItem.PerformClick()
            c.liste_dims_filtre.Text = ""
            Assert.Equal("Vous n'avez pas selectionné de dimension ", Message(c.bok_filtre))
            c.liste_dims_filtre.Text = "region" : c.Sup_filtre.Text = "" : c.inf_filtre.Text = ""
            Assert.Equal("Aucun critère de filtre", Message(c.bok_filtre))
            Assert.True(c.Pfiltre_avance.Visible)
            ' Both refusals leave the panel open and the date-filtered grid unchanged.
            Assert.Equal("region,Nord,Sud,Total=10.00", Shown(c))
        End Sub)
    End Sub

    <Fact>
    Public Sub Formule_ExistingNameLoads_TestChecks_SavingReplacesThatFact()
        ' prix starts as ca/qte and double as ca*2, both loaded as existing facts.
        Run("les_champs_formules=prix,double les_formules=ca/qte,ca*2", Sub(c)
            c.CréationFormuleToolStripMenuItem.PerformClick()
            c.le_nom_formule.Text = "prix"
            ' OnValidated is called directly, since no focus change happens here. It loads the
            ' named fact's title and formula.
            GetType(Control).GetMethod("OnValidated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c.le_nom_formule, {EventArgs.Empty})
            Assert.Equal({"prix", "ca/qte"}, {c.le_titre_formule.Text, c.la_formule.Text})
            c.la_formule.Text = "ca / inconnu"
            Assert.Equal("Unknown name in formula: inconnu", Message(c.btest))
            Assert.False(c.Bok.Enabled)
            c.la_formule.Text = "qte * 10" : c.le_titre_formule.Text = "Dix"
            Assert.Empty(Modals(AddressOf c.btest.PerformClick))
            Assert.True(c.Bok.Enabled)
            ' A formula that fails btest disables Bok again, even after an earlier pass.
            c.la_formule.Text = "qte *"
            Assert.NotEmpty(Message(c.btest))
            Assert.False(c.Bok.Enabled)
            c.la_formule.Text = "qte * 10"
            c.btest.PerformClick()
            Assert.Empty(Modals(AddressOf c.Bok.PerformClick)) ' prix is not the cube's last fact
            Assert.Equal(1, c.ContourCube1.Facts.Cast(Of CubeFact)().Count(Function(f) f.Name = "prix"))
            Assert.Equal({"region", "ca", "qte", "double", "Dix"}, Grid(c)(0))
            ' For Nord, double is 30 * 2 = 60 and Dix is 3 * 10 = 30.
            Assert.Equal({"Nord", "30.00", "3.00", "60.00", "30"}, Line(c, "Nord"))
        End Sub)
    End Sub

    <Fact>
    Public Sub GridMouse_TotalIsNoValue_OthersGetStylePages7_FroozeDoesNothing()
        Run("", Sub(c)
            ' Double-clicking the Total label filters nothing out.
            Mouse(c, "value", "Total", dbl:=True)
            Assert.Equal("region,Est,Nord,Sud,Total=143.00", Shown(c))
            Assert.Equal({"Editeur de styles et règles (pages 7)"}, Modals(Sub() Mouse(c, "fact", "ca", dbl:=True)))
        End Sub)
        Run("p_frooze=O", Sub(c)
            ' With p_frooze=O, no double-click filters the grid or opens an editor.
            Assert.Empty(Modals(Sub() Mouse(c, "value", "Nord", dbl:=True)))
            Assert.Empty(Modals(Sub() Mouse(c, "fact", "ca", dbl:=True)))
            Assert.Empty(Modals(Sub() Mouse(c, "", "", dbl:=True)))
            Assert.Equal("region,Est,Nord,Sud,Total=143.00", Shown(c))
        End Sub)
    End Sub

End Class
