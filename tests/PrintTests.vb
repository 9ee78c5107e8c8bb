Imports System.Drawing.Printing
Imports System.Reflection

Public Class PrintTests
    ' File > Print network: the form's own printDoc_PrintPage renders a preview page (no printer needed).
    <Fact>
    Sub PrintPageDrawsTitleAndNetwork()
        Dim w = Fresh()
        Dim t = GetType(WinDipoles.Windipoles), nb = BindingFlags.NonPublic Or BindingFlags.Instance
        t.GetField("strPrint", nb).SetValue(w, "network")
        t.GetField("dlgPageSet", nb).SetValue(w, New PageSetupDialog With {.PageSettings = New PageSettings})
        Dim doc As New PrintDocument With {.PrintController = New PreviewPrintController}
        t.GetProperty("printDoc", nb).SetValue(w, doc) ' WithEvents property: hooks printDoc_PrintPage
        doc.Print()
        Dim pg As New Bitmap(CType(doc.PrintController, PreviewPrintController).GetPreviewPageInfo()(0).Image)
        Dim dark = Function(y0 As Integer, y1 As Integer) Enumerable.Range(y0, y1 - y0).Sum(
            Function(y) Enumerable.Range(0, pg.Width).Count(Function(x) pg.GetPixel(x, y).GetBrightness() < 0.6))
        ' The tab title sits above the 1-inch top margin; the network is drawn inside the margins.
        Assert.True(dark(0, 30) > 20)
        Assert.True(dark(100, pg.Height) > 100)
    End Sub
End Class
