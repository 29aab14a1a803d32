Imports System.Linq
Imports Xunit
Imports ContourComponents.OLAP

Public Class ChargeTests

    <Fact>
    Public Sub Charge_ShowsTheMeasuresSummedByTheDims()
        Dim c = Charge("les_dimensions=produit", "les_titres_dim=Produit", "les_dimensions_inv=region",
                       "les_titres_dim_inv=Région", "les_mesures=ca,qte", "les_titres_mes=CA,Qté", "le_titre=Ventes")
        Try
            Dim v = c.sg_pivot.View
            Assert.True(c.Visible)
            Assert.Equal("Ventes", c.sg_pivot.TitleSettings.Text)
            Assert.Equal(DimAxis.Outside, v.Dims("produit").Axis)
            Assert.Equal("Région", v.VerticalAxis.Dims(0).Caption)
            Dim rows = v.VerticalAxis.Sections
            ' The regions come sorted, followed by a total section whose value is null and reads
            ' as "".
            Assert.Equal({"Est", "Nord", "Sud", ""}, rows.Select(Function(s) CStr(If(s.GetValue(0), ""))).ToArray())
            Assert.True(rows(3).DoesShowTotal())
            Dim ca = v.Facts("ca")
            Assert.Equal("CA", ca.Caption)
            Assert.Equal("### ### ##0.00", ca.Appearance.Format)
            ' Values of ca down the only column: Est 100, Nord 10 + 20 = 30, Sud 1 + 5 + 7 = 13,
            ' and the total 143.
            Assert.Equal({100.0, 30.0, 13.0, 143.0}, Enumerable.Range(0, 4).Select(Function(r) v.Cell(0, r).GetValue(ca).Value).ToArray())
            ' The qte total is 1 + 2 + 3 + 4 + 5 + 6 = 21.
            Assert.Equal(21.0, v.Cell(0, 3).GetValue(v.Facts("qte")).Value)
            Assert.Equal({"Total", "143.00", "21.00"}, Line(c, "Total"))
        Finally
            Close(c)
        End Try
        ' Close calls ferme only while the window is still undisposed, and the window must end up
        ' disposed.
        Assert.True(c.IsDisposed)
    End Sub

End Class
