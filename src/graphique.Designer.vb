<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class graphique
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim series3 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim Serie3Vis As DevExpress.XtraCharts.LineSeriesView = New DevExpress.XtraCharts.LineSeriesView()
        Dim series4 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim StackedBarView2 As DevExpress.XtraCharts.LineSeriesView = New DevExpress.XtraCharts.LineSeriesView()
        Dim LineView10 As DevExpress.XtraCharts.LineSeriesView = New DevExpress.XtraCharts.LineSeriesView()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ImprExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImpressionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HtmlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PdfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TypeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LignesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Barres2dToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AiresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Camembert2DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Camembert3dToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisuEnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CameleonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BroullardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DéfautToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NordiqueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PastelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TerreCuiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArbresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChartControl1 = New DevExpress.XtraCharts.ChartControl()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.ChartControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(series3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Serie3Vis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(series4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(StackedBarView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LineView10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImprExportToolStripMenuItem, Me.TypeToolStripMenuItem, Me.LookToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(917, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ImprExportToolStripMenuItem
        '
        Me.ImprExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImpressionToolStripMenuItem, Me.ExportToolStripMenuItem})
        Me.ImprExportToolStripMenuItem.Name = "ImprExportToolStripMenuItem"
        Me.ImprExportToolStripMenuItem.Size = New System.Drawing.Size(87, 20)
        Me.ImprExportToolStripMenuItem.Text = "Impr. / Export"
        '
        'ImpressionToolStripMenuItem
        '
        Me.ImpressionToolStripMenuItem.Name = "ImpressionToolStripMenuItem"
        Me.ImpressionToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.ImpressionToolStripMenuItem.Text = "Impression"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HtmlToolStripMenuItem, Me.ExcelToolStripMenuItem, Me.PdfToolStripMenuItem, Me.ImageToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.ExportToolStripMenuItem.Text = "Export"
        '
        'HtmlToolStripMenuItem
        '
        Me.HtmlToolStripMenuItem.Name = "HtmlToolStripMenuItem"
        Me.HtmlToolStripMenuItem.Size = New System.Drawing.Size(104, 22)
        Me.HtmlToolStripMenuItem.Text = "Html"
        '
        'ExcelToolStripMenuItem
        '
        Me.ExcelToolStripMenuItem.Name = "ExcelToolStripMenuItem"
        Me.ExcelToolStripMenuItem.Size = New System.Drawing.Size(104, 22)
        Me.ExcelToolStripMenuItem.Text = "Excel"
        '
        'PdfToolStripMenuItem
        '
        Me.PdfToolStripMenuItem.Name = "PdfToolStripMenuItem"
        Me.PdfToolStripMenuItem.Size = New System.Drawing.Size(104, 22)
        Me.PdfToolStripMenuItem.Text = "Pdf"
        '
        'ImageToolStripMenuItem
        '
        Me.ImageToolStripMenuItem.Name = "ImageToolStripMenuItem"
        Me.ImageToolStripMenuItem.Size = New System.Drawing.Size(104, 22)
        Me.ImageToolStripMenuItem.Text = "Image"
        '
        'TypeToolStripMenuItem
        '
        Me.TypeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LignesToolStripMenuItem, Me.Barres2dToolStripMenuItem, Me.AiresToolStripMenuItem, Me.Camembert2DToolStripMenuItem, Me.Camembert3dToolStripMenuItem, Me.VisuEnToolStripMenuItem})
        Me.TypeToolStripMenuItem.Name = "TypeToolStripMenuItem"
        Me.TypeToolStripMenuItem.Size = New System.Drawing.Size(43, 20)
        Me.TypeToolStripMenuItem.Text = "Type"
        '
        'LignesToolStripMenuItem
        '
        Me.LignesToolStripMenuItem.Name = "LignesToolStripMenuItem"
        Me.LignesToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.LignesToolStripMenuItem.Text = "Lignes"
        '
        'Barres2dToolStripMenuItem
        '
        Me.Barres2dToolStripMenuItem.Name = "Barres2dToolStripMenuItem"
        Me.Barres2dToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.Barres2dToolStripMenuItem.Text = "Barres 2d"
        '
        'AiresToolStripMenuItem
        '
        Me.AiresToolStripMenuItem.Name = "AiresToolStripMenuItem"
        Me.AiresToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AiresToolStripMenuItem.Text = "Aires"
        '
        'Camembert2DToolStripMenuItem
        '
        Me.Camembert2DToolStripMenuItem.Name = "Camembert2DToolStripMenuItem"
        Me.Camembert2DToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.Camembert2DToolStripMenuItem.Text = "Camembert 2D"
        '
        'Camembert3dToolStripMenuItem
        '
        Me.Camembert3dToolStripMenuItem.Name = "Camembert3dToolStripMenuItem"
        Me.Camembert3dToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.Camembert3dToolStripMenuItem.Text = "Camembert 3d"
        '
        'VisuEnToolStripMenuItem
        '
        Me.VisuEnToolStripMenuItem.Name = "VisuEnToolStripMenuItem"
        Me.VisuEnToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.VisuEnToolStripMenuItem.Text = "Visu en %"
        Me.VisuEnToolStripMenuItem.Visible = False
        '
        'LookToolStripMenuItem
        '
        Me.LookToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CameleonToolStripMenuItem, Me.BroullardToolStripMenuItem, Me.DéfautToolStripMenuItem, Me.NordiqueToolStripMenuItem, Me.PastelToolStripMenuItem, Me.TerreCuiteToolStripMenuItem, Me.ArbresToolStripMenuItem})
        Me.LookToolStripMenuItem.Name = "LookToolStripMenuItem"
        Me.LookToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.LookToolStripMenuItem.Text = "Look"
        '
        'CameleonToolStripMenuItem
        '
        Me.CameleonToolStripMenuItem.Name = "CameleonToolStripMenuItem"
        Me.CameleonToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CameleonToolStripMenuItem.Text = "Cameleon"
        '
        'BroullardToolStripMenuItem
        '
        Me.BroullardToolStripMenuItem.Name = "BroullardToolStripMenuItem"
        Me.BroullardToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BroullardToolStripMenuItem.Text = "Broullard"
        '
        'DéfautToolStripMenuItem
        '
        Me.DéfautToolStripMenuItem.Name = "DéfautToolStripMenuItem"
        Me.DéfautToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DéfautToolStripMenuItem.Text = "Défaut"
        '
        'NordiqueToolStripMenuItem
        '
        Me.NordiqueToolStripMenuItem.Name = "NordiqueToolStripMenuItem"
        Me.NordiqueToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NordiqueToolStripMenuItem.Text = "Nordique"
        '
        'PastelToolStripMenuItem
        '
        Me.PastelToolStripMenuItem.Name = "PastelToolStripMenuItem"
        Me.PastelToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PastelToolStripMenuItem.Text = "Pastel"
        '
        'TerreCuiteToolStripMenuItem
        '
        Me.TerreCuiteToolStripMenuItem.Name = "TerreCuiteToolStripMenuItem"
        Me.TerreCuiteToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TerreCuiteToolStripMenuItem.Text = "Terre cuite"
        '
        'ArbresToolStripMenuItem
        '
        Me.ArbresToolStripMenuItem.Name = "ArbresToolStripMenuItem"
        Me.ArbresToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ArbresToolStripMenuItem.Text = "Arbres"
        '
        'ChartControl1
        '
        Me.ChartControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartControl1.Location = New System.Drawing.Point(0, 24)
        Me.ChartControl1.Name = "ChartControl1"
        series3.Name = "Series 1"
        series3.View = Serie3Vis
        series3.PointOptionsTypeName = "PointOptions"
        series4.Name = "Series 2"
        series4.View = StackedBarView2
        series4.PointOptionsTypeName = "PointOptions"
        Me.ChartControl1.Series.AddRange(New DevExpress.XtraCharts.Series() {series3, series4})
        Me.ChartControl1.SeriesTemplate.View = LineView10
        Me.ChartControl1.SeriesTemplate.PointOptionsTypeName = "PointOptions"
        Me.ChartControl1.Size = New System.Drawing.Size(917, 673)
        Me.ChartControl1.TabIndex = 3
        '
        'graphique
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(917, 697)
        Me.Controls.Add(Me.ChartControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "graphique"
        Me.Text = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Serie3Vis, System.ComponentModel.ISupportInitialize).EndInit()
        CType(series3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(StackedBarView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(series4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LineView10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Series1 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ImprExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImpressionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TypeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HtmlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PdfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LignesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Barres2dToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AiresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Camembert2DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Camembert3dToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisuEnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChartControl1 As DevExpress.XtraCharts.ChartControl
    Friend WithEvents LookToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CameleonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BroullardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DéfautToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NordiqueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PastelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TerreCuiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArbresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
