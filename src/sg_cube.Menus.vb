' Handles the menus and pop-up panels of the pivot cube form, turning each menu choice into
' changes on the pivot view sg_pivot and its cube ContourCube1. Three panels work the same way: a
' menu item fills their list boxes from the current facts or dimensions and shows the panel, then
' an OK button checks the entries, changes the view and hides the panel, while cancel or reset
' hides it. Calculated facts are added as a pair: a CubeFact on the cube that carries the formula,
' and a GridFact of the same name on the view that displays it. Both are found and removed by that
' shared name. Save, load and export items all call ExportTo with a dialog title, a file filter
' and a short mode key.
Imports ContourComponents.OLAP
Imports ContourComponents.OLAP.IO
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraCharts

Partial Public Class sg_cube
    Inherits System.Windows.Forms.Form

    Private _cubeDataSet As New DataSet

    Private _dataAdapter As New OleDb.OleDbDataAdapter
    Private mes_fonctions As New sg_fonction

    ''' <summary>
    ''' InitializeComponent creates the menus, panels and pivot controls, so it must run before any
    ''' handler below can touch them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Adds three calculated percentage facts for the fact under the current pivot cell: share of
    ''' subtotal, share of total and share of grand total. Each is named by a fixed suffix, so for a
    ''' fact "CA" the names are "CApourc_0", "CApourc_1" and "CApourc_2". The formula is built the
    ''' same way, for example "PercentsToSubtotal(CA)". Clicking again on the same fact finds the
    ''' existing cube facts and adds nothing.
    ''' </summary>
    Private Sub ColonnesToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColonnesToolStripMenuItem1.Click
        Dim fact1 As ViewFact
        Dim fact_Name As String
        Dim factcb As CubeFact
        fact_Name = sg_pivot.CurrentCell.Fact.Name & "pourc_0"
        fact1 = sg_pivot.CurrentCell.Fact
        ' The lookup is on the cube, so an existing cube fact skips the whole block, including
        ' creating its grid fact.
        factcb = sg_pivot.View.Cube.Facts.Find(fact_Name)
        If factcb Is Nothing Then
            factcb = New CubeFact(fact_Name, "PercentsToSubtotal(" & fact1.Name & ")")
            factcb.Caption = fact1.Caption & " % sous total"
            ' fact1 is reused here to test whether the view already shows a fact of the new name,
            ' which is why the next blocks reload it from CurrentCell before reading its Name and
            ' Caption.
            fact1 = sg_pivot.View.Facts.Find(fact_Name)
            sg_pivot.View.Cube.Facts.Add(factcb)
            factcb.Active = True
            Dim fact_ajout As GridFact
            If fact1 Is Nothing Then
                fact_ajout = New GridFact(factcb.Name)
                sg_pivot.View.Facts.Add(fact_ajout)
                ' The % in the format multiplies by 100, so a stored ratio of 0.256 displays as
                ' "25.60%".
                fact_ajout.Appearance.Format = "#.00%"
                fact_ajout.Engaged = True
            End If
        End If
        fact_Name = sg_pivot.CurrentCell.Fact.Name & "pourc_1"
        ' Reset because fact1 was overwritten with the view lookup in the previous block.
        fact1 = sg_pivot.CurrentCell.Fact
        factcb = sg_pivot.View.Cube.Facts.Find(fact_Name)
        If factcb Is Nothing Then
            factcb = New CubeFact(fact_Name, "PercentsToTotal(" & fact1.Name & ")")
            factcb.Caption = fact1.Caption & " % total"
            sg_pivot.View.Cube.Facts.Add(factcb)
            factcb.Active = True
            fact1 = sg_pivot.View.Facts.Find(fact_Name)
            If fact1 Is Nothing Then
                Dim fact_ajout As New GridFact(factcb.Name)
                sg_pivot.View.Facts.Add(fact_ajout)
                fact_ajout.Appearance.Format = "#.00%"
                fact_ajout.Engaged = True
            End If
        End If

        fact_Name = sg_pivot.CurrentCell.Fact.Name & "pourc_2"
        fact1 = sg_pivot.CurrentCell.Fact
        factcb = sg_pivot.View.Cube.Facts.Find(fact_Name)
        If factcb Is Nothing Then
            factcb = New CubeFact(fact_Name, "PercentsToGrandtotal(" & fact1.Name & ")")
            factcb.Caption = fact1.Caption & "% total Géné"
            sg_pivot.View.Cube.Facts.Add(factcb)
            factcb.Active = True
            fact1 = sg_pivot.View.Facts.Find(fact_Name)
            If fact1 Is Nothing Then
                Dim fact_ajout As New GridFact(factcb.Name)
                sg_pivot.View.Facts.Add(fact_ajout)
                fact_ajout.Appearance.Format = "#.00%"
                fact_ajout.Engaged = True
            End If
        End If

    End Sub

    Private Sub FormulesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub LectureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LectureToolStripMenuItem.Click

    End Sub

    Private Sub SauvegardeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SauvegardeToolStripMenuItem.Click

    End Sub

    Private Sub AffichageEnToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AffichageEnToolStripMenuItem1.Click

    End Sub

    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

        Exit Sub
    End Sub

    Private Sub formatdonnee1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles formatdonnee1.Click
        ' The four cube save and load items differ only in the mode key and filter: "*.cube" goes
        ' with the with-data keys, "*.cubes" with the format-only keys.
        ExportTo("sauvegarde du cube avec données", "Cube|*.cube", "CUBES")
    End Sub

    Private Sub FormatSeulement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormatSeulement.Click
        ExportTo("sauvegarde du cube format seulement", "Cubes|*.cubes", "CUBESS")

    End Sub

    Private Sub FormatEtDonnéesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormatEtDonnéesToolStripMenuItem.Click
        ExportTo("Lecture d'un cube sauvegardé avec données", "Cube|*.cube", "CUBEL")
    End Sub

    Private Sub FormatSeulementToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormatSeulementToolStripMenuItem.Click
        ExportTo("Lecture d'un cube sauvegardé format seulement", "Cubes|*.cubes", "CUBELS")
    End Sub


    Private Sub menucube_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles menucube.Opening

    End Sub

    Private Sub exportpdf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exportpdf.Click
        ExportTo("PDF Document", "PDF Documents|*.pdf", "PDF")
    End Sub

    Private Sub VerticalToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerticalToolStripMenuItem.CheckStateChanged

    End Sub

    ''' <summary>
    ''' Toggles tree display of the row axis, setting the menu check by hand so it always mirrors
    ''' the TreeMode just applied.
    ''' </summary>
    Private Sub VerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalToolStripMenuItem.Click
        If VerticalToolStripMenuItem.Checked = True Then
            sg_pivot.View.VerticalAxis.TreeMode = False
            VerticalToolStripMenuItem.Checked = False
        Else
            sg_pivot.View.VerticalAxis.TreeMode = True
            VerticalToolStripMenuItem.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as the vertical item, applied to the column axis.
    ''' </summary>
    Private Sub HorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontalToolStripMenuItem.Click
        If HorizontalToolStripMenuItem.Checked = True Then
            sg_pivot.View.HorizontalAxis.TreeMode = False
            HorizontalToolStripMenuItem.Checked = False
        Else
            sg_pivot.View.HorizontalAxis.TreeMode = True
            HorizontalToolStripMenuItem.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Clears the dimension filter on every cube dimension, then calls Apply once so the view is
    ''' refiltered a single time rather than once per dimension.
    ''' </summary>
    Private Sub SuppressionFiltresToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SuppressionFiltresToolStripMenuItem.Click
        For i As Short = 0 To sg_pivot.View.Cube.Dims.Count - 1
            sg_pivot.View.Slice.DimensionsFilter.Filter(sg_pivot.View.Cube.Dims(i), FilterOperation.None)
        Next
        sg_pivot.View.Slice.DimensionsFilter.Apply()
    End Sub

    ''' <summary>
    ''' Prepares the formula panel. The list offers the names of facts already on the view for
    ''' insertion into the formula. The fields start empty, and OK stays disabled until btest
    ''' accepts the formula text.
    ''' </summary>
    Private Sub CréationFormuleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CréationFormuleToolStripMenuItem.Click
        liste_des_facts.Items.Clear()
        For i As Short = 0 To sg_pivot.View.Facts.Count - 1
            liste_des_facts.Items.Add(sg_pivot.View.Facts(i).Name)
        Next
        le_titre_formule.Text = ""
        la_formule.Text = ""
        le_nom_formule.Text = ""
        formules.Visible = True
        Bok.Enabled = False

    End Sub

    ''' <summary>
    ''' Creates or replaces a calculated fact from the formula panel. Any cube fact with the same
    ''' name is removed first, along with its grid fact, so saving an edited formula replaces it
    ''' instead of colliding on the name.
    ''' </summary>
    Private Sub Bok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bok.Click
        Try
            Dim i As Short
            ' Walks backwards because Remove shifts the later items down; a forward loop would
            ' skip the item after each removal.
            For i = ContourCube1.Facts.Count - 1 To 0 Step -1
                If ContourCube1.Facts.Item(i).Name = le_nom_formule.Text Then
                    ContourCube1.Facts.Remove(ContourCube1.Facts.Item(i))
                    sg_pivot.View.Facts.Remove(sg_pivot.View.Facts(le_nom_formule.Text))
                End If
            Next
            ' The cube fact holds the formula; the grid fact of the same name is what the pivot
            ' shows, and its Caption comes from the title box.
            ContourCube1.Facts.Add(New CubeFact(le_nom_formule.Text, la_formule.Text))
            sg_pivot.View.Facts.Add(New GridFact(le_nom_formule.Text))
            sg_pivot.View.Facts.Item(le_nom_formule.Text).Caption = le_titre_formule.Text

            ContourCube1.Facts.Item(le_nom_formule.Text).Active = True

            sg_pivot.View.Facts.Item(le_nom_formule.Text).Engaged = True
            formules.Visible = False
        Catch e1 As System.Exception
            MsgBox(e1.Message)
        End Try
    End Sub

    Private Sub Bcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcancel.Click
        formules.Visible = False
    End Sub

    ''' <summary>
    ''' Runs two checks in order, Prepare and then SyntaxCheck, and enables OK only when both return
    ''' True. An exception from either check disables OK and shows the message.
    ''' </summary>
    Private Sub btest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btest.Click
        Try
            If ContourCube1.CalcContext.CheckFormula(la_formule.Text, FormulaCheckLevel.Prepare, True) Then
                If ContourCube1.CalcContext.CheckFormula(la_formule.Text, FormulaCheckLevel.SyntaxCheck, True) Then
                    Bok.Enabled = True
                End If
            End If
        Catch ex As Exception
            Bok.Enabled = False
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When the typed name matches a fact already on the view, its caption and formula are loaded
    ''' into the panel, so OK then rewrites that existing fact.
    ''' </summary>
    Private Sub le_nom_formule_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles le_nom_formule.Validated
        Dim i As Short
        For i = 0 To sg_pivot.View.Facts.Count - 1
            If sg_pivot.View.Facts.Item(i).Name = le_nom_formule.Text Then
                le_titre_formule.Text = sg_pivot.View.Facts.Item(i).Caption
                la_formule.Text = sg_pivot.View.Facts.Item(i).CubeFact.Formula

            End If

        Next
    End Sub

    Private Sub le_nom_formule_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles le_nom_formule.Validating

    End Sub

    Private Sub la_formule_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles la_formule.DoubleClick

    End Sub


    Private Sub liste_des_facts_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles liste_des_facts.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' SelectedItem is Nothing when the selection is cleared, for instance by Items.Clear, so
    ''' nothing is appended in that case.
    ''' </summary>
    Private Sub liste_des_facts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles liste_des_facts.SelectedIndexChanged
        If liste_des_facts.SelectedItem Is Nothing Then Exit Sub
        ' Appends the chosen fact name after a space, so "CA /" followed by choosing "Qte" gives
        ' "CA / Qte".
        la_formule.Text = la_formule.Text & " " & liste_des_facts.SelectedItem.ToString

    End Sub

    Private Sub liste_des_facts_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles liste_des_facts.Validating

    End Sub

    ''' <summary>
    ''' Loads a semicolon-delimited file into the cube, with the cube switched inactive during
    ''' ImportFromCSV and reactivated afterwards.
    ''' </summary>
    Private Sub LoadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("essai")
        ContourCube1.Active = False
        ContourCube1.ImportFromCSV("C:\essai.csv", CSVFormat.GeneralDelimited, ";"c)
        ContourCube1.Active = True
    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click

    End Sub

    Private Sub pfiltre_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pfiltre.Paint

    End Sub

    ''' <summary>
    ''' Fills the measure and dimension lists of the result-filter panel from the facts and
    ''' dimensions currently on the view.
    ''' </summary>
    Private Sub FiltreSurRésultatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FiltreSurRésultatToolStripMenuItem.Click
        liste_facts.Items.Clear()
        liste_dims.Items.Clear()
        Dim i As Short

        For i = 0 To sg_pivot.View.Facts.Count - 1
            liste_facts.Items.Add(sg_pivot.View.Facts(i).Name)
        Next
        For i = 0 To sg_pivot.View.Dims.Count - 1
            liste_dims.Items.Add(sg_pivot.View.Dims(i).Name)
        Next
        pfiltre.Visible = True
    End Sub

    ''' <summary>
    ''' Filters a dimension's members by the value of a measure. The checks run in order (numeric
    ''' value, then measure, then dimension) and the first failure stops with a message.
    ''' </summary>
    Private Sub Bok1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bok1.Click
        If Not IsNumeric(valeur.Text) Then
            MsgBox("La valeur de filtre n'est pas numérique ")
            Exit Sub
        End If

        If liste_facts.Text = "" Then
            MsgBox("Vous n'avez pas selectionné de mesure ")
            Exit Sub
        End If

        If liste_dims.Text = "" Then
            MsgBox("Vous n'avez pas selectionné de dimension ")
            Exit Sub
        End If
        ' Stays 0 when none of the three mode buttons is checked. If several are checked, the last
        ' test wins, so Value overrides Percent, which overrides First.
        Dim critere As Integer
        Try
            If bpremier.Checked Then
                critere = FilterOptions.First
            End If
            If bpourc.Checked Then
                critere = FilterOptions.Percent
            End If

            If bvaleur.Checked Then
                critere = FilterOptions.Value
            End If

            ' Inverse and NoSort are added on top of the chosen mode, so they combine with any of
            ' the three.
            If Inversion.Checked Then
                critere = critere + FilterOptions.Inverse
            End If

            If sanstri.Checked Then
                critere = critere + FilterOptions.NoSort
            End If

            ' CanFilterByFact is asked first so an unsupported fact and dimension pair gets a
            ' message instead of a call to FilterByFact.
            If sg_pivot.View.CanFilterByFact(sg_pivot.View.Facts.Item(liste_facts.Text), sg_pivot.View.Dims.Item(liste_dims.Text)) Then
                sg_pivot.View.FilterByFact(sg_pivot.View.Facts.Item(liste_facts.Text), sg_pivot.View.Dims.Item(liste_dims.Text), 0, CDbl(valeur.Text), CUInt(critere))
                ' Recolours the titles of dimensions filtered by a fact, so the user can see where
                ' a result filter is active.
                sg_pivot.DimTitleFilteredFactStyle.BackColor = Color.Aquamarine
                pfiltre.Visible = False

                sg_pivot.Refresh()
            Else
                MessageBox.Show("Impossible de filtrer à ce niveau ")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub liste_facts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles liste_facts.SelectedIndexChanged

    End Sub

    Private Sub liste_dims_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles liste_dims.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Cancels fact filtering on both the row and column axes and closes the panel, whatever filter
    ''' was set.
    ''' </summary>
    Private Sub breset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles breset.Click
        sg_pivot.View.CancelFactFiltering(DimAxis.Row)
        sg_pivot.View.CancelFactFiltering(DimAxis.Column)
        pfiltre.Visible = False
    End Sub

    Private Sub OutilsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OutilsToolStripMenuItem.Click

    End Sub

    Private Sub ContourSlice1_Filtered(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContourSlice1.Filtered

    End Sub

    ''' <summary>
    ''' The list is filled from the view's dimensions, but bok_filtre looks the chosen name up in
    ''' ContourCube1.Dims, so view and cube dimension names must match.
    ''' </summary>
    Private Sub FiltresAvancésToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FiltresAvancésToolStripMenuItem.Click
        liste_dims_filtre.Items.Clear()

        For i As Short = 0 To sg_pivot.View.Dims.Count - 1
            liste_dims_filtre.Items.Add(sg_pivot.View.Dims.Item(i).Name)
        Next

        Pfiltre_avance.Visible = True
    End Sub

    ''' <summary>
    ''' Decides each member of the chosen dimension against up to four criteria: contains, starts
    ''' with, at least and at most. Then it applies the result as a per-value filter.
    ''' </summary>
    Private Sub bok_filtre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bok_filtre.Click
        Dim filtre_ok, filtre_1, filtre_2, filtre_3, filtre_4 As Boolean
        filtre_ok = False
        filtre_1 = False
        filtre_2 = False
        filtre_3 = False
        filtre_4 = False

        If liste_dims_filtre.Text = "" Then
            MsgBox("Vous n'avez pas selectionné de dimension ")
            Exit Sub
        End If

        Try
            ' At least one criterion box must be filled; otherwise the dialog stops before
            ' touching any filter.
            If contient_filtre.Text = "" And commence_filtre.Text = "" And inf_filtre.Text = "" And Sup_filtre.Text = "" Then
                MsgBox("Aucun critère de filtre")
                Exit Sub
            End If

            If contient_filtre.Text <> "" Then

            End If
            Dim valeur As String
            For Each valeur In ContourCube1.Dims.Item(liste_dims_filtre.Text).Values
                ' Each test starts True, so an empty criterion box never excludes a member; a
                ' value is kept only if every filled criterion passes.
                filtre_1 = True
                filtre_2 = True
                filtre_3 = True
                filtre_4 = True
                If contient_filtre.Text <> "" Then
                    filtre_1 = False
                    ' Case is ignored on both sides, so with "ar" the member "Paris" passes
                    ' because "AR" is found in "PARIS".
                    filtre_1 = InStr(UCase(valeur), UCase(contient_filtre.Text), CompareMethod.Text) > 0
                End If

                If commence_filtre.Text <> "" Then
                    filtre_2 = False
                    ' A match at position 1 means the member starts with the text: "pa" passes
                    ' "Paris", while "ri" is found at 3 and fails.
                    filtre_2 = InStr(UCase(valeur), UCase(commence_filtre.Text), CompareMethod.Text) = 1
                End If


                If Sup_filtre.Text <> "" Then
                    filtre_3 = False
                    ' The comparison type is chosen by what both sides parse as: dates first, then
                    ' numbers, and only otherwise text. For "10" against a lower bound of "9", the
                    ' numeric branch gives True, whereas a text comparison would give False
                    ' because "1" sorts before "9".
                    If (IsDate(valeur) And IsDate(Sup_filtre.Text)) Then
                        filtre_3 = CDate(valeur) >= CDate(Sup_filtre.Text)
                    ElseIf (IsNumeric(valeur) And IsNumeric(Sup_filtre.Text)) Then
                        filtre_3 = CDbl(valeur) >= CDbl(Sup_filtre.Text)
                    Else
                        filtre_3 = (valeur >= Sup_filtre.Text)
                    End If

                End If

                If inf_filtre.Text <> "" Then
                    filtre_4 = False
                    ' Upper bound, using the same date, number, then text order as the lower
                    ' bound.
                    If (IsDate(valeur) And IsDate(inf_filtre.Text)) Then
                        filtre_4 = CDate(valeur) <= CDate(inf_filtre.Text)
                    ElseIf (IsNumeric(valeur) And IsNumeric(inf_filtre.Text)) Then
                        filtre_4 = (CDbl(valeur) <= CDbl(inf_filtre.Text))
                    Else
                        filtre_4 = (valeur <= inf_filtre.Text)
                    End If
                End If

                filtre_ok = filtre_1 And filtre_2 And filtre_3 And filtre_4
                ' Blank members are passed as an explicit empty string so they receive the same
                ' keep-or-drop decision as any other value.
                If valeur <> "" Then
                    sg_pivot.View.Slice.DimensionsFilter.FilterValue(ContourCube1.Dims.Item(liste_dims_filtre.Text), valeur, filtre_ok)
                Else
                    sg_pivot.View.Slice.DimensionsFilter.FilterValue(ContourCube1.Dims.Item(liste_dims_filtre.Text), "", filtre_ok)
                End If

            Next
            ' The dimension filter is inverted only when the panel's own Inversion box (inv_filtre)
            ' is unchecked.
            If Not inv_filtre.Checked Then
                sg_pivot.View.Slice.DimensionsFilter.Filter(ContourCube1.Dims.Item(liste_dims_filtre.Text), FilterOperation.Invert)
            End If
            ' The per-value marks and any inversion take effect only at Apply; the panel is hidden
            ' only when this succeeds.
            sg_pivot.View.Slice.DimensionsFilter.Apply()
            Pfiltre_avance.Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub bannul_filtre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bannul_filtre.Click
        Pfiltre_avance.Visible = False
    End Sub

    Private Sub commence_filtre_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles commence_filtre.TextChanged

    End Sub

    Private Sub inv_filtre_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles inv_filtre.CheckedChanged

    End Sub

    ''' <summary>
    ''' Each click opens a new, non-modal chart window that gets a reference to this form through
    ''' le_cube.
    ''' </summary>
    Private Sub GraphiqueToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GraphiqueToolStripMenuItem.Click
        Dim mongraph As New graphique
        mongraph.le_cube = Me
        mongraph.Show()
    End Sub

    Private Sub ExportCSVGlobalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVGlobalToolStripMenuItem.Click
        ' The two CSV items share title and filter and differ only in the mode key, "CSV" against
        ' "CSVM".
        ExportTo("CSV Document", "CSV Documents|*.csv", "CSV")
    End Sub

    Private Sub ExportCSVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVToolStripMenuItem.Click
        ExportTo("CSV Document", "CSV Documents|*.csv", "CSVM")
    End Sub
End Class
