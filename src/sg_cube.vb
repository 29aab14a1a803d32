' Hosts an OLAP pivot grid over a cube loaded from a file and shows it in a form. Callers first
' set the plain string, table and recordset properties. They then call lecture, which rebuilds the
' grid from the cube file, can replace its layout with the one saved in p_look, and can lock
' pivoting and apply a dimension filter before showing the form. charge only shows the form,
' either modal or hidden for export. Closing the form clears the cube dataset, drops the
' references and disposes the form.
Imports ADODB
Imports gestion_erreur_module
Imports ContourComponents.OLAP

Partial Public Class sg_cube
    Inherits System.Windows.Forms.Form
    Implements i_sg_cube

    ''' <summary>
    ''' Designer controls declared WithEvents so that Handles clauses elsewhere in the class can
    ''' attach to their events; none of the methods here read or change them.
    ''' </summary>
    Friend WithEvents liste_dims As System.Windows.Forms.ComboBox
    Friend WithEvents liste_facts As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents valeur As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents bpremier As System.Windows.Forms.RadioButton
    Friend WithEvents bvaleur As System.Windows.Forms.RadioButton
    Friend WithEvents bpourc As System.Windows.Forms.RadioButton
    Friend WithEvents breset As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents sanstri As System.Windows.Forms.CheckBox
    Friend WithEvents Inversion As System.Windows.Forms.CheckBox
    Friend WithEvents FiltreSurRésultatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Bok1 As System.Windows.Forms.Button
    Friend WithEvents FiltresAvancésToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Pfiltre_avance As System.Windows.Forms.Panel
    Friend WithEvents bok_filtre As System.Windows.Forms.Button
    Friend WithEvents bannul_filtre As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents inv_filtre As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Sup_filtre As System.Windows.Forms.TextBox
    Friend WithEvents liste_dims_filtre As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents contient_filtre As System.Windows.Forms.TextBox
    Friend WithEvents commence_filtre As System.Windows.Forms.TextBox
    Friend WithEvents inf_filtre As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GraphiqueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCSVGlobalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCSVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Every property here only reads or writes its m_ backing field, with no checks or conversion;
    ''' the string flags get their meaning from the comparisons made in charge and lecture.
    ''' </summary>
    Public Property p_superutilisateur() As String
        Get
            Return m_superutilisateur
        End Get
        Set(ByVal value As String)
            m_superutilisateur = value
        End Set
    End Property

    ''' <summary>
    ''' lecture compares this flag through UCase, so both "O" and "o" lock the grid against
    ''' pivoting, dragging and filtering.
    ''' </summary>
    Public Property p_frooze() As String
        Get
            Return m_frooze
        End Get
        Set(ByVal value As String)
            m_frooze = value
        End Set
    End Property

    Public Property p_demi_frooze() As String
        Get
            Return m_demi_frooze
        End Get
        Set(ByVal value As String)
            m_demi_frooze = value
        End Set
    End Property

    Public Property p_texte_entete() As String
        Get
            Return m_texte_entete
        End Get
        Set(ByVal value As String)
            m_texte_entete = value
        End Set
    End Property

    ''' <summary>
    ''' charge compares this flag to "O" exactly, case included; when it matches, the form is hidden
    ''' and forced non-modal.
    ''' </summary>
    Public Property p_on_exporte() As String
        Get
            Return m_on_exporte
        End Get
        Set(ByVal value As String)
            m_on_exporte = value
        End Set
    End Property

    ''' <summary>
    ''' Path of a saved layout; lecture applies it once and then clears it, so a second lecture call
    ''' shows the plain cube unless the caller sets it again.
    ''' </summary>
    Public Property p_look() As String
        Get
            Return m_look
        End Get
        Set(ByVal value As String)
            m_look = value
        End Set
    End Property

    Public Property police() As String
        Get
            Return m_police
        End Get
        Set(ByVal value As String)
            m_police = value
        End Set
    End Property

    Public Property format_defaut() As String
        Get
            Return m_format_defaut
        End Get
        Set(ByVal value As String)
            m_format_defaut = value
        End Set
    End Property

    ''' <summary>
    ''' Cube file read by lecture; when it is empty, lecture does nothing at all and the form is not
    ''' shown.
    ''' </summary>
    Public Property p_nom_fichier() As String
        Get
            Return m_nom_fichier
        End Get
        Set(ByVal value As String)
            m_nom_fichier = value
        End Set
    End Property

    Public Property ouvert_h() As Short
        Get
            Return m_ouvert_h
        End Get
        Set(ByVal value As Short)
            m_ouvert_h = value
        End Set
    End Property

    Public Property ouvert_v() As Short
        Get
            Return m_ouvert_v
        End Get
        Set(ByVal value As Short)
            m_ouvert_v = value
        End Set
    End Property

    Public Property les_champs_formules() As String
        Get
            Return m_les_champs_formules
        End Get
        Set(ByVal value As String)
            m_les_champs_formules = value
        End Set
    End Property

    Public Property le_titre() As String
        Get
            Return m_le_titre
        End Get
        Set(ByVal value As String)
            m_le_titre = value
        End Set
    End Property

    Public Property les_formules() As String
        Get
            Return m_les_formules
        End Get
        Set(ByVal value As String)
            m_les_formules = value
        End Set
    End Property

    Public Property le_champ_date() As String
        Get
            Return m_le_champ_date
        End Get
        Set(ByVal value As String)
            m_le_champ_date = value
        End Set
    End Property

    Public Property le_type_date() As String
        Get
            Return m_le_type_date
        End Get
        Set(ByVal value As String)
            m_le_type_date = value
        End Set
    End Property

    Public Property les_titres_mes() As String
        Get
            Return m_les_titres_mes
        End Get
        Set(ByVal value As String)
            m_les_titres_mes = value
        End Set
    End Property

    Public Property les_titres_dim_inv() As String
        Get
            Return m_les_titres_dim_inv
        End Get
        Set(ByVal value As String)
            m_les_titres_dim_inv = value
        End Set
    End Property

    Public Property les_titres_dim() As String
        Get
            Return m_les_titres_dim
        End Get
        Set(ByVal value As String)
            m_les_titres_dim = value
        End Set
    End Property

    Public Property les_types_mesures() As String
        Get
            Return m_les_types_mesures
        End Get
        Set(ByVal value As String)
            m_les_types_mesures = value
        End Set
    End Property

    Public Property les_mesures() As String
        Get
            Return m_les_mesures
        End Get
        Set(ByVal value As String)
            m_les_mesures = value
        End Set
    End Property

    Public Property les_dimensions() As String
        Get
            Return m_les_dimensions
        End Get
        Set(ByVal value As String)
            m_les_dimensions = value
        End Set
    End Property

    Public Property les_dimensions_inv() As String
        Get
            Return m_les_dimensions_inv
        End Get
        Set(ByVal value As String)
            m_les_dimensions_inv = value
        End Set
    End Property

    Public Property p_param() As String
        Get
            Return m_param
        End Get
        Set(ByVal value As String)
            m_param = value
        End Set
    End Property

    ''' <summary>
    ''' FormClosing clears this table and sets the property to Nothing, so after the form closes a
    ''' caller gets Nothing here.
    ''' </summary>
    Public Property p_DataTable() As DataTable
        Get
            Return m_datatable
        End Get
        Set(ByVal value As DataTable)
            m_datatable = value
        End Set
    End Property

    Public Property p_recordset() As Recordset
        Get
            Return m_recordset
        End Get
        Set(ByVal value As Recordset)
            m_recordset = value
        End Set
    End Property

    Public Property p_recordset1() As Recordset
        Get
            Return m_recordset1
        End Get
        Set(ByVal value As Recordset)
            m_recordset1 = value
        End Set
    End Property

    Public Property p_recordset2() As Recordset
        Get
            Return m_recordset2
        End Get
        Set(ByVal value As Recordset)
            m_recordset2 = value
        End Set
    End Property

    Public Property p_recordset3() As Recordset
        Get
            Return m_recordset3
        End Get
        Set(ByVal value As Recordset)
            m_recordset3 = value
        End Set
    End Property

    Public Property p_recordset4() As Recordset
        Get
            Return m_recordset4
        End Get
        Set(ByVal value As Recordset)
            m_recordset4 = value
        End Set
    End Property

    Public Property p_recordset5() As Recordset
        Get
            Return m_recordset5
        End Get
        Set(ByVal value As Recordset)
            m_recordset5 = value
        End Set
    End Property

    Public Property p_recordset6() As Recordset
        Get
            Return m_recordset6
        End Get
        Set(ByVal value As Recordset)
            m_recordset6 = value
        End Set
    End Property

    Public Property p_recordset7() As Recordset
        Get
            Return m_recordset7
        End Get
        Set(ByVal value As Recordset)
            m_recordset7 = value
        End Set
    End Property

    Public Property p_recordset8() As Recordset
        Get
            Return m_recordset8
        End Get
        Set(ByVal value As Recordset)
            m_recordset8 = value
        End Set
    End Property

    Public Property p_recordset9() As Recordset
        Get
            Return m_recordset9
        End Get
        Set(ByVal value As Recordset)
            m_recordset9 = value
        End Set
    End Property

    ''' <summary>
    ''' Only the exact value "NON" gives a non-modal Show; any other value, empty included, makes
    ''' charge and lecture call ShowDialog, which blocks the caller until the form closes.
    ''' </summary>
    Public Property p_modale() As String
        Get
            Return m_modale
        End Get
        Set(ByVal value As String)
            m_modale = value
        End Set
    End Property

    ''' <summary>
    ''' A non-empty value makes lecture call applique_filtre after the grid is built and, when the
    ''' flag is set, locked.
    ''' </summary>
    Public Property p_dim_filtre() As String
        Get
            Return m_dim_filtre
        End Get
        Set(ByVal value As String)
            m_dim_filtre = value
        End Set
    End Property

    Public Property p_val_filtre() As String
        Get
            Return m_val_filtre
        End Get
        Set(ByVal value As String)
            m_val_filtre = value
        End Set
    End Property

    Public Sub charge() Implements i_sg_cube.charge
        ' Records the running method's name in la_methode; lecture sets it the same way on entry.
        la_methode = "charge"
        ' Export forces the non-modal path, so the hidden form never blocks the caller in
        ' ShowDialog.
        If p_on_exporte = "O" Then
            Visible = False
            p_modale = "NON"
        End If
        If p_modale = "NON" Then
            Try
                ' Show returns at once, so the caller continues while the form stays open.
                Me.Show()
            Catch ex As ObjectDisposedException
                ' Export closes and disposes the window while it loads; Mono's Show then reaches
                ' the disposed form, and there is nothing left to show.
            End Try
        Else
            Me.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Close raises FormClosing, whose handler clears the cube data and disposes the form, so the
    ''' instance cannot be shown again afterwards.
    ''' </summary>
    Public Sub ferme() Implements i_sg_cube.ferme
        Close()
    End Sub

    ''' <summary>
    ''' Forces a full garbage collection on request; nothing in this class calls it.
    ''' </summary>
    Public Sub garbage()
        GC.Collect()
    End Sub

    Public Sub lecture() Implements i_sg_cube.lecture
        la_methode = "lecture"
        Dim r As ContourComponents.OLAP.MicroCube

        ' The whole load, layout, lock, filter and show sequence happens only when a cube file
        ' name is set.
        If p_nom_fichier <> "" Then
            r = ContourComponents.OLAP.MicroCube.LoadCube(p_nom_fichier)
            ' The current grid is taken out of the form before being replaced. Its New ContourGrid
            ' is then overwritten by the Client of the loaded view, so the grid on screen is the
            ' one owned by that view.
            Controls.Remove(Me.sg_pivot)
            sg_pivot = Nothing
            sg_pivot = New ContourComponents.OLAP.ContourGrid
            ' When the first slice has several views the second one is used, otherwise the first.
            ' That view must be a GridView, or the cast throws.
            If r.Cube.Slices.Item(0).Views.Count > 1 Then
                sg_pivot = CType(r.Cube.Slices.Item(0).Views.Item(1), ContourComponents.OLAP.GridView).Client
            Else
                sg_pivot = CType(r.Cube.Slices.Item(0).Views.Item(0), ContourComponents.OLAP.GridView).Client
            End If
            ' The field order matters. The previous slice first receives the new cube, then
            ' ContourSlice1 is pointed at the loaded cube's first slice, and that slice is bound
            ' to the grid's view.
            ContourCube1 = r.Cube
            ContourSlice1.Cube = ContourCube1
            ContourSlice1 = r.Cube.Slices.Item(0)
            sg_pivot.View.Slice = ContourSlice1
            ' The grid is added back before sizing. The 40-pixel bottom margin means a
            ' 600-pixel-high form with a 24-pixel menu gives a grid at Top 24 with Height 536, and
            ' a width 10 less than the form.
            Controls.Add(Me.sg_pivot)
            sg_pivot.TitleSettings.Visible = True
            sg_pivot.Top = MenuStrip1.Height
            sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
            sg_pivot.Width = Me.Width - 10
            ' Anchoring on all four sides makes the grid grow and shrink with the form after this
            ' first sizing.
            sg_pivot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            r = Nothing
            ' The grid is activated only after it has its slice and is placed in the form.
            sg_pivot.Active = True
            ' A saved layout replaces the grid built just above with one built from the layout's
            ' own view.
            If p_look <> "" Then
                Dim t As String
                t = ""
                Controls.Remove(Me.sg_pivot)
                sg_pivot = Nothing
                sg_pivot = New ContourComponents.OLAP.ContourGrid
                ' LoadMetadata reads only the layout. The data comes from SetDataBinding with
                ' p_nom_fichier below, so both files must describe a compatible cube.
                r = ContourComponents.OLAP.MicroCube.LoadMetadata(p_look)
                If r.Cube.Slices.Item(0).Views.Count > 1 Then
                    sg_pivot = CType(r.Cube.Slices.Item(0).Views.Item(1), ContourComponents.OLAP.GridView).Client
                Else
                    sg_pivot = CType(r.Cube.Slices.Item(0).Views.Item(0), ContourComponents.OLAP.GridView).Client
                End If
                sg_pivot.View.Cube.SetDataBinding(Nothing, p_nom_fichier)
                sg_pivot.TitleSettings.Visible = True
                ' The title is built from p_look split on backslashes, using the piece count from
                ' num_entries as the position passed to entry.
                t = mes_fonctions.entry(p_look, mes_fonctions.num_entries(p_look, "\"), "\")
                sg_pivot.TitleSettings.Text = t
                sg_pivot.Top = MenuStrip1.Height
                sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
                sg_pivot.Width = Me.Width - 10
                ' Same placement and anchoring as the first grid, so both paths leave the grid
                ' laid out alike.
                sg_pivot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or _
                System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
                Controls.Add(Me.sg_pivot)
                r = Nothing
                ' Clearing p_look keeps the layout from being applied again on a later lecture
                ' call.
                p_look = ""
                sg_pivot.Active = True
                ' Only the layout path puts the header above the title; the plain cube path keeps
                ' the grid's default.
                sg_pivot.Header.AboveTitle = True
            End If

            ' The lock runs after the layout path, so it applies to whichever grid ended up in
            ' sg_pivot.
            If UCase(p_frooze) = "O" Then
                sg_pivot.AllowDimHorizontal = False
                sg_pivot.AllowDimOutside = False
                sg_pivot.AllowDimVertical = False
                sg_pivot.AllowPivot = False
                sg_pivot.AllowDrop = False
                sg_pivot.FactsList.AllowFilter = False
                sg_pivot.DimFilter.AllowFilter = False
            End If
            ' The filter runs last, on the final grid, just before the form is shown.
            If p_dim_filtre <> "" Then
                applique_filtre()
            End If

            ' lecture shows the form itself. With p_modale other than "NON" this call blocks until
            ' the user closes the window.
            If p_modale = "NON" Then
                Me.Show()
            Else
                Me.ShowDialog()
            End If
        End If
    End Sub

    Private Sub sg_cube_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Requests a full collection each time the form is disposed, including the disposal
        ' started from FormClosing.
        System.GC.Collect()
    End Sub

    Private Sub sg_cube_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub sg_cube_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only when the dataset holds a table are the rows of table_cube and of p_DataTable
        ' cleared, and table_cube is then removed from the dataset.
        If _cubeDataSet.Tables.Count > 0 Then
            _cubeDataSet.Tables("table_cube").Clear()
            p_DataTable.Clear()
            _cubeDataSet.Tables.Remove("table_cube")
        End If
        ' References to the data, the dataset and the grid are dropped before collecting, so the
        ' collection can reclaim them.
        p_DataTable = Nothing
        _cubeDataSet = Nothing
        sg_pivot = Nothing
        System.GC.Collect()
        ' Disposal happens inside the closing handler, so every path that closes the form, ferme
        ' included, also disposes it.
        Me.Dispose(True)
    End Sub

End Class
