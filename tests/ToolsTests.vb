Imports System.Linq
Imports System.Reflection
Imports Xunit
Imports ContourComponents.OLAP

' Outils menu, the grid's context menu and the grid's mouse, on the sample table. By region:
' ca Est 100, Nord 30, Sud 13 (143); qte Est 6, Nord 3, Sud 12. Nord: A 10/1, B 20/2; Sud: A 6/8, B 7/4.
Public Class ToolsTests

    Private Shared ReadOnly Std As String() = {"les_dimensions=produit", "les_dimensions_inv=region", "les_mesures=ca,qte"}

    Private Shared Function Cube(ParamArray more As String()) As sg_cube
        Return Charge(Std.Concat(more).ToArray())
    End Function

    ''' <summary>The grid's first column, joined: header rows, then the row values.</summary>
    Private Shared Function Col0(c As sg_cube) As String
        Return String.Join(",", Grid(c).Select(Function(r) r(0)))
    End Function

    ''' <summary>Produit dragged to the columns.</summary>
    Private Shared Sub ProduitOnColumns(c As sg_cube)
        c.sg_pivot.View.Dims("produit").Axis = DimAxis.Horizontal
    End Sub

    ''' <summary>A user's mouse on the grid at the box LayoutPoint gives (kind "" : an empty corner).</summary>
    Private Shared Sub Mouse(c As sg_cube, kind As String, key As String, Optional button As MouseButtons = MouseButtons.Left, Optional dbl As Boolean = False)
        Dim g = c.sg_pivot
        Dim p = If(kind = "", New Point(g.ClientSize.Width - 5, g.ClientSize.Height - 5), g.LayoutPoint(kind, key))
        Assert.NotEqual(Point.Empty, p)
        Dim f = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(ContourGrid).GetMethod("OnMouseDown", f).Invoke(g, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
        If dbl Then GetType(ContourGrid).GetMethod("OnDoubleClick", f).Invoke(g, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs act; each modal window it opens is handed to answer (else closed). Gives their texts: a
    ''' message box's message, else the window's title.
    ''' </summary>
    Private Shared Function Modals(act As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim texts As New List(Of String)
        Using t As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso Not seen.Contains(x)).ToList()
                                       seen.Add(f)
                                       Dim msg = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       texts.Add(If(msg Is Nothing, f.Text, CStr(msg.GetValue(f))))
                                       If answer Is Nothing Then f.Close() Else answer(f)
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return texts
    End Function

    Private Shared Function PressOK(act As Action) As List(Of String)
        Return Modals(act, PressButton("OK"))
    End Function

    ' 1
    <Fact>
    Public Sub AnnulationDeTousLesFiltres_ShowsEveryValueAgain()
        Dim c = Cube("p_dim_filtre=region,produit", "p_val_filtre=Nord!Sud,A")
        Try
            Assert.Equal({"region,Nord,Sud,Total", "16.00"}, {Col0(c), Line(c, "Total")(1)})
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            Assert.Equal({"region,Est,Nord,Sud,Total", "143.00"}, {Col0(c), Line(c, "Total")(1)})
        Finally
            Close(c)
        End Try
    End Sub

    ' 2
    <Fact>
    Public Sub CreationFormule_TestThenOkAddsTheFact_AnnulationCloses()
        Dim c = Cube()
        Try
            c.CréationFormuleToolStripMenuItem.PerformClick()
            Assert.True(c.formules.Visible AndAlso Not c.Bok.Enabled)
            Assert.Equal({"ca", "qte"}, c.liste_des_facts.Items.Cast(Of String)())
            c.le_nom_formule.Text = "prix"
            c.le_titre_formule.Text = "Prix moyen"
            c.liste_des_facts.SelectedIndex = 0
            c.la_formule.Text &= " / qte"
            c.btest.PerformClick()
            c.Bok.PerformClick()
            Assert.False(c.formules.Visible)
            Assert.Equal(" ca / qte", c.ContourCube1.Facts("prix").Formula)
            Assert.Equal({"region", "ca", "qte", "Prix moyen"}, Grid(c)(0))
            Assert.Equal({"Nord", "30.00", "3.00", "10"}, Line(c, "Nord"))
            c.CréationFormuleToolStripMenuItem.PerformClick()
            Assert.Equal(3, c.liste_des_facts.Items.Count)
            c.Bcancel.PerformClick()
            Assert.False(c.formules.Visible)
        Finally
            Close(c)
        End Try
    End Sub

    ' 3
    <Fact>
    Public Sub FiltreSurResultat_KeepsTheFirstByAMeasure_ResetCancels()
        Dim c = Cube()
        Try
            c.FiltreSurRésultatToolStripMenuItem.PerformClick()
            Assert.Equal({"ca", "qte", "produit", "region"}, c.liste_facts.Items.Cast(Of String)().Concat(c.liste_dims.Items.Cast(Of String)()))
            c.liste_facts.Text = "qte" : c.liste_dims.Text = "region" : c.valeur.Text = "2" : c.bpremier.Checked = True
            c.Bok1.PerformClick()
            Assert.False(c.pfiltre.Visible)
            Assert.Equal("region,Sud,Est,Total", Col0(c))
            c.FiltreSurRésultatToolStripMenuItem.PerformClick()
            c.breset.PerformClick()
            Assert.False(c.pfiltre.Visible)
            Assert.Equal("region,Est,Nord,Sud,Total", Col0(c))
        Finally
            Close(c)
        End Try
    End Sub

    ' 4
    <Fact>
    Public Sub FiltresAvances_Contains_AndItsOwnInversionBox()
        Dim c = Cube()
        Try
            c.FiltresAvancésToolStripMenuItem.PerformClick()
            c.liste_dims_filtre.Text = "region" : c.contient_filtre.Text = "D"
            c.bok_filtre.PerformClick()
            Assert.False(c.Pfiltre_avance.Visible)
            Assert.Equal("region,Nord,Sud,Total", Col0(c))
            c.Inversion.Checked = True ' Filtre sur résultat's box plays no part here
            c.FiltresAvancésToolStripMenuItem.PerformClick()
            c.liste_dims_filtre.Text = "region"
            c.bok_filtre.PerformClick()
            Assert.Equal("region,Nord,Sud,Total", Col0(c))
            c.FiltresAvancésToolStripMenuItem.PerformClick()
            c.liste_dims_filtre.Text = "region" : c.inv_filtre.Checked = True
            c.bok_filtre.PerformClick()
            Assert.Equal("region,Est,Total", Col0(c))
        Finally
            Close(c)
        End Try
    End Sub

    ' 5
    <Fact>
    Public Sub Graphique_EachClickOpensAChartWindowOnThisCube()
        Dim c = Cube()
        Try
            c.GraphiqueToolStripMenuItem.PerformClick()
            c.GraphiqueToolStripMenuItem.PerformClick()
            Dim charts = Application.OpenForms.OfType(Of graphique)().Where(Function(g) g.le_cube Is c).ToList()
            Assert.Equal(2, charts.Count)
            Assert.All(charts, Sub(g) Assert.True(g.Visible AndAlso Not g.Modal AndAlso g.ChartControl1.Series.Count > 0))
            charts.ForEach(Sub(g) g.Close())
        Finally
            Close(c)
        End Try
    End Sub

    ' 6
    <Fact>
    Public Sub ContextMenu_TrierLignesEtColonnes_AnnulerRestores()
        Dim c = Cube()
        Try
            ProduitOnColumns(c)
            Mouse(c, "cell", "1,0,qte", MouseButtons.Right) ' B, Est
            Assert.True(c.menucube.Visible)
            c.menucube.Close()
            Assert.Equal({1, 0}, {c.sg_pivot.CurrentCell.Col, c.sg_pivot.CurrentCell.Row})
            Assert.Equal("qte", c.sg_pivot.CurrentCell.Fact.Name)
            c.LignesToolStripMenuItem.PerformClick()
            Assert.Equal("produit,region,Est,Sud,Nord,Total", Col0(c)) ' qte in B: 6, 4, 2
            c.AnnulerToolStripMenuItem.PerformClick()
            Assert.Equal("produit,region,Est,Nord,Sud,Total", Col0(c))
            Mouse(c, "cell", "0,1,qte", MouseButtons.Right) ' A, Nord
            c.menucube.Close()
            c.ColonnesToolStripMenuItem.PerformClick()
            Assert.Equal({"produit", "B", "B", "A", "A", "Total", "Total"}, Grid(c)(0)) ' Nord's qte: A 1, B 2
            c.AnnulerToolStripMenuItem.PerformClick()
            Assert.Equal({"produit", "A", "A", "B", "B", "Total", "Total"}, Grid(c)(0))
        Finally
            Close(c)
        End Try
    End Sub

    ' 7
    <Fact>
    Public Sub ContextMenu_AffichageEnPourcent_AddsThreeFactsOnce_AnnulerRemoves()
        Dim c = Cube("les_titres_mes=CA,Qté")
        Try
            ProduitOnColumns(c)
            Mouse(c, "cell", "0,1,ca", MouseButtons.Right) ' A, Nord
            c.menucube.Close()
            c.ColonnesToolStripMenuItem1.PerformClick()
            c.ColonnesToolStripMenuItem1.PerformClick()
            Assert.Equal({"region", "CA", "Qté", "CA % sous total", "CA % total", "CA% total Géné"}, Grid(c)(1).Take(6))
            Assert.Equal({"Nord", "10.00", "1.00", "62.50%", "33.33%", "6.99%"}, Line(c, "Nord").Take(6))
            Assert.Equal(5, c.sg_pivot.View.VisibleFacts.Count)
            c.AnnulerToolStripMenuItem1.PerformClick()
            Assert.Equal({"ca", "qte"}, c.sg_pivot.View.VisibleFacts.Select(Function(f) f.Name))
            Assert.Null(c.ContourCube1.Facts.Find("capourc_1"))
            Assert.False(c.ColonnesToolStripMenuItem1.Checked)
        Finally
            Close(c)
        End Try
    End Sub

    ' 8
    <Fact>
    Public Sub DoubleClickOnARowOrColumnValue_FiltersItOut()
        Dim c = Cube()
        Try
            ProduitOnColumns(c)
            Mouse(c, "value", "Nord", dbl:=True)
            Assert.Equal("produit,region,Est,Sud,Total", Col0(c))
            Assert.Equal("113.00", Line(c, "Total")(5))
            Mouse(c, "value", "A", dbl:=True)
            Assert.Equal({"Total", "107.00", "10.00", "107.00", "10.00"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
    End Sub

    ' 9
    <Fact>
    Public Sub DoubleClick_HeaderEditorOnTheGrid_StyleEditorOnAMeasure()
        Dim c = Cube("p_superutilisateur=N")
        Try
            Dim target As Object = Nothing
            Dim grab = Sub(f As Form)
                           target = AllControls(f).OfType(Of PropertyGrid)().Single().SelectedObject
                           f.Close()
                       End Sub
            Assert.Single(Modals(Sub() Mouse(c, "", "", dbl:=True), grab))
            Assert.Same(c.sg_pivot, target)
            Dim titles = Modals(Sub() Mouse(c, "fact", "qte", dbl:=True), grab)
            Assert.Same(c.sg_pivot.View.Facts("qte"), target)
            Assert.Equal(4, c.ContourStyleEditor1.EnabledPages)
            Assert.EndsWith("(pages 4)", titles.Single())
        Finally
            Close(c)
        End Try
    End Sub

    ' 10
    <Fact>
    Public Sub DimTitleClick_OpensTheValueList_RefusedForTheDimsOfPDimFiltre()
        Dim c = Cube("p_dim_filtre=produit", "p_val_filtre=A!B")
        Try
            Dim uncheckNord = Sub(f As Form)
                                  Dim list = AllControls(f).OfType(Of CheckedListBox)().Single()
                                  list.SetItemChecked(list.Items.IndexOf("Nord"), False)
                                  FindButton(f, "OK").PerformClick()
                              End Sub
            Assert.Single(Modals(Sub() Mouse(c, "dimtitle", "region"), uncheckNord))
            Assert.Equal("region,Est,Sud,Total", Col0(c))
            Assert.Empty(Modals(Sub() Mouse(c, "dimtitle", "produit")))
            Assert.Equal("113.00", Line(c, "Total")(1))
        Finally
            Close(c)
        End Try
    End Sub

    ' Rules and error paths.

    <Fact>
    Public Sub FiltreSurResultat_FirstPercentValue_InversionSansTri_AndMessages()
        Dim c = Cube()
        Try
            Dim run = Function(fact As String, value As String, mode As RadioButton, inv As Boolean, nosort As Boolean) As String
                          c.FiltreSurRésultatToolStripMenuItem.PerformClick()
                          c.liste_facts.Text = fact : c.liste_dims.Text = "region" : c.valeur.Text = value
                          mode.Checked = True : c.Inversion.Checked = inv : c.sanstri.Checked = nosort
                          c.Bok1.PerformClick()
                          Return Col0(c)
                      End Function
            Assert.Equal("region,Est,Sud,Total", run("qte", "2", c.bpremier, False, True))
            Assert.Equal("region,Est,Nord,Total", run("qte", "1", c.bpremier, True, False))
            Assert.Equal("region,Sud,Total", run("qte", "50", c.bpourc, False, False))    ' 12 of 21 reaches 50 %
            Assert.Equal("region,Sud,Est,Total", run("qte", "80", c.bpourc, False, False)) ' 18 of 21 reaches 80 %
            Assert.Equal("region,Est,Nord,Total", run("ca", "30", c.bvaleur, False, False))
            Assert.Equal("region,Nord,Total", run("qte", "6", c.bvaleur, True, True))
            ' Each fault: its message, the panel stays and the grid is as it was.
            c.FiltreSurRésultatToolStripMenuItem.PerformClick()
            c.liste_facts.Text = "ca" : c.liste_dims.Text = "region" : c.valeur.Text = "1" : c.bpremier.Checked = True
            c.valeur.Text = "abc"
            Assert.Equal({"La valeur de filtre n'est pas numérique "}, PressOK(AddressOf c.Bok1.PerformClick))
            c.valeur.Text = "1" : c.liste_facts.Text = ""
            Assert.Equal({"Vous n'avez pas selectionné de mesure "}, PressOK(AddressOf c.Bok1.PerformClick))
            c.liste_facts.Text = "ca" : c.liste_dims.Text = ""
            Assert.Equal({"Vous n'avez pas selectionné de dimension "}, PressOK(AddressOf c.Bok1.PerformClick))
            Assert.True(c.pfiltre.Visible)
            Assert.Equal("region,Nord,Total", Col0(c))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub FiltresAvances_StartsWith_TextNumberDateBounds_AndMessages()
        Dim c = Charge("les_dimensions=ca,date", "les_dimensions_inv=region", "les_mesures=qte")
        Try
            Dim run = Function(d As String, starts As String, from As String, upTo As String) As String
                          c.FiltresAvancésToolStripMenuItem.PerformClick()
                          c.liste_dims_filtre.Text = d : c.contient_filtre.Text = "" : c.commence_filtre.Text = starts
                          c.Sup_filtre.Text = from : c.inf_filtre.Text = upTo
                          c.bok_filtre.PerformClick()
                          Return String.Join(" ", Grid(c).Skip(1).Select(Function(r) r(0) & "=" & r(1)))
                      End Function
            Assert.Equal("Nord=3.00 Total=3.00", run("region", "n", "", ""))
            Assert.Equal("Est=6.00 Total=6.00", run("region", "", "", "N"))          ' as text: "Nord" > "N"
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            Assert.Equal("Nord=3.00 Sud=4.00 Total=7.00", run("ca", "", "7", "20")) ' as numbers: 7, 10, 20
            c.SuppressionFiltresToolStripMenuItem.PerformClick()
            Assert.Equal("Nord=2.00 Sud=8.00 Total=10.00", run("date", "", "2024-02-01", "2025-01-31"))
            c.FiltresAvancésToolStripMenuItem.PerformClick()
            c.liste_dims_filtre.Text = ""
            Assert.Equal({"Vous n'avez pas selectionné de dimension "}, PressOK(AddressOf c.bok_filtre.PerformClick))
            c.liste_dims_filtre.Text = "region" : c.Sup_filtre.Text = "" : c.inf_filtre.Text = ""
            Assert.Equal({"Aucun critère de filtre"}, PressOK(AddressOf c.bok_filtre.PerformClick))
            Assert.True(c.Pfiltre_avance.Visible)
            Assert.Equal({"Total", "10.00"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub Formule_ExistingNameLoads_TestChecks_SavingReplacesThatFact()
        Dim c = Cube("les_champs_formules=prix,double", "les_formules=ca/qte,ca*2")
        Try
            c.CréationFormuleToolStripMenuItem.PerformClick()
            c.le_nom_formule.Text = "prix"
            GetType(Control).GetMethod("OnValidated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c.le_nom_formule, {EventArgs.Empty})
            Assert.Equal({"prix", "ca/qte"}, {c.le_titre_formule.Text, c.la_formule.Text})
            c.btest.PerformClick()
            Assert.True(c.Bok.Enabled)
            c.la_formule.Text = "ca / inconnu"
            Assert.Equal({"Unknown name in formula: inconnu"}, PressOK(AddressOf c.btest.PerformClick))
            Assert.False(c.Bok.Enabled)
            c.la_formule.Text = "qte *"
            Assert.Single(PressOK(AddressOf c.btest.PerformClick))
            Assert.False(c.Bok.Enabled)
            c.la_formule.Text = "qte * 10" : c.le_titre_formule.Text = "Dix"
            c.btest.PerformClick()
            Assert.Empty(PressOK(AddressOf c.Bok.PerformClick))
            Assert.Equal({"ca", "qte", "double", "prix"}, c.sg_pivot.View.Facts.Select(Function(f) f.Name))
            Assert.Equal(1, c.ContourCube1.Facts.Cast(Of CubeFact)().Count(Function(f) f.Name = "prix"))
            Assert.Equal({"Nord", "30.00", "3.00", "60.00", "30"}, Line(c, "Nord"))
            Assert.Equal("Dix", Grid(c)(0)(4))
        Finally
            Close(c)
        End Try
    End Sub

    <Fact>
    Public Sub GridMouse_FroozeDoesNothing_TotalIsNoValue_OthersGetAllStylePages()
        Dim c = Cube()
        Try
            Mouse(c, "value", "Total", dbl:=True)
            Assert.Equal("region,Est,Nord,Sud,Total", Col0(c))
            Assert.Single(Modals(Sub() Mouse(c, "fact", "ca", dbl:=True)))
            Assert.Equal(7, c.ContourStyleEditor1.EnabledPages)
        Finally
            Close(c)
        End Try
        c = Cube("p_frooze=O")
        Try
            Assert.Empty(Modals(Sub()
                                    Mouse(c, "value", "Nord", dbl:=True)
                                    Mouse(c, "fact", "ca", dbl:=True)
                                    Mouse(c, "", "", dbl:=True)
                                End Sub))
            Assert.Equal("region,Est,Nord,Sud,Total", Col0(c))
        Finally
            Close(c)
        End Try
    End Sub

End Class
