Partial Class sg_cube
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ImprexportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportHTMLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportMSExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.exportpdf = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportCSVGlobalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportTXTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ImpressionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SauvegardeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.formatdonnee1 = New System.Windows.Forms.ToolStripMenuItem
        Me.FormatSeulement = New System.Windows.Forms.ToolStripMenuItem
        Me.LectureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FormatEtDonnéesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FormatSeulementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OutilsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SuppressionFiltresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CréationFormuleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FiltreSurRésultatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FiltresAvancésToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GraphiqueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.menucube = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TrierToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColonnesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LignesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AscendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnnulerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AffichageEnToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColonnesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AnnulerToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ContourCube1 = New ContourComponents.OLAP.ContourCube
        Me.ContourHeaderFooterEditor1 = New ContourComponents.OLAP.ContourHeaderFooterEditor
        Me.sg_pivot = New ContourComponents.OLAP.ContourGrid
        Me.ContourPrintReport1 = New ContourComponents.OLAP.ContourPrintReport
        Me.ContourStyleEditor1 = New ContourComponents.OLAP.ContourStyleEditor
        Me.ContourSlice1 = New ContourComponents.OLAP.ContourSlice
        Me.ContourStyleHolder1 = New ContourComponents.OLAP.ContourStyleHolder
        Me.ContourStylesheet1 = New ContourComponents.OLAP.ContourStylesheet
        Me.ContourPDFReport1 = New ContourComponents.OLAP.ContourPDFReport
        Me.formules = New System.Windows.Forms.Panel
        Me.liste_des_facts = New System.Windows.Forms.ComboBox
        Me.Bcancel = New System.Windows.Forms.Button
        Me.Bok = New System.Windows.Forms.Button
        Me.btest = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.la_formule = New System.Windows.Forms.RichTextBox
        Me.le_titre_formule = New System.Windows.Forms.TextBox
        Me.le_nom_formule = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pfiltre = New System.Windows.Forms.Panel
        Me.Bok1 = New System.Windows.Forms.Button
        Me.breset = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.sanstri = New System.Windows.Forms.CheckBox
        Me.Inversion = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.valeur = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.bvaleur = New System.Windows.Forms.RadioButton
        Me.bpourc = New System.Windows.Forms.RadioButton
        Me.bpremier = New System.Windows.Forms.RadioButton
        Me.liste_dims = New System.Windows.Forms.ComboBox
        Me.liste_facts = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Pfiltre_avance = New System.Windows.Forms.Panel
        Me.contient_filtre = New System.Windows.Forms.TextBox
        Me.commence_filtre = New System.Windows.Forms.TextBox
        Me.inf_filtre = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.bok_filtre = New System.Windows.Forms.Button
        Me.bannul_filtre = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.inv_filtre = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Sup_filtre = New System.Windows.Forms.TextBox
        Me.liste_dims_filtre = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.ExportCSVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.menucube.SuspendLayout()
        CType(Me.ContourCube1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourHeaderFooterEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourPrintReport1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourStyleEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourSlice1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourStyleHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourStylesheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContourPDFReport1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.formules.SuspendLayout()
        Me.pfiltre.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Pfiltre_avance.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImprexportToolStripMenuItem, Me.SauvegardeToolStripMenuItem, Me.LectureToolStripMenuItem, Me.TreeViewToolStripMenuItem, Me.OutilsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(820, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ImprexportToolStripMenuItem
        '
        Me.ImprexportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportHTMLToolStripMenuItem, Me.ExportMSExcelToolStripMenuItem, Me.exportpdf, Me.ExportCSVToolStripMenuItem, Me.ExportCSVGlobalToolStripMenuItem, Me.ExportTXTToolStripMenuItem, Me.ToolStripSeparator1, Me.ImpressionToolStripMenuItem})
        Me.ImprexportToolStripMenuItem.Name = "ImprexportToolStripMenuItem"
        Me.ImprexportToolStripMenuItem.Size = New System.Drawing.Size(77, 20)
        Me.ImprexportToolStripMenuItem.Text = "Impr/export"
        '
        'ExportHTMLToolStripMenuItem
        '
        Me.ExportHTMLToolStripMenuItem.Name = "ExportHTMLToolStripMenuItem"
        Me.ExportHTMLToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExportHTMLToolStripMenuItem.Text = "Export HTML"
        '
        'ExportMSExcelToolStripMenuItem
        '
        Me.ExportMSExcelToolStripMenuItem.Name = "ExportMSExcelToolStripMenuItem"
        Me.ExportMSExcelToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExportMSExcelToolStripMenuItem.Text = "Export MS Excel"
        '
        'exportpdf
        '
        Me.exportpdf.Name = "exportpdf"
        Me.exportpdf.Size = New System.Drawing.Size(168, 22)
        Me.exportpdf.Text = "Export PDF"
        '
        'ExportCSVGlobalToolStripMenuItem
        '
        Me.ExportCSVGlobalToolStripMenuItem.Name = "ExportCSVGlobalToolStripMenuItem"
        Me.ExportCSVGlobalToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExportCSVGlobalToolStripMenuItem.Text = "Export CSV (Global)"
        '
        'ExportTXTToolStripMenuItem
        '
        Me.ExportTXTToolStripMenuItem.Name = "ExportTXTToolStripMenuItem"
        Me.ExportTXTToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExportTXTToolStripMenuItem.Text = "Export TXT"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(165, 6)
        '
        'ImpressionToolStripMenuItem
        '
        Me.ImpressionToolStripMenuItem.Name = "ImpressionToolStripMenuItem"
        Me.ImpressionToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ImpressionToolStripMenuItem.Text = "Impression"
        '
        'SauvegardeToolStripMenuItem
        '
        Me.SauvegardeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.formatdonnee1, Me.FormatSeulement})
        Me.SauvegardeToolStripMenuItem.Name = "SauvegardeToolStripMenuItem"
        Me.SauvegardeToolStripMenuItem.Size = New System.Drawing.Size(77, 20)
        Me.SauvegardeToolStripMenuItem.Text = "Sauvegarde"
        '
        'formatdonnee1
        '
        Me.formatdonnee1.Name = "formatdonnee1"
        Me.formatdonnee1.Size = New System.Drawing.Size(193, 22)
        Me.formatdonnee1.Text = "Données et présentation"
        '
        'FormatSeulement
        '
        Me.FormatSeulement.Name = "FormatSeulement"
        Me.FormatSeulement.Size = New System.Drawing.Size(193, 22)
        Me.FormatSeulement.Text = "Présentation seulement"
        '
        'LectureToolStripMenuItem
        '
        Me.LectureToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FormatEtDonnéesToolStripMenuItem, Me.FormatSeulementToolStripMenuItem})
        Me.LectureToolStripMenuItem.Name = "LectureToolStripMenuItem"
        Me.LectureToolStripMenuItem.Size = New System.Drawing.Size(55, 20)
        Me.LectureToolStripMenuItem.Text = "Lecture"
        '
        'FormatEtDonnéesToolStripMenuItem
        '
        Me.FormatEtDonnéesToolStripMenuItem.Name = "FormatEtDonnéesToolStripMenuItem"
        Me.FormatEtDonnéesToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.FormatEtDonnéesToolStripMenuItem.Text = "Données et présentation"
        '
        'FormatSeulementToolStripMenuItem
        '
        Me.FormatSeulementToolStripMenuItem.Name = "FormatSeulementToolStripMenuItem"
        Me.FormatSeulementToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.FormatSeulementToolStripMenuItem.Text = "Présentation seulement"
        '
        'TreeViewToolStripMenuItem
        '
        Me.TreeViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VerticalToolStripMenuItem, Me.HorizontalToolStripMenuItem})
        Me.TreeViewToolStripMenuItem.Name = "TreeViewToolStripMenuItem"
        Me.TreeViewToolStripMenuItem.Size = New System.Drawing.Size(66, 20)
        Me.TreeViewToolStripMenuItem.Text = "Tree view"
        '
        'VerticalToolStripMenuItem
        '
        Me.VerticalToolStripMenuItem.Checked = True
        Me.VerticalToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.VerticalToolStripMenuItem.Name = "VerticalToolStripMenuItem"
        Me.VerticalToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.VerticalToolStripMenuItem.Text = "Vertical"
        '
        'HorizontalToolStripMenuItem
        '
        Me.HorizontalToolStripMenuItem.Checked = True
        Me.HorizontalToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HorizontalToolStripMenuItem.Name = "HorizontalToolStripMenuItem"
        Me.HorizontalToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.HorizontalToolStripMenuItem.Text = "Horizontal"
        '
        'OutilsToolStripMenuItem
        '
        Me.OutilsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SuppressionFiltresToolStripMenuItem, Me.CréationFormuleToolStripMenuItem, Me.FiltreSurRésultatToolStripMenuItem, Me.FiltresAvancésToolStripMenuItem, Me.GraphiqueToolStripMenuItem})
        Me.OutilsToolStripMenuItem.Name = "OutilsToolStripMenuItem"
        Me.OutilsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.OutilsToolStripMenuItem.Text = "Outils"
        '
        'SuppressionFiltresToolStripMenuItem
        '
        Me.SuppressionFiltresToolStripMenuItem.Name = "SuppressionFiltresToolStripMenuItem"
        Me.SuppressionFiltresToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.SuppressionFiltresToolStripMenuItem.Text = "Annulation de tous les  filtres"
        '
        'CréationFormuleToolStripMenuItem
        '
        Me.CréationFormuleToolStripMenuItem.Name = "CréationFormuleToolStripMenuItem"
        Me.CréationFormuleToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.CréationFormuleToolStripMenuItem.Text = "Création/modification de formule"
        '
        'FiltreSurRésultatToolStripMenuItem
        '
        Me.FiltreSurRésultatToolStripMenuItem.Name = "FiltreSurRésultatToolStripMenuItem"
        Me.FiltreSurRésultatToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.FiltreSurRésultatToolStripMenuItem.Text = "Filtre sur résultat"
        '
        'FiltresAvancésToolStripMenuItem
        '
        Me.FiltresAvancésToolStripMenuItem.Name = "FiltresAvancésToolStripMenuItem"
        Me.FiltresAvancésToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.FiltresAvancésToolStripMenuItem.Text = "Filtres avancés"
        '
        'GraphiqueToolStripMenuItem
        '
        Me.GraphiqueToolStripMenuItem.Name = "GraphiqueToolStripMenuItem"
        Me.GraphiqueToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.GraphiqueToolStripMenuItem.Text = "Graphique"
        '
        'menucube
        '
        Me.menucube.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TrierToolStripMenuItem1, Me.AffichageEnToolStripMenuItem1})
        Me.menucube.Name = "menucube"
        Me.menucube.Size = New System.Drawing.Size(150, 48)
        '
        'TrierToolStripMenuItem1
        '
        Me.TrierToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ColonnesToolStripMenuItem, Me.LignesToolStripMenuItem, Me.AscendingToolStripMenuItem, Me.AnnulerToolStripMenuItem})
        Me.TrierToolStripMenuItem1.Name = "TrierToolStripMenuItem1"
        Me.TrierToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
        Me.TrierToolStripMenuItem1.Text = "Trier"
        '
        'ColonnesToolStripMenuItem
        '
        Me.ColonnesToolStripMenuItem.Name = "ColonnesToolStripMenuItem"
        Me.ColonnesToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.ColonnesToolStripMenuItem.Text = "Colonnes"
        '
        'LignesToolStripMenuItem
        '
        Me.LignesToolStripMenuItem.Name = "LignesToolStripMenuItem"
        Me.LignesToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.LignesToolStripMenuItem.Text = "Lignes"
        '
        'AscendingToolStripMenuItem
        '
        Me.AscendingToolStripMenuItem.Name = "AscendingToolStripMenuItem"
        Me.AscendingToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.AscendingToolStripMenuItem.Text = "Ascending"
        '
        'AnnulerToolStripMenuItem
        '
        Me.AnnulerToolStripMenuItem.Name = "AnnulerToolStripMenuItem"
        Me.AnnulerToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.AnnulerToolStripMenuItem.Text = "Annuler"
        '
        'AffichageEnToolStripMenuItem1
        '
        Me.AffichageEnToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ColonnesToolStripMenuItem1, Me.AnnulerToolStripMenuItem1})
        Me.AffichageEnToolStripMenuItem1.Name = "AffichageEnToolStripMenuItem1"
        Me.AffichageEnToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
        Me.AffichageEnToolStripMenuItem1.Text = "Affichage en %"
        '
        'ColonnesToolStripMenuItem1
        '
        Me.ColonnesToolStripMenuItem1.Name = "ColonnesToolStripMenuItem1"
        Me.ColonnesToolStripMenuItem1.Size = New System.Drawing.Size(118, 22)
        Me.ColonnesToolStripMenuItem1.Text = "Colonnes"
        '
        'AnnulerToolStripMenuItem1
        '
        Me.AnnulerToolStripMenuItem1.Name = "AnnulerToolStripMenuItem1"
        Me.AnnulerToolStripMenuItem1.Size = New System.Drawing.Size(118, 22)
        Me.AnnulerToolStripMenuItem1.Text = "Annuler"
        '
        'ContourHeaderFooterEditor1
        '
        Me.ContourHeaderFooterEditor1.Caption = "Editeur de l'en-tête/pied de page "
        Me.ContourHeaderFooterEditor1.EditValue = Me.sg_pivot
        '
        'sg_pivot
        '
        Me.sg_pivot.AllowDrop = True
        Me.sg_pivot.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.sg_pivot.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.sg_pivot.DataGridColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(203, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.sg_pivot.DimGrandTotalValueStyle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.DimLevelGradient = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer))
        Me.sg_pivot.DimTitleDraggingStyle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.DimTitleFilteredFactStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.sg_pivot.DimTitleFilteredFactStyle.Font = New System.Drawing.Font("Arial", 10.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.sg_pivot.DimTitleFilteredStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.sg_pivot.DimTitleFilteredStyle.Font = New System.Drawing.Font("Arial", 10.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.sg_pivot.DimTitleInactiveStyle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.DimTitleStyle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.DimTotalValueStyle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.DimValueStyle.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.sg_pivot.DrawOptions = ContourComponents.OLAP.GridDrawOption.DefaultDim_DimChangeButtons_DimensionColumn
        Me.sg_pivot.FactsHeading.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.FactsList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.sg_pivot.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.sg_pivot.FocusRectColor = System.Drawing.Color.Black
        Me.sg_pivot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sg_pivot.Footer.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.sg_pivot.Footer.UseParentColor = False
        Me.sg_pivot.Header.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.sg_pivot.Header.UseParentColor = False
        Me.sg_pivot.Location = New System.Drawing.Point(0, 73)
        Me.sg_pivot.Name = "sg_pivot"
        Me.sg_pivot.OutsideBarBackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.sg_pivot.Size = New System.Drawing.Size(808, 547)
        Me.sg_pivot.TabIndex = 2
        Me.sg_pivot.Tag = ""
        Me.sg_pivot.Text = "ContourGrid1"
        Me.sg_pivot.TitleSettings.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sg_pivot.TitleSettings.Font = New System.Drawing.Font("Arial", 18.0!)
        Me.sg_pivot.TotalsString = "Total"
        Me.sg_pivot.TreeLineColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer))
        Me.sg_pivot.UnusedDataAreaColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.sg_pivot.UnusedTreeAreaColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.sg_pivot.UseThemes = True
        '
        'ContourPrintReport1
        '
        Me.ContourPrintReport1.PageSettings.Color = True
        Me.ContourPrintReport1.PageSettings.Landscape = True
        '
        'ContourStyleEditor1
        '
        Me.ContourStyleEditor1.Caption = "Editeur de styles et règles"
        Me.ContourStyleEditor1.EditValue = Nothing
        '
        'ContourStylesheet1
        '
        Me.ContourStylesheet1.StyleHolder = Me.ContourStyleHolder1
        '
        'formules
        '
        Me.formules.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.formules.Controls.Add(Me.liste_des_facts)
        Me.formules.Controls.Add(Me.Bcancel)
        Me.formules.Controls.Add(Me.Bok)
        Me.formules.Controls.Add(Me.btest)
        Me.formules.Controls.Add(Me.Label4)
        Me.formules.Controls.Add(Me.Label3)
        Me.formules.Controls.Add(Me.Label2)
        Me.formules.Controls.Add(Me.la_formule)
        Me.formules.Controls.Add(Me.le_titre_formule)
        Me.formules.Controls.Add(Me.le_nom_formule)
        Me.formules.Controls.Add(Me.Label1)
        Me.formules.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.formules.Location = New System.Drawing.Point(93, 220)
        Me.formules.Name = "formules"
        Me.formules.Size = New System.Drawing.Size(521, 216)
        Me.formules.TabIndex = 3
        Me.formules.Visible = False
        '
        'liste_des_facts
        '
        Me.liste_des_facts.FormattingEnabled = True
        Me.liste_des_facts.Location = New System.Drawing.Point(398, 100)
        Me.liste_des_facts.Name = "liste_des_facts"
        Me.liste_des_facts.Size = New System.Drawing.Size(120, 22)
        Me.liste_des_facts.TabIndex = 10
        '
        'Bcancel
        '
        Me.Bcancel.Location = New System.Drawing.Point(326, 169)
        Me.Bcancel.Name = "Bcancel"
        Me.Bcancel.Size = New System.Drawing.Size(66, 32)
        Me.Bcancel.TabIndex = 9
        Me.Bcancel.Text = "Annulation"
        Me.Bcancel.UseVisualStyleBackColor = True
        '
        'Bok
        '
        Me.Bok.Enabled = False
        Me.Bok.Location = New System.Drawing.Point(202, 169)
        Me.Bok.Name = "Bok"
        Me.Bok.Size = New System.Drawing.Size(66, 32)
        Me.Bok.TabIndex = 8
        Me.Bok.Text = "Ok"
        Me.Bok.UseVisualStyleBackColor = True
        '
        'btest
        '
        Me.btest.Location = New System.Drawing.Point(78, 169)
        Me.btest.Name = "btest"
        Me.btest.Size = New System.Drawing.Size(66, 32)
        Me.btest.TabIndex = 7
        Me.btest.Text = "Test"
        Me.btest.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Formule"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 14)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Titre"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Nom"
        '
        'la_formule
        '
        Me.la_formule.Location = New System.Drawing.Point(78, 100)
        Me.la_formule.Name = "la_formule"
        Me.la_formule.Size = New System.Drawing.Size(314, 58)
        Me.la_formule.TabIndex = 3
        Me.la_formule.Text = ""
        '
        'le_titre_formule
        '
        Me.le_titre_formule.AcceptsReturn = True
        Me.le_titre_formule.Location = New System.Drawing.Point(78, 72)
        Me.le_titre_formule.Name = "le_titre_formule"
        Me.le_titre_formule.Size = New System.Drawing.Size(209, 20)
        Me.le_titre_formule.TabIndex = 2
        '
        'le_nom_formule
        '
        Me.le_nom_formule.Location = New System.Drawing.Point(78, 44)
        Me.le_nom_formule.Name = "le_nom_formule"
        Me.le_nom_formule.Size = New System.Drawing.Size(209, 20)
        Me.le_nom_formule.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(115, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(137, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Saisie de formules"
        '
        'pfiltre
        '
        Me.pfiltre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pfiltre.Controls.Add(Me.Bok1)
        Me.pfiltre.Controls.Add(Me.breset)
        Me.pfiltre.Controls.Add(Me.GroupBox2)
        Me.pfiltre.Controls.Add(Me.Label8)
        Me.pfiltre.Controls.Add(Me.Label7)
        Me.pfiltre.Controls.Add(Me.Label6)
        Me.pfiltre.Controls.Add(Me.valeur)
        Me.pfiltre.Controls.Add(Me.GroupBox1)
        Me.pfiltre.Controls.Add(Me.liste_dims)
        Me.pfiltre.Controls.Add(Me.liste_facts)
        Me.pfiltre.Controls.Add(Me.Label5)
        Me.pfiltre.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pfiltre.Location = New System.Drawing.Point(95, 443)
        Me.pfiltre.Name = "pfiltre"
        Me.pfiltre.Size = New System.Drawing.Size(519, 134)
        Me.pfiltre.TabIndex = 4
        Me.pfiltre.Visible = False
        '
        'Bok1
        '
        Me.Bok1.Location = New System.Drawing.Point(363, 40)
        Me.Bok1.Name = "Bok1"
        Me.Bok1.Size = New System.Drawing.Size(57, 27)
        Me.Bok1.TabIndex = 20
        Me.Bok1.Text = "Ok"
        Me.Bok1.UseVisualStyleBackColor = True
        '
        'breset
        '
        Me.breset.Location = New System.Drawing.Point(435, 40)
        Me.breset.Name = "breset"
        Me.breset.Size = New System.Drawing.Size(55, 27)
        Me.breset.TabIndex = 19
        Me.breset.Text = "Reset"
        Me.breset.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.sanstri)
        Me.GroupBox2.Controls.Add(Me.Inversion)
        Me.GroupBox2.Location = New System.Drawing.Point(295, 69)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(195, 53)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Inversion/tri"
        '
        'sanstri
        '
        Me.sanstri.AutoSize = True
        Me.sanstri.Location = New System.Drawing.Point(97, 23)
        Me.sanstri.Name = "sanstri"
        Me.sanstri.Size = New System.Drawing.Size(63, 18)
        Me.sanstri.TabIndex = 1
        Me.sanstri.Text = "Sans tri"
        Me.sanstri.UseVisualStyleBackColor = True
        '
        'Inversion
        '
        Me.Inversion.AutoSize = True
        Me.Inversion.Location = New System.Drawing.Point(10, 23)
        Me.Inversion.Name = "Inversion"
        Me.Inversion.Size = New System.Drawing.Size(70, 18)
        Me.Inversion.TabIndex = 0
        Me.Inversion.Text = "Inversion"
        Me.Inversion.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(252, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 14)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Valeur"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(126, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 14)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Dimension"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 27)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 14)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Mesure"
        '
        'valeur
        '
        Me.valeur.AcceptsReturn = True
        Me.valeur.Location = New System.Drawing.Point(255, 44)
        Me.valeur.Name = "valeur"
        Me.valeur.Size = New System.Drawing.Size(79, 20)
        Me.valeur.TabIndex = 14
        Me.valeur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.bvaleur)
        Me.GroupBox1.Controls.Add(Me.bpourc)
        Me.GroupBox1.Controls.Add(Me.bpremier)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 69)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(286, 53)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Type de filtre"
        '
        'bvaleur
        '
        Me.bvaleur.AutoSize = True
        Me.bvaleur.Location = New System.Drawing.Point(201, 20)
        Me.bvaleur.Name = "bvaleur"
        Me.bvaleur.Size = New System.Drawing.Size(57, 18)
        Me.bvaleur.TabIndex = 2
        Me.bvaleur.TabStop = True
        Me.bvaleur.Text = "Valeur"
        Me.bvaleur.UseVisualStyleBackColor = True
        '
        'bpourc
        '
        Me.bpourc.AutoSize = True
        Me.bpourc.Location = New System.Drawing.Point(104, 20)
        Me.bpourc.Name = "bpourc"
        Me.bpourc.Size = New System.Drawing.Size(86, 18)
        Me.bpourc.TabIndex = 1
        Me.bpourc.TabStop = True
        Me.bpourc.Text = "Pourcentage"
        Me.bpourc.UseVisualStyleBackColor = True
        '
        'bpremier
        '
        Me.bpremier.AutoSize = True
        Me.bpremier.Location = New System.Drawing.Point(16, 20)
        Me.bpremier.Name = "bpremier"
        Me.bpremier.Size = New System.Drawing.Size(67, 18)
        Me.bpremier.TabIndex = 0
        Me.bpremier.TabStop = True
        Me.bpremier.Text = "Premiers"
        Me.bpremier.UseVisualStyleBackColor = True
        '
        'liste_dims
        '
        Me.liste_dims.FormattingEnabled = True
        Me.liste_dims.Location = New System.Drawing.Point(129, 44)
        Me.liste_dims.Name = "liste_dims"
        Me.liste_dims.Size = New System.Drawing.Size(120, 22)
        Me.liste_dims.TabIndex = 12
        '
        'liste_facts
        '
        Me.liste_facts.FormattingEnabled = True
        Me.liste_facts.Location = New System.Drawing.Point(5, 44)
        Me.liste_facts.Name = "liste_facts"
        Me.liste_facts.Size = New System.Drawing.Size(120, 22)
        Me.liste_facts.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(157, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(123, 16)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Filtre sur résultat"
        '
        'Pfiltre_avance
        '
        Me.Pfiltre_avance.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pfiltre_avance.Controls.Add(Me.contient_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.commence_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.inf_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.Label15)
        Me.Pfiltre_avance.Controls.Add(Me.Label14)
        Me.Pfiltre_avance.Controls.Add(Me.Label13)
        Me.Pfiltre_avance.Controls.Add(Me.Label11)
        Me.Pfiltre_avance.Controls.Add(Me.bok_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.bannul_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.GroupBox3)
        Me.Pfiltre_avance.Controls.Add(Me.Label10)
        Me.Pfiltre_avance.Controls.Add(Me.Sup_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.liste_dims_filtre)
        Me.Pfiltre_avance.Controls.Add(Me.Label12)
        Me.Pfiltre_avance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pfiltre_avance.Location = New System.Drawing.Point(92, 249)
        Me.Pfiltre_avance.Name = "Pfiltre_avance"
        Me.Pfiltre_avance.Size = New System.Drawing.Size(519, 134)
        Me.Pfiltre_avance.TabIndex = 5
        Me.Pfiltre_avance.Visible = False
        '
        'contient_filtre
        '
        Me.contient_filtre.AcceptsReturn = True
        Me.contient_filtre.Location = New System.Drawing.Point(92, 86)
        Me.contient_filtre.Name = "contient_filtre"
        Me.contient_filtre.Size = New System.Drawing.Size(79, 20)
        Me.contient_filtre.TabIndex = 27
        '
        'commence_filtre
        '
        Me.commence_filtre.AcceptsReturn = True
        Me.commence_filtre.Location = New System.Drawing.Point(92, 65)
        Me.commence_filtre.Name = "commence_filtre"
        Me.commence_filtre.Size = New System.Drawing.Size(79, 20)
        Me.commence_filtre.TabIndex = 26
        '
        'inf_filtre
        '
        Me.inf_filtre.AcceptsReturn = True
        Me.inf_filtre.Location = New System.Drawing.Point(269, 86)
        Me.inf_filtre.Name = "inf_filtre"
        Me.inf_filtre.Size = New System.Drawing.Size(79, 20)
        Me.inf_filtre.TabIndex = 29
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(189, 89)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(56, 14)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "Inférieur à"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(189, 68)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 14)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Supérieur à "
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(5, 89)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(49, 14)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Contient "
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(5, 66)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(82, 14)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Commence par "
        '
        'bok_filtre
        '
        Me.bok_filtre.Location = New System.Drawing.Point(363, 40)
        Me.bok_filtre.Name = "bok_filtre"
        Me.bok_filtre.Size = New System.Drawing.Size(57, 27)
        Me.bok_filtre.TabIndex = 31
        Me.bok_filtre.Text = "Ok"
        Me.bok_filtre.UseVisualStyleBackColor = True
        '
        'bannul_filtre
        '
        Me.bannul_filtre.Location = New System.Drawing.Point(435, 40)
        Me.bannul_filtre.Name = "bannul_filtre"
        Me.bannul_filtre.Size = New System.Drawing.Size(55, 27)
        Me.bannul_filtre.TabIndex = 32
        Me.bannul_filtre.Text = "Annul"
        Me.bannul_filtre.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.inv_filtre)
        Me.GroupBox3.Location = New System.Drawing.Point(382, 73)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(111, 53)
        Me.GroupBox3.TabIndex = 18
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Inversion"
        '
        'inv_filtre
        '
        Me.inv_filtre.AutoSize = True
        Me.inv_filtre.Location = New System.Drawing.Point(10, 23)
        Me.inv_filtre.Name = "inv_filtre"
        Me.inv_filtre.Size = New System.Drawing.Size(70, 18)
        Me.inv_filtre.TabIndex = 30
        Me.inv_filtre.Text = "Inversion"
        Me.inv_filtre.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(15, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 14)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Dimension"
        '
        'Sup_filtre
        '
        Me.Sup_filtre.AcceptsReturn = True
        Me.Sup_filtre.Location = New System.Drawing.Point(269, 65)
        Me.Sup_filtre.Name = "Sup_filtre"
        Me.Sup_filtre.Size = New System.Drawing.Size(79, 20)
        Me.Sup_filtre.TabIndex = 28
        '
        'liste_dims_filtre
        '
        Me.liste_dims_filtre.FormattingEnabled = True
        Me.liste_dims_filtre.Location = New System.Drawing.Point(6, 40)
        Me.liste_dims_filtre.Name = "liste_dims_filtre"
        Me.liste_dims_filtre.Size = New System.Drawing.Size(120, 22)
        Me.liste_dims_filtre.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(157, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(114, 16)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Filtres avancés"
        '
        'ExportCSVToolStripMenuItem
        '
        Me.ExportCSVToolStripMenuItem.Name = "ExportCSVToolStripMenuItem"
        Me.ExportCSVToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExportCSVToolStripMenuItem.Text = "Export CSV "
        '
        'sg_cube
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 589)
        Me.Controls.Add(Me.pfiltre)
        Me.Controls.Add(Me.Pfiltre_avance)
        Me.Controls.Add(Me.formules)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.sg_pivot)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "sg_cube"
        Me.Text = "Résultat"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.menucube.ResumeLayout(False)
        CType(Me.ContourCube1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourHeaderFooterEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourPrintReport1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourStyleEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourSlice1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourStyleHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourStylesheet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContourPDFReport1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.formules.ResumeLayout(False)
        Me.formules.PerformLayout()
        Me.pfiltre.ResumeLayout(False)
        Me.pfiltre.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Pfiltre_avance.ResumeLayout(False)
        Me.Pfiltre_avance.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
