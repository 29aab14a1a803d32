' Builds a pivot grid when the form loads, driven by settings held outside this method. It fills
' one data table from up to ten recordsets, or reuses an existing table. It then turns
' comma-separated lists of dimensions, measures, formulas and date parts into cube dimensions,
' base facts, facts and slice axes, and activates the grid sg_pivot. Each list entry may carry
' extra "!"-separated fields for totals, type, aggregation and format, and parallel title lists
' are read by position. Styles that colour negative and positive values are attached to chosen
' facts. A saved grid layout may then replace sg_pivot, the cube may be exported and the form
' closed, and freeze and filter settings come last so they act on the final grid.
Option Explicit On

Imports ContourComponents.OLAP

Partial Public Class sg_cube
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as the form's Load handler. Everything it reads (p_recordset…p_recordset9,
    ''' les_dimensions, les_mesures, les_formules, le_champ_date, p_look, p_frooze and the rest)
    ''' must be set before the form is shown, because the method only reads them once and clears
    ''' several of them as it goes.
    ''' </summary>
    Public Sub sg_cube_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' h and g are never assigned in this method, so they stay 0 and are only used for
        ' MaximumSize further down.
        Dim h, g As Integer
        Dim c As Short
        Dim le_sans_total As String
        Dim dim_temp, le_type, mes_temp, le_type_calcul, le_format As String

        Dim ma_dim_temp, le_format_inv As String

        Dim mon_champ_dim As ContourComponents.OLAP.CubeDim
        Dim mon_champ_slice As ContourComponents.OLAP.SliceDim
        Dim mon_champ_view_dim As ContourComponents.OLAP.ViewDim
        Dim le_format_defaut As String
        Dim mon_champ_grid As ContourComponents.OLAP.GridFact
        Dim show_format As Boolean
        ' One condition object is built per styled fact and handed to the negative and positive
        ' style rules created for it.
        Dim la_condition As ComparatorCondition
        Dim un_champ_grid As ContourComponents.OLAP.GridFact
        Dim mon_style_positif As StyleRule
        Dim mon_style_negatif As StyleRule
        ' Empty until each measure or formula sets its own format, falling back to format_defaut.
        le_format_defaut = ""

        '=============================================================================================
        '-------------------------CREATION DES COMPOSANTS DU CUBE(DIM, FACTS, VIEWDIMS..)-------------
        '=============================================================================================
        If p_on_exporte = "O" Then Me.Visible = False


        ' A frozen grid loses its tools, save, read, layout and tree-view menus here; the grid
        ' itself is locked later, after any layout reload, so the lock also covers a reloaded
        ' grid.
        If UCase(p_frooze) = "O" Then
            OutilsToolStripMenuItem.Enabled = False
            VerticalToolStripMenuItem.Enabled = False
            SauvegardeToolStripMenuItem.Enabled = False
            LectureToolStripMenuItem.Enabled = False
            TreeViewToolStripMenuItem.Enabled = False
        End If

        ' The half-frozen mode only hides the filter and format menus and leaves pivoting allowed.
        If UCase(p_demi_frooze) = "O" Then
            SuppressionFiltresToolStripMenuItem.Visible = False
            formatdonnee1.Visible = False
            FormatEtDonnéesToolStripMenuItem.Visible = False
            FiltresAvancésToolStripMenuItem.Visible = False
        End If

        Me.VerticalToolStripMenuItem.Checked = False
        Me.HorizontalToolStripMenuItem.Checked = False
        ' In "lecture" mode the method stops after menu setup, so no data is bound and no cube is
        ' built here.
        If la_methode = "lecture" Then Exit Sub
        Me.sg_pivot.Dock = DockStyle.Fill

        ' Set before the fill so the data set that receives the recordsets compares strings
        ' without regard to case.
        _cubeDataSet.CaseSensitive = False
        Try
            ' When no global number format was given, measures and formulas without their own
            ' format use this one, with a space as the thousands separator.
            If format_defaut = "" Then format_defaut = "### ### ##0.00"
            '=============================================================================================
            'ajout des recordsets dans le dataset et création de la table principale avec les données
            '=============================================================================================

            If Not p_recordset Is Nothing Then
                ' Every recordset is filled into the same "table_cube" table, so rows from
                ' p_recordset1 to p_recordset9 are appended to those of p_recordset. They are only
                ' read when p_recordset itself is set. Each variable is set to Nothing after its
                ' fill so a later load does not add the same rows twice.
                _dataAdapter.Fill(_cubeDataSet, p_recordset, "table_cube")
                p_recordset = Nothing
                If Not p_recordset1 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset1, "table_cube")
                    p_recordset1 = Nothing
                    ' A collection is forced after each of the second to sixth recordsets; the
                    ' last four are released without one.
                    GC.Collect()
                End If
                If Not p_recordset2 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset2, "table_cube")
                    p_recordset2 = Nothing
                    GC.Collect()
                End If
                If Not p_recordset3 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset3, "table_cube")
                    p_recordset3 = Nothing
                    GC.Collect()
                End If
                If Not p_recordset4 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset4, "table_cube")
                    p_recordset4 = Nothing
                    GC.Collect()
                End If
                If Not p_recordset5 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset5, "table_cube")
                    p_recordset5 = Nothing
                    GC.Collect()
                End If
                If Not p_recordset6 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset6, "table_cube")
                    p_recordset6 = Nothing
                End If
                If Not p_recordset7 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset7, "table_cube")
                    p_recordset7 = Nothing
                End If
                If Not p_recordset8 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset8, "table_cube")
                    p_recordset8 = Nothing
                End If
                If Not p_recordset9 Is Nothing Then
                    _dataAdapter.Fill(_cubeDataSet, p_recordset9, "table_cube")
                    p_recordset9 = Nothing
                End If
                ' From here on p_DataTable is the table every column lookup below goes through, so
                ' it must exist in both branches.
                p_DataTable = _cubeDataSet.Tables("table_cube")
                p_DataTable.CaseSensitive = False
                For Each cols As DataColumn In p_DataTable.Columns
                    ' Column names are lowercased, so cube, slice and view names taken from
                    ' ColumnName below are lowercase even when the lists spell them otherwise. A
                    ' saved layout or filter that names columns must use the lowercase spelling.
                    cols.ColumnName = LCase(cols.ColumnName)
                Next
                ' The adapter is disposed only in this branch, after the last fill.
                ContourCube1.SetDataBinding(_cubeDataSet, "table_cube")
                _dataAdapter.Dispose()
            Else
                ' Without a first recordset, p_DataTable must already be set, and the cube binds
                ' to its own data set and table name.
                ContourCube1.SetDataBinding(p_DataTable.DataSet, p_DataTable.TableName)
            End If
            'ajout des champs dimensionnels dans le cube et déclaration du datasource, de la stylesheet et du titre

            ContourSlice1.Cube = ContourCube1
            sg_pivot.View.Slice = ContourSlice1
            sg_pivot.WordWrap = True
            sg_pivot.View.Stylesheet = ContourStylesheet1
            sg_pivot.TitleSettings.Text = le_titre
            sg_pivot.TitleSettings.Visible = True
            If p_texte_entete <> "" Then
                ' The array ends up with two slots after ReDim; only the first one holds the
                ' trimmed header text.
                Dim montexte(-1) As String
                ReDim montexte(1)
                montexte(0) = Trim(p_texte_entete)
                sg_pivot.Header.Text = montexte
                sg_pivot.Header.Visible = True
                ' A 6-point font in a 25-pixel band keeps the header text to a single thin strip
                ' above the grid.
                sg_pivot.Header.Font = New Font("Arial", 6, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                sg_pivot.Header.Height = 25
            End If
            ' With h and g at 0 this passes a 0 by 0 size, which WinForms reads as no maximum form
            ' size.
            Me.MaximumSize = New System.Drawing.Size(h, g)
            '======================================================================================================
            'parcours de la liste des champs dimensions afin de les inclure dans la dimension cube et dans le slice
            '======================================================================================================
            If les_dimensions <> "" Then

                ' Each comma-separated entry of les_dimensions becomes one cube dimension and one
                ' slice dimension on the outside axis. The caption comes from les_titres_dim at
                ' the same position, so both lists must stay aligned.
                For c = 1 To mes_fonctions.num_entries(les_dimensions, ",")
                    dim_temp = ""
                    le_type = ""
                    le_format = ""
                    le_sans_total = ""

                    mon_champ_dim = New ContourComponents.OLAP.CubeDim()
                    ' An entry is either a bare column name or "column!totals!type!format". For
                    ' example "region!O!string!" gives dim_temp "region", le_sans_total "O",
                    ' le_type "string" and an empty format. The field values are reset at the top
                    ' of each pass, so one entry's options never carry over to the next.
                    dim_temp = mes_fonctions.entry(les_dimensions, c, ",")
                    If mes_fonctions.num_entries(dim_temp, "!") > 1 Then
                        le_sans_total = mes_fonctions.entry(dim_temp, 2, "!")
                        le_type = mes_fonctions.entry(dim_temp, 3, "!")
                        le_format = mes_fonctions.entry(dim_temp, 4, "!")
                        dim_temp = mes_fonctions.entry(dim_temp, 1, "!")
                    End If
                    mon_champ_dim.Caption = mes_fonctions.entry(les_titres_dim, c, ",")
                    ' Taking ColumnName from the looked-up column, rather than dim_temp, makes the
                    ' dimension name follow the table's own spelling; a name missing from the
                    ' table stops the whole build and ends in the message box of the Catch.
                    mon_champ_dim.Name = p_DataTable.Columns.Item(dim_temp).ColumnName
                    mon_champ_dim.SrcName = p_DataTable.Columns.Item(dim_temp).ColumnName

                    ' An empty or "string" type gives a string field; "booleen", "date" and
                    ' "double" pick the other field types, compared without regard to case. Any
                    ' other value leaves FieldType as the component's default.
                    If le_type = "" Or LCase(le_type) = "string" Then mon_champ_dim.FieldType = CubeFieldType.String
                    If LCase(le_type) = "booleen" Then mon_champ_dim.FieldType = CubeFieldType.Boolean
                    If LCase(le_type) = "date" Then mon_champ_dim.FieldType = CubeFieldType.DateTime
                    If LCase(le_type) = "double" Then mon_champ_dim.FieldType = CubeFieldType.Double

                    If le_format <> "" Then mon_champ_dim.Format = le_format
                    ContourCube1.Dims.Add(mon_champ_dim)
                    ' The slice dimension must carry the same name as the cube dimension so the
                    ' slice and the view can find it.
                    mon_champ_slice = New ContourComponents.OLAP.SliceDim()
                    mon_champ_slice.Name = p_DataTable.Columns.Item(dim_temp).ColumnName
                    mon_champ_slice.Axis = DimAxis.Outside
                    ContourSlice1.Dims.Add(mon_champ_slice)

                    If le_format <> "" Then
                        ' The view dimension is looked up by name, so this step relies on the
                        ' slice dimension added just above.
                        sg_pivot.View.Dims.Item(p_DataTable.Columns.Item(dim_temp).ColumnName).Format = le_format
                    End If
                    ' "O" in the second field, in either case, removes totals for this dimension.
                    If UCase(le_sans_total) = "O" Then
                        sg_pivot.View.Dims.Item(p_DataTable.Columns.Item(dim_temp).ColumnName).NoTotals = True
                        le_sans_total = ""
                    End If
                    ' Filtering is enabled again on each pass, so it is on as soon as one
                    ' dimension exists.
                    sg_pivot.View.Dims.Item(p_DataTable.Columns.Item(dim_temp).ColumnName).AutoWidth = True
                    sg_pivot.DimFilter.AllowFilter = True

                Next

            End If

            '==============================================================================================================================
            'parcours de la liste des champs mesures afin de les inclure dans la dimension cube et de créer le gridfact correspondant
            '==============================================================================================================================
            If les_mesures <> "" Then
                ' Each entry of les_mesures becomes a base fact, a cube fact and a grid column,
                ' captioned from les_titres_mes at the same position.
                For c = 1 To mes_fonctions.num_entries(les_mesures, ",")
                    show_format = False
                    mes_temp = ""
                    le_type_calcul = ""
                    le_format = ""
                    ' An entry is either a bare column name or "column!format!calc!extra". For
                    ' example "montant!#,##0!max!" gives le_format_defaut "#,##0", le_type_calcul
                    ' "max" and mes_temp "montant". An empty second field keeps format_defaut.
                    mes_temp = mes_fonctions.entry(les_mesures, c, ",")
                    le_format_defaut = format_defaut
                    If mes_fonctions.num_entries(mes_temp, "!") > 1 Then
                        If mes_fonctions.entry(mes_temp, 2, "!") <> "" Then le_format_defaut = mes_fonctions.entry(mes_temp, 2, "!")
                        le_type_calcul = mes_fonctions.entry(mes_temp, 3, "!")
                        le_format = mes_fonctions.entry(mes_temp, 4, "!")
                        mes_temp = mes_fonctions.entry(mes_temp, 1, "!")
                    End If
                    ' Min, max or count come from the third "!" field, kept in le_type_calcul;
                    ' anything else is summed.
                    If LCase(le_type_calcul) = "min" Or LCase(le_type_calcul) = "max" Or LCase(le_type_calcul) = "count" Then

                        ' The base fact reads the column with the chosen aggregator, and the cube
                        ' fact of the same name wraps it in the matching formula function.
                        ' "montant" with "max" thus yields a Max base fact and a fact
                        ' "MAX($self)".
                        If LCase(le_type_calcul) = LCase("min") Then
                            ContourCube1.BaseFacts.Add(New ContourComponents.OLAP.CubeBaseFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, ContourComponents.OLAP.DatasetAggregator.Min))
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, "MIN($self)"))
                        End If
                        If LCase(le_type_calcul) = LCase("max") Then
                            ContourCube1.BaseFacts.Add(New ContourComponents.OLAP.CubeBaseFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, ContourComponents.OLAP.DatasetAggregator.Max))
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, "MAX($self)"))
                        End If
                        If LCase(le_type_calcul) = LCase("count") Then
                            ContourCube1.BaseFacts.Add(New ContourComponents.OLAP.CubeBaseFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, ContourComponents.OLAP.DatasetAggregator.Count))
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, "COUNT($self)"))
                        End If
                    Else
                        ' Any other calc value, including empty or "O", makes a summed fact; for
                        ' example "prix" alone yields a Sum base fact and "SUM($self)".
                        ContourCube1.BaseFacts.Add(New ContourComponents.OLAP.CubeBaseFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, ContourComponents.OLAP.DatasetAggregator.Sum))
                        ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, "SUM($self)"))
                    End If
                    ' Only an empty or "O" calc value uses the two-argument grid fact; every other
                    ' value, including min, max and count, passes a third True.
                    If le_type_calcul = "" Or UCase(le_type_calcul) = "O" Then
                        sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, True))
                    Else
                        'une deuxieme facts crée
                        sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName, True, True))
                    End If
                    sg_pivot.View.Facts.Item(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName).AutoWidth = True
                    ' The caption is the c-th title from les_titres_mes, so that list must follow
                    ' the order of les_mesures.
                    sg_pivot.View.Facts.Item(p_DataTable.Columns.Item(mes_fonctions.entry(mes_temp, 1, "!")).ColumnName).Caption = mes_fonctions.entry(les_titres_mes, c, ",")
                    ' show_format is set here but is not read anywhere in this method.
                    If le_format = "" Or le_format = "decimal" Then show_format = True
                    ' The format is the measure's own second field when given, otherwise
                    ' format_defaut; the fourth field does not reach the grid.
                    sg_pivot.View.Facts.Item(mes_fonctions.entry(mes_temp, 1, "!")).Appearance.Format = le_format_defaut

                    ' Measures share the form-wide stylesheet ContourStylesheet1, whose style
                    ' holder is assigned after the formula loop.
                    sg_pivot.View.Facts.Item(mes_temp).OwnsStylesheet = True
                    sg_pivot.View.Facts.Item(mes_temp).Stylesheet = ContourStylesheet1

                Next
            End If

            '================================================================================
            'parcours de la liste des champs formules afin de les inclure dans les gridfacts
            '================================================================================
            If les_champs_formules <> "" Then
                ' Tracks whether the "Negatif" and "Positif" styles exist, so they are added once
                ' even when several formulas use safevalofprev.
                Dim ajoute_styles As Boolean = False

                'les fonctions en plus
                ContourCube1.CalcContext.Functions.Add(New ContourComponents.OLAP.CalcFunction("Delta(Val1, Val2)=if(Val1!=0, (Val2-Val1)/%Val1, 0)"))
                '======================================================================================================
                'parcours de la liste des champs mesures selon des formules insérées dans le cube de l'utilisateur
                '======================================================================================================
                For c = 1 To mes_fonctions.num_entries(les_champs_formules, ",")
                    mes_temp = mes_fonctions.entry(les_formules, c, ",")
                    ' The keyword is found anywhere in the lowercased definition. For
                    ' "safevalofprev!montant", field 2 "montant" becomes
                    ' Delta(SafeValOfPrev(montant, 0, Annee, Mois), montant).
                    If InStr(LCase(mes_temp), LCase("safevalofprev")) Then
                        'formule pour avoir les valeurs de l'année précédente en fonction de la periode sélectionnée
                        ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "Delta(SafeValOfPrev(" & mes_fonctions.entry(mes_temp, 2, "!") & "  ,  0, Annee, Mois), " & mes_fonctions.entry(mes_temp, 2, "!") & " )"))
                        sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        If Not ajoute_styles Then
                            ContourStyleHolder1.Styles.Add(New ContourComponents.OLAP.ContourStyle("Negatif"))
                            ContourStyleHolder1.Styles.Add(New ContourComponents.OLAP.ContourStyle("Positif"))
                            ContourStyleHolder1.Styles("Negatif").BackColor = Color.LightSalmon
                            ContourStyleHolder1.Styles("Positif").BackColor = Color.LightBlue
                            ajoute_styles = True
                        End If

                        '====================================================================================
                        'creation de la colonne facts
                        '====================================================================================
                        un_champ_grid = sg_pivot.View.Facts.Item(mes_fonctions.entry(les_champs_formules, c, ","))
                        ' Each such fact gets its own stylesheet instead of ContourStylesheet1, so
                        ' the colour rules stay on this column only.
                        un_champ_grid.Stylesheet = New ContourComponents.OLAP.ContourStylesheet()
                        ' Positive values print with a leading plus and negatives with a minus,
                        ' followed by a percent sign.
                        un_champ_grid.Appearance.Format = "+### ### ##0.00%;-### ### ##0.00%;"
                        '====================================================================================
                        'ajout du style négatif
                        '====================================================================================
                        la_condition = New ComparatorCondition
                        la_condition.Operator = ComparisonOperator.LessThan
                        la_condition.Value = 0

                        ' The rule built from la_condition with LessThan 0 uses the "Negatif"
                        ' style, whose light salmon background is set above.
                        mon_style_negatif = New StyleRule(ContourStyleHolder1.Styles("Negatif"), la_condition)
                        '====================================================================================
                        'ajout du style positif
                        '====================================================================================
                        la_condition.Operator = ComparisonOperator.GreaterThan
                        mon_style_positif = New StyleRule(ContourStyleHolder1.Styles("Positif"), la_condition)
                        ' Both rules go on the column's private stylesheet, and OwnsStylesheet is
                        ' set so the column keeps that stylesheet.
                        un_champ_grid.Stylesheet.Rules.Add(mon_style_positif)
                        un_champ_grid.Stylesheet.Rules.Add(mon_style_negatif)
                        un_champ_grid.OwnsStylesheet = True
                    Else
                        ' The keywords are tested in the order rankdown, rankup, avg, count, min,
                        ' so the first one found wins. A definition containing both "avg" and
                        ' "min" is treated as avg. Field 2 of the entry names the measure, so
                        ' "rankdown!montant" becomes RANKDOWN(montant).
                        If InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("rankdown")) Then
                            'formule rankdown
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "RANKDOWN(" & mes_fonctions.entry(mes_temp, 2, "!") & ")"))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        ElseIf InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("rankup")) Then
                            'formule rankup
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "RANKUP(" & mes_fonctions.entry(mes_temp, 2, "!") & ")"))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        ElseIf InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("avg")) Then
                            'formule avg()
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "AVG(" & mes_fonctions.entry(mes_temp, 2, "!") & ")"))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        ElseIf InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("count")) Then
                            'formule count()
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "COUNT(" & mes_fonctions.entry(mes_temp, 2, "!") & ")"))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        ElseIf InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("min")) Then
                            'formule min
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), "MIN(" & mes_fonctions.entry(mes_temp, 2, "!") & ")"))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                        Else
                            'formule standard
                            ContourCube1.Facts.Add(New ContourComponents.OLAP.CubeFact((mes_fonctions.entry(les_champs_formules, c, ",")), Replace(mes_fonctions.entry(mes_temp, 1, "!"), "¤", ",")))
                            sg_pivot.View.Facts.Add(New ContourComponents.OLAP.GridFact(mes_fonctions.entry(les_champs_formules, c, ","), True))
                            ' Only standard formulas get a caption, which is simply their name;
                            ' the other branches keep the grid fact's own caption.
                            sg_pivot.View.Facts.Item(mes_fonctions.entry(les_champs_formules, c, ",")).Caption = mes_fonctions.entry(les_champs_formules, c, ",")
                        End If

                        ' Formula columns other than safevalofprev use the shared stylesheet, like
                        ' the measures.
                        sg_pivot.View.Facts.Item(mes_fonctions.entry(les_champs_formules, c, ",")).OwnsStylesheet = True
                        sg_pivot.View.Facts.Item(mes_fonctions.entry(les_champs_formules, c, ",")).Stylesheet = ContourStylesheet1
                    End If
                    ' safevalofprev facts keep the percent format set above; every other formula
                    ' takes field 3 of its definition when present and not empty, otherwise
                    ' format_defaut. For example "avg!prix!0.00" gets "0.00", while "avg!prix"
                    ' gets format_defaut.
                    If InStr(LCase(mes_fonctions.entry(les_formules, c, ",")), LCase("safevalofprev")) = 0 Then
                        If mes_fonctions.num_entries(mes_fonctions.entry(les_formules, c, ","), "!") > 2 And mes_fonctions.entry(mes_fonctions.entry(les_formules, c, ","), 3, "!") <> "" Then
                            le_format_defaut = mes_fonctions.entry(mes_fonctions.entry(les_formules, c, ","), 3, "!")
                        Else
                            le_format_defaut = format_defaut
                        End If
                        sg_pivot.View.Facts.Item(mes_fonctions.entry(les_champs_formules, c, ",")).Appearance.Format = le_format_defaut
                    End If
                Next
            End If
            ' The standard styles are added to the holder before it is attached to the shared
            ' stylesheet.
            ContourStyleHolder1.PopulateWithStandardStyles(True)
            ContourStylesheet1.StyleHolder = ContourStyleHolder1
            'ajout des styles positif et négatif sur les champs mesures typés
            If les_types_mesures <> "" Then
                ' The style names differ from "Negatif" and "Positif", so these adds do not repeat
                ' the styles created in the formula loop.
                ContourStyleHolder1.Styles.Add(New ContourComponents.OLAP.ContourStyle("Negatif1"))
                ContourStyleHolder1.Styles.Add(New ContourComponents.OLAP.ContourStyle("Positif1"))
                ContourStyleHolder1.Styles("Negatif1").BackColor = Color.LightSalmon
                ContourStyleHolder1.Styles("Positif1").BackColor = Color.LightBlue
                ' Each entry of les_types_mesures names an existing grid fact, either a measure
                ' column (lowercase) or a formula name. That fact gets a private stylesheet with a
                ' light blue style for positive values and light salmon for negative ones.
                For c = 1 To mes_fonctions.num_entries(les_types_mesures, ",")
                    '====================================================================================
                    'creation de la colonne facts
                    '====================================================================================
                    mon_champ_grid = sg_pivot.View.Facts.Item(mes_fonctions.entry(les_types_mesures, c, ","))
                    ' A fresh stylesheet replaces any one the fact already had, including
                    ' ContourStylesheet1.
                    mon_champ_grid.Stylesheet = New ContourComponents.OLAP.ContourStylesheet()
                    '====================================================================================
                    'ajout du style négatif
                    '====================================================================================
                    la_condition = New ComparatorCondition
                    la_condition.Operator = ComparisonOperator.LessThan
                    la_condition.Value = 0

                    mon_style_negatif = New StyleRule(ContourStyleHolder1.Styles("Negatif1"), la_condition)
                    '====================================================================================
                    'ajout du style positif
                    '====================================================================================
                    la_condition.Operator = ComparisonOperator.GreaterThan
                    mon_style_positif = New StyleRule(ContourStyleHolder1.Styles("Positif1"), la_condition)
                    mon_champ_grid.Stylesheet.Rules.Add(mon_style_positif)
                    mon_champ_grid.Stylesheet.Rules.Add(mon_style_negatif)
                    ' Owning the stylesheet keeps these rules on this fact only.
                    mon_champ_grid.OwnsStylesheet = True
                Next
            End If

            If les_dimensions_inv <> "" Then
                '======================================================================================================
                'parcours de la liste des champs dimensions qui sont inversés
                '======================================================================================================
                For c = 1 To mes_fonctions.num_entries(les_dimensions_inv, ",")
                    ma_dim_temp = ""
                    le_type = ""
                    le_format_inv = ""
                    le_sans_total = ""
                    ma_dim_temp = mes_fonctions.entry(les_dimensions_inv, c, ",")
                    If mes_fonctions.num_entries(ma_dim_temp, "!") > 1 Then
                        le_sans_total = mes_fonctions.entry(ma_dim_temp, 2, "!")
                        le_type = mes_fonctions.entry(ma_dim_temp, 3, "!")
                        le_format_inv = mes_fonctions.entry(ma_dim_temp, 4, "!")
                        ma_dim_temp = mes_fonctions.entry(ma_dim_temp, 1, "!")
                    End If
                    mon_champ_dim = New ContourComponents.OLAP.CubeDim()
                    mon_champ_dim.Caption = mes_fonctions.entry(les_titres_dim_inv, c, ",")
                    ' As above, the name comes from the table column, so an unknown column ends
                    ' the build in the Catch.
                    mon_champ_dim.Name = p_DataTable.Columns.Item(ma_dim_temp).ColumnName
                    mon_champ_dim.SrcName = p_DataTable.Columns.Item(ma_dim_temp).ColumnName

                    ' The type keywords and the fallback are the same as for the outside
                    ' dimensions.
                    If le_type = "" Or LCase(le_type) = "string" Then mon_champ_dim.FieldType = CubeFieldType.String
                    If LCase(le_type) = "booleen" Then mon_champ_dim.FieldType = CubeFieldType.Boolean
                    If LCase(le_type) = "date" Then mon_champ_dim.FieldType = CubeFieldType.DateTime
                    If LCase(le_type) = "double" Then mon_champ_dim.FieldType = CubeFieldType.Double

                    If le_format_inv <> "" Then
                        mon_champ_dim.Format = le_format_inv
                    End If
                    ContourCube1.Dims.Add(mon_champ_dim)
                    mon_champ_slice = New ContourComponents.OLAP.SliceDim()
                    mon_champ_slice.Name = p_DataTable.Columns.Item(ma_dim_temp).ColumnName
                    ' The vertical axis is what sets these dimensions apart from those in
                    ' les_dimensions.
                    mon_champ_slice.Axis = DimAxis.Vertical


                    If le_format_inv <> "" Then
                        ' This format lookup runs before the slice dimension is added on the next
                        ' lines, unlike the outside dimensions, where the slice dimension is added
                        ' first.
                        sg_pivot.View.Dims.Item(p_DataTable.Columns.Item(ma_dim_temp).ColumnName).Format = le_format_inv
                    End If

                    ContourSlice1.Dims.Add(mon_champ_slice)
                    ' Filtering is enabled on each pass, as in the first dimension loop.
                    sg_pivot.DimFilter.AllowFilter = True
                Next

            End If
            '============================================================================================
            'COMPOSANTS DATE
            '============================================================================================
            If le_champ_date <> "" Then
                '-----------ajout des composants YEAR MONTH-----------------------------------
                If UCase(le_type_date) = "YM" Then
                    ' Each date mode adds the raw date column as a DateTime dimension on the
                    ' vertical axis, plus the chosen date parts on the horizontal axis, all
                    ' computed from the same column. Only "YM" is matched without regard to case;
                    ' the other codes must be upper case. An unknown code adds no date dimensions.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ' The part names "Annee" and "Mois" are the ones the SafeValOfPrev formula
                    ' refers to.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Mois", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Month))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Mois", ContourComponents.OLAP.DimAxis.Horizontal))
                End If
                '-----------ajout des composants YEAR QUARTER MONTH WEEK------------------------------
                If le_type_date = "YQMW" Then
                    ' "YQMW" adds year, quarter, month and week, in that order, on the horizontal
                    ' axis.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Trimestre", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Quarter))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Mois", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Month))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Semaine", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Week))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Trimestre", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Mois", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Semaine", ContourComponents.OLAP.DimAxis.Horizontal))

                End If
                '--------------ajout des composants YEAR QUARTER MONTH-------------------------------
                If le_type_date = "YQM" Then
                    ' "YQM" adds year, quarter and month on the horizontal axis, leaving out the
                    ' week.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Trimestre", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Quarter))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Mois", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Month))
                    'creation du champ dimensionnel date
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Trimestre", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Mois", ContourComponents.OLAP.DimAxis.Horizontal))
                End If
                '-----------ajout des composants YEAR MONTH WEEK------------------------------------
                If le_type_date = "YMW" Then
                    ' "YMW" adds year, month and week on the horizontal axis.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Mois", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Month))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Semaine", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Week))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Mois", ContourComponents.OLAP.DimAxis.Horizontal))

                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Semaine", ContourComponents.OLAP.DimAxis.Horizontal))

                End If

                '--------------ajout des composants YEAR WEEK-------------------------------
                If le_type_date = "YW" Then
                    ' "YW" adds only year and week, so no Mois dimension exists for SafeValOfPrev
                    ' formulas.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Semaine", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Week))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Semaine", ContourComponents.OLAP.DimAxis.Horizontal))
                End If
                '-------------- ajout des composants MONTH WEEK------------------------------
                If le_type_date = "MW" Then
                    ' "MW" adds month and week without a year, so neither Annee nor SafeValOfPrev
                    ' formulas can be used with it.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Mois", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Month))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Semaine", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Week))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Mois", ContourComponents.OLAP.DimAxis.Horizontal))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Semaine", ContourComponents.OLAP.DimAxis.Horizontal))
                End If

                '--------------ajout YEAR----------------------------
                If le_type_date = "Y" Then
                    ' "Y" adds only the year beside the raw date.
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, p_DataTable.Columns.Item(le_champ_date).ColumnName, CubeFieldType.DateTime))
                    ContourCube1.Dims.Add(New ContourComponents.OLAP.CubeDim("Annee", p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimModifier.Year))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim(p_DataTable.Columns.Item(le_champ_date).ColumnName, ContourComponents.OLAP.DimAxis.Vertical))
                    ContourSlice1.Dims.Add(New ContourComponents.OLAP.SliceDim("Annee", ContourComponents.OLAP.DimAxis.Horizontal))
                End If


            End If
            '----------------------------on vérifie la formule------------------------------------------
            ContourCube1.CalcContext.CheckFormula("la_formule", FormulaCheckLevel.DataSource, True)
            ' The grid sits below the menu strip and is anchored on all sides, so it resizes with
            ' the form.
            Me.sg_pivot.Top = MenuStrip1.Height
            Me.sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
            Me.sg_pivot.Width = Me.Width - 10
            Me.sg_pivot.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' The grid is activated only after every dimension, fact and style has been added.
            sg_pivot.Active = True
            'ceci permet de réduire les dimensions qui sont automatiquement marquées comme ouvertes

            Dim a, b As Short

            a = 0
            b = 0
            ' ouvert_v picks, counting from 1, which outside-axis view dimension to collapse, and
            ' only that one. With view dimensions [A outside, B vertical, C outside] and ouvert_v
            ' = 2, the loop reaches C at a = 3, b = 2, collapses it and stops. A value of 0
            ' collapses nothing.
            If ouvert_v <> 0 Then
                For Each mon_champ_view_dim In sg_pivot.View.Dims
                    a += 1
                    ' a counts every view dimension so that a - 1 is the index of the current one,
                    ' while b counts only the matching axis.
                    If sg_pivot.View.Dims.Item(a - 1).Axis = ContourComponents.OLAP.DimAxis.Outside Then
                        b += 1
                        If b = ouvert_v Then
                            sg_pivot.View.Dims.Item(a - 1).Collapse(True, True)
                            Exit For
                        End If
                    End If
                Next
            End If
            a = 0
            b = 0
            ' ouvert_h works the same way on horizontal-axis dimensions, for example the date
            ' parts Annee or Mois.
            If ouvert_h <> 0 Then
                For Each mon_champ_view_dim In sg_pivot.View.Dims
                    a += 1
                    If sg_pivot.View.Dims.Item(a - 1).Axis = ContourComponents.OLAP.DimAxis.Horizontal Then
                        b += 1

                        If b = ouvert_h Then
                            sg_pivot.View.Dims.Item(a - 1).Collapse(True, True)
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure in the build, such as an unknown column name, only shows its message.
            ' The method then goes on to the layout, export, freeze and filter steps with whatever
            ' was built so far.
            MsgBox(ex.Message)
        End Try

        '============================================================================================================
        ' rechargeement en cas d'utilisation de la fonction de sauvegarde/lecture de structure de grille
        '===============================================================================================================
        If p_look <> "" Then

            Dim le_titre_grille As String
            le_titre_grille = ""

            ' The old grid is removed from the form and disposed before its variable is replaced.
            Me.Controls.Remove(Me.sg_pivot)
            Me.sg_pivot.Dispose()
            Me.sg_pivot = Nothing
            Me.sg_pivot = New ContourGrid
            Dim micube As MicroCube

            micube = MicroCube.LoadMetadata(p_look)
            ' With more than one view in the first slice, the second view is used; otherwise the
            ' only one.
            If micube.Cube.Slices(0).Views.Count > 1 Then
                Me.sg_pivot = CType(micube.Cube.Slices(0).Views(1), GridView).Client
            Else
                Me.sg_pivot = CType(micube.Cube.Slices(0).Views(0), GridView).Client
            End If

            ' Binding the loaded cube to ContourCube1's data source and member reuses the rows
            ' already loaded instead of reading the recordsets again.
            Me.sg_pivot.View.Cube.SetDataBinding(Me.ContourCube1.DataSource, ContourCube1.DataMember)
            Me.sg_pivot.TitleSettings.Visible = True
            ' The title is the last "\"-separated part of p_look; for example a p_look ending in
            ' "\ventes" gives the title "ventes".
            le_titre_grille = mes_fonctions.entry(p_look, mes_fonctions.num_entries(p_look, "\"), "\")
            Me.sg_pivot.TitleSettings.Text = le_titre_grille


            ' The same placement as the built grid, applied before the new grid is added to the
            ' form.
            Me.sg_pivot.Top = MenuStrip1.Height
            Me.sg_pivot.Height = Me.Height - MenuStrip1.Height - 40
            Me.sg_pivot.Width = Me.Width - 10
            Me.sg_pivot.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Me.Controls.Add(Me.sg_pivot)

            ' Clearing p_look means a later load builds the grid from the lists again instead of
            ' reloading this layout.
            p_look = ""
            micube = Nothing
            sg_pivot.Active = True
            sg_pivot.Header.AboveTitle = True
        End If
        If p_on_exporte = "O" Then
            ' The export saves ContourCube1, the cube built from the lists, even when a layout was
            ' loaded into sg_pivot. Execution continues past Close to the freeze and filter steps
            ' below.
            MicroCube.SaveCube(ContourCube1, p_nom_fichier)
            Me.Close()
        End If

        ' Placed after the layout reload, so the lock also applies to a grid loaded from p_look.
        If UCase(p_frooze) = "O" Then ' blocage de la grille: pas de pivot mais la somme totale en niveau inférieur
            sg_pivot.AllowDimOutside = False
            sg_pivot.AllowPivot = False
            sg_pivot.AllowDrop = False
            sg_pivot.FactsList.AllowFilter = False
            sg_pivot.DimFilter.AllowFilter = False
        End If

        If p_dim_filtre <> "" Then
            ' Runs last, only when p_dim_filtre is set, so it sees the final sg_pivot after any
            ' reload and freeze.
            applique_filtre()
        End If


    End Sub

End Class
