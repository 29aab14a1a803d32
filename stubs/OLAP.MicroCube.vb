' Stand-in for ContourComponents.OLAP (an OLAP cube library that no registry serves): MicroCube saves
' and loads cubes (.cube: data and metadata; .cubes: metadata alone) in an XML format of its own.
'
' Format: <MicroCube Version="1"> holding the cube's <Dim>, <BaseFact>, <Fact> and <Function>
' elements, then one <Slice> a slice (its <Dim>s with Axis, <Hidden Dim=..><Value Text=../></Hidden>
' for the committed dimension filter, and a <View> a grid view: axes, dims, facts with their
' stylesheet rules, grid <Title> and <Header>), then, in a .cube file, <Data> holding the bound table
' as a DataSet written with its schema. Every value sits in an attribute; an absent attribute is
' Nothing.
Imports System.Globalization
Imports System.IO
Imports System.Xml

Namespace ContourComponents.OLAP

    Public Class MicroCube
        Public Property Cube As ContourCube

        ''' <summary>A cube with its data read from a file that SaveCube wrote.</summary>
        Public Shared Function LoadCube(ByVal file As String) As MicroCube
            Dim m = Load(file)
            m.Cube.SetDataBinding(Nothing, file)
            Return m
        End Function

        ''' <summary>A cube with no data from a file written by SaveMetadata (or SaveCube).</summary>
        Public Shared Function LoadMetadata(ByVal file As String) As MicroCube
            Return Load(file)
        End Function

        Public Shared Sub SaveCube(ByVal cube As ContourCube, ByVal file As String)
            Save(cube, file, True)
        End Sub

        Public Shared Sub SaveMetadata(ByVal cube As ContourCube, ByVal file As String)
            Save(cube, file, False)
        End Sub

        ''' <summary>The table saved in a .cube file; Nothing when the file holds no data.</summary>
        Friend Shared Function ReadData(ByVal file As String) As DataTable
            Dim data = ReadDoc(file).DocumentElement.SelectSingleNode("Data")
            If data Is Nothing Then Return Nothing
            Dim setNode = Elements(data).FirstOrDefault()
            If setNode Is Nothing Then Return Nothing
            Dim ds As New DataSet
            ds.ReadXml(New XmlNodeReader(setNode), XmlReadMode.ReadSchema)
            Return If(ds.Tables.Count = 0, Nothing, ds.Tables(0))
        End Function

        ' ---------------------------------------------------------------- writing

        Private Shared Sub Save(ByVal cube As ContourCube, ByVal file As String, ByVal withData As Boolean)
            Dim doc As New XmlDocument
            Dim root = Add(doc, doc, "MicroCube")
            Put(root, "Version", "1")
            For Each d In cube.Dims
                Dim e = Add(doc, root, "Dim")
                Put(e, "Name", d.Name)
                Put(e, "SrcName", d.SrcName)
                Put(e, "Caption", d.OwnCaption)
                Put(e, "FieldType", d.FieldType.ToString())
                Put(e, "Format", d.Format)
                Put(e, "Modifier", d.Modifier.ToString())
            Next
            For Each b In cube.BaseFacts
                Dim e = Add(doc, root, "BaseFact")
                Put(e, "Name", b.Name)
                Put(e, "SrcName", b.SrcName)
                Put(e, "Caption", b.OwnCaption)
                Put(e, "Aggregator", b.Aggregator.ToString())
            Next
            For Each f In cube.Facts
                Dim e = Add(doc, root, "Fact")
                Put(e, "Name", f.Name)
                Put(e, "Formula", f.Formula)
                Put(e, "Caption", f.OwnCaption)
                Put(e, "Active", XmlConvert.ToString(f.Active))
            Next
            For Each fn In cube.CalcContext.Functions
                Put(Add(doc, root, "Function"), "Text", fn.Text)
            Next
            For Each s In cube.Slices
                Dim se = Add(doc, root, "Slice")
                For Each sd In s.Dims
                    Dim e = Add(doc, se, "Dim")
                    Put(e, "Name", sd.Name)
                    Put(e, "Axis", {"Outside", "Vertical", "Horizontal"}(CInt(sd.Axis)))
                Next
                For Each kv In s.DimensionsFilter.Hidden
                    If kv.Value.Count = 0 Then Continue For
                    Dim he = Add(doc, se, "Hidden")
                    Put(he, "Dim", kv.Key)
                    For Each v In kv.Value
                        Put(Add(doc, he, "Value"), "Text", v)
                    Next
                Next
                For Each v In s.Views
                    Dim gv = TryCast(v, GridView)
                    If gv Is Nothing OrElse gv.Client Is Nothing Then Continue For
                    SaveView(doc, Add(doc, se, "View"), gv)
                Next
            Next
            If withData AndAlso cube.Table IsNot Nothing Then
                Dim ds As New DataSet("CubeData")
                ds.Tables.Add(cube.Table.Copy())
                Dim sw As New StringWriter(CultureInfo.InvariantCulture)
                ds.WriteXml(sw, XmlWriteMode.WriteSchema)
                Dim part As New XmlDocument
                part.LoadXml(sw.ToString())
                Add(doc, root, "Data").AppendChild(doc.ImportNode(part.DocumentElement, True))
            End If
            Dim settings As New XmlWriterSettings With {.Indent = True, .NewLineHandling = NewLineHandling.Entitize}
            Using fs = System.IO.File.Create(file), w = XmlWriter.Create(fs, settings)
                doc.Save(w)
            End Using
        End Sub

        Private Shared Sub SaveView(ByVal doc As XmlDocument, ByVal ve As XmlElement, ByVal v As GridView)
            Put(ve, "NoTotals", XmlConvert.ToString(v.NoTotals))
            Put(ve, "NoGrandTotals", XmlConvert.ToString(v.NoGrandTotals))
            For Each ax In {v.VerticalAxis, v.HorizontalAxis}
                Dim e = Add(doc, ve, "Axis")
                Put(e, "Kind", If(ax Is v.VerticalAxis, "Vertical", "Horizontal"))
                Put(e, "TreeMode", XmlConvert.ToString(ax.TreeMode))
                Put(e, "DrillDownLevel", XmlConvert.ToString(ax.DrillDownLevel))
            Next
            For Each d In v.Dims
                Dim e = Add(doc, ve, "Dim")
                Put(e, "Name", d.Name)
                ' The view dim's own format: its Format when that differs from the cube dim's.
                Dim cd = d.CubeDim
                If cd Is Nothing OrElse d.Format <> cd.Format Then Put(e, "Format", d.Format)
                Put(e, "NoTotals", XmlConvert.ToString(d.NoTotals))
                Put(e, "AutoWidth", XmlConvert.ToString(d.AutoWidth))
                Put(e, "Collapsed", XmlConvert.ToString(d.Collapsed))
                Put(e, "Caption", d.OwnCaption)
            Next
            For Each f In v.Facts
                Dim e = Add(doc, ve, "Fact")
                Put(e, "Name", f.Name)
                Put(e, "Caption", f.OwnCaption)
                Put(e, "Engaged", XmlConvert.ToString(f.Engaged))
                Put(e, "AutoWidth", XmlConvert.ToString(f.AutoWidth))
                Put(e, "Format", f.Appearance.Format)
                Put(e, "OwnsStylesheet", XmlConvert.ToString(f.OwnsStylesheet))
                If f.Stylesheet IsNot Nothing Then
                    Dim sh = Add(doc, e, "Stylesheet")
                    For Each r In f.Stylesheet.Rules
                        Dim re = Add(doc, sh, "Rule")
                        If r.Style IsNot Nothing Then
                            Put(re, "Style", r.Style.Name)
                            Put(re, "BackColor", ColorText(r.Style.BackColor))
                        End If
                        If r.Condition IsNot Nothing Then
                            Put(re, "Operator", r.Condition.Operator.ToString())
                            If r.Condition.Value IsNot Nothing Then Put(re, "Value", Convert.ToString(r.Condition.Value, CultureInfo.InvariantCulture))
                        End If
                    Next
                End If
            Next
            Dim g = v.Client
            Dim te = Add(doc, ve, "Title")
            Put(te, "Text", g.TitleSettings.Text)
            Put(te, "Visible", XmlConvert.ToString(g.TitleSettings.Visible))
            Dim hd = Add(doc, ve, "Header")
            Put(hd, "Visible", XmlConvert.ToString(g.Header.Visible))
            Put(hd, "Height", XmlConvert.ToString(g.Header.Height))
            Put(hd, "AboveTitle", XmlConvert.ToString(g.Header.AboveTitle))
            If g.Header.Text IsNot Nothing Then
                For Each line In g.Header.Text
                    Put(Add(doc, hd, "Line"), "Text", line)
                Next
            End If
        End Sub

        Private Shared Function Add(ByVal doc As XmlDocument, ByVal parent As XmlNode, ByVal name As String) As XmlElement
            Dim e = doc.CreateElement(name)
            parent.AppendChild(e)
            Return e
        End Function

        ''' <summary>Sets an attribute; Nothing leaves it out.</summary>
        Private Shared Sub Put(ByVal e As XmlElement, ByVal name As String, ByVal value As String)
            If value IsNot Nothing Then e.SetAttribute(name, value)
        End Sub

        Private Shared Function ColorText(ByVal c As Color) As String
            If c.IsEmpty Then Return ""
            If c.IsNamedColor Then Return c.Name
            Return "#" & c.ToArgb().ToString("X8")
        End Function

        ' ---------------------------------------------------------------- reading

        Private Shared Function ReadDoc(ByVal file As String) As XmlDocument
            Dim doc As New XmlDocument
            Using fs = System.IO.File.OpenRead(file)
                doc.Load(fs)
            End Using
            Return doc
        End Function

        Private Shared Function Elements(ByVal parent As XmlNode, Optional ByVal name As String = Nothing) As List(Of XmlElement)
            Return parent.ChildNodes.OfType(Of XmlElement)().Where(Function(e) name Is Nothing OrElse e.Name = name).ToList()
        End Function

        ''' <summary>An attribute's value; Nothing when absent.</summary>
        Private Shared Function [Get](ByVal e As XmlElement, ByVal name As String) As String
            Return If(e.HasAttribute(name), e.GetAttribute(name), Nothing)
        End Function

        Private Shared Function Flag(ByVal e As XmlElement, ByVal name As String) As Boolean
            Return e.HasAttribute(name) AndAlso XmlConvert.ToBoolean(e.GetAttribute(name))
        End Function

        Private Shared Function EnumOf(Of T)(ByVal e As XmlElement, ByVal name As String) As T
            Return CType([Enum].Parse(GetType(T), e.GetAttribute(name), True), T)
        End Function

        Private Shared Function Load(ByVal file As String) As MicroCube
            Dim root = ReadDoc(file).DocumentElement
            Dim cube As New ContourCube
            For Each e In Elements(root, "Dim")
                Dim d As New CubeDim With {.Name = [Get](e, "Name"), .SrcName = [Get](e, "SrcName"), .Format = [Get](e, "Format")}
                d.FieldType = EnumOf(Of CubeFieldType)(e, "FieldType")
                d.Modifier = EnumOf(Of DimModifier)(e, "Modifier")
                If e.HasAttribute("Caption") Then d.Caption = [Get](e, "Caption")
                cube.Dims.Add(d)
            Next
            For Each e In Elements(root, "BaseFact")
                Dim b As New CubeBaseFact([Get](e, "Name"), [Get](e, "SrcName"), EnumOf(Of DatasetAggregator)(e, "Aggregator"))
                If e.HasAttribute("Caption") Then b.Caption = [Get](e, "Caption")
                cube.BaseFacts.Add(b)
            Next
            For Each e In Elements(root, "Fact")
                Dim f As New CubeFact([Get](e, "Name"), [Get](e, "Formula")) With {.Active = Flag(e, "Active")}
                If e.HasAttribute("Caption") Then f.Caption = [Get](e, "Caption")
                cube.Facts.Add(f)
            Next
            For Each e In Elements(root, "Function")
                cube.CalcContext.Functions.Add(New CalcFunction([Get](e, "Text")))
            Next
            For Each se In Elements(root, "Slice")
                Dim s As New ContourSlice
                s.Cube = cube
                For Each e In Elements(se, "Dim")
                    s.Dims.Add(New SliceDim([Get](e, "Name"), EnumOf(Of DimAxis)(e, "Axis")))
                Next
                For Each he In Elements(se, "Hidden")
                    s.DimensionsFilter.Hidden([Get](he, "Dim")) = New HashSet(Of String)(Elements(he, "Value").Select(Function(x) [Get](x, "Text")))
                Next
                ' One grid view a slice: the last grid view saved for it, or a plain one.
                Dim view As New GridView(s)
                Dim g As New ContourGrid
                g.Attach(view)
                Dim ve = Elements(se, "View").LastOrDefault()
                If ve IsNot Nothing Then LoadView(ve, view, g)
            Next
            OlapState.Touch()
            Return New MicroCube With {.Cube = cube}
        End Function

        Private Shared Sub LoadView(ByVal ve As XmlElement, ByVal v As GridView, ByVal g As ContourGrid)
            v.NoTotals = Flag(ve, "NoTotals")
            v.NoGrandTotals = Flag(ve, "NoGrandTotals")
            For Each e In Elements(ve, "Axis")
                Dim ax = If([Get](e, "Kind") = "Vertical", v.VerticalAxis, v.HorizontalAxis)
                ax.TreeMode = Flag(e, "TreeMode")
                ax.DrillDownLevel = XmlConvert.ToInt32(e.GetAttribute("DrillDownLevel"))
            Next
            For Each e In Elements(ve, "Dim")
                Dim d = v.Dims.Item([Get](e, "Name"))
                If e.HasAttribute("Format") Then d.Format = [Get](e, "Format")
                d.NoTotals = Flag(e, "NoTotals")
                d.AutoWidth = Flag(e, "AutoWidth")
                d.Collapsed = Flag(e, "Collapsed")
                If e.HasAttribute("Caption") Then d.Caption = [Get](e, "Caption")
            Next
            Dim holder As New ContourStyleHolder
            For Each e In Elements(ve, "Fact")
                Dim f As New GridFact([Get](e, "Name"), Flag(e, "Engaged"))
                v.Facts.Add(f)
                If e.HasAttribute("Caption") Then f.Caption = [Get](e, "Caption")
                f.AutoWidth = Flag(e, "AutoWidth")
                f.Appearance.Format = [Get](e, "Format")
                f.OwnsStylesheet = Flag(e, "OwnsStylesheet")
                Dim sh = Elements(e, "Stylesheet").FirstOrDefault()
                If sh Is Nothing Then Continue For
                f.Stylesheet = New ContourStylesheet With {.StyleHolder = holder}
                For Each re In Elements(sh, "Rule")
                    Dim style As ContourStyle = Nothing
                    If re.HasAttribute("Style") Then
                        style = holder.Styles([Get](re, "Style"))
                        If style Is Nothing Then
                            style = New ContourStyle([Get](re, "Style")) With {.BackColor = ColorOf([Get](re, "BackColor"))}
                            holder.Styles.Add(style)
                        End If
                    End If
                    Dim cond As ComparatorCondition = Nothing
                    If re.HasAttribute("Operator") Then
                        cond = New ComparatorCondition With {.Operator = EnumOf(Of ComparisonOperator)(re, "Operator")}
                        Dim text = [Get](re, "Value")
                        Dim n As Double
                        If text IsNot Nothing AndAlso Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then cond.Value = n Else cond.Value = text
                    End If
                    f.Stylesheet.Rules.Add(New StyleRule With {.Style = style, .Condition = cond})
                Next
            Next
            Dim te = Elements(ve, "Title").FirstOrDefault()
            If te IsNot Nothing Then
                g.TitleSettings.Text = If([Get](te, "Text"), "")
                g.TitleSettings.Visible = Flag(te, "Visible")
            End If
            Dim hd = Elements(ve, "Header").FirstOrDefault()
            If hd IsNot Nothing Then
                g.Header.Visible = Flag(hd, "Visible")
                g.Header.Height = XmlConvert.ToInt32(hd.GetAttribute("Height"))
                g.Header.AboveTitle = Flag(hd, "AboveTitle")
                g.Header.Text = Elements(hd, "Line").Select(Function(x) [Get](x, "Text")).ToArray()
            End If
        End Sub

        Private Shared Function ColorOf(ByVal text As String) As Color
            If String.IsNullOrEmpty(text) Then Return Color.Empty
            If text.StartsWith("#") Then Return Color.FromArgb(Convert.ToInt32(text.Substring(1), 16))
            Return Color.FromName(text)
        End Function
    End Class

End Namespace
