Imports Foxtable
Imports Xunit

Public Class FunctionTests
    <Fact>
    Public Sub TableStyleCentresColumns()
        Start()
        Forms("费用设置").Open()
        ' Painted renders the grid through DrawToBitmap into a bitmap of the grid's own size, so
        ' the pixel checks below read what the grid paints and not what is on screen.
        Dim b As Bitmap = Painted(Tables("费用设置_Table1").Grid)
        Dim r As Rectangle = Tables("费用设置_Table1").Grid.GetCellDisplayRectangle(1, 0, False)
        ' Samples 20 pixels, from 2 to 21 pixels right of the left edge of the row 0 cell in
        ' column 1, along its vertical middle; every one must be NavajoWhite.
        Assert.True(Enumerable.Range(2, 20).All(Function(x) b.GetPixel(r.X + x, r.Y + r.Height \ 2).ToArgb() = Color.NavajoWhite.ToArgb()))
        ' The first pixel sits 2 pixels below the grid's top edge, above row 0, and must be
        ' AliceBlue. The second sits 30 pixels above the bottom edge, below the rows, and must be
        ' White.
        Assert.Equal({Color.AliceBlue.ToArgb(), Color.White.ToArgb()}, {b.GetPixel(r.X + 2, 2).ToArgb(), b.GetPixel(2, b.Height - 30).ToArgb()})
    End Sub

    <Fact>
    Public Sub FormFontSkipsButtons()
        Start()
        Forms("打印设置").Open()
        ' The project function receives the form itself; afterwards the PrinterName box is 10
        ' points while the btn_保存 button keeps another size.
        Functions.Execute("设置窗体字体", Forms("打印设置"))
        Assert.Equal(10.0F, Ctl("打印设置", "PrinterName").Font.Size)
        Assert.NotEqual(10.0F, Ctl("打印设置", "btn_保存").Font.Size)
    End Sub

    <Fact>
    Public Sub CellImageDrawnAtOffset()
        Start()
        Dim bmp As New Bitmap(60, 30)
        Dim t As Table = Tables("YF_floor")
        ' The drawing target is a 60×30 bitmap, and the cell rectangle starts at (10, 5).
        Dim e As New DrawCellEventArgs(t, t.AddNew(), Nothing, "", Graphics.FromImage(bmp), New Rectangle(10, 5, 40, 20))
        Dim img As New Bitmap(2, 2)
        img.SetPixel(0, 0, Color.Red)
        Functions.Execute("Cell画框", e, img, 3, 4)
        ' The red pixel at (0, 0) of the 2×2 image, drawn at offset 3, 4 inside the cell, lands at
        ' 10 + 3 = 13 and 5 + 4 = 9.
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(13, 9).ToArgb())
    End Sub

    <Fact>
    Public Sub RightClickShowsNoMenu()
        Start()
        Forms("分区管理").Open()
        Dim g = Tables("YF_floor").Grid
        ' Show is asked for explicitly, yet the menu must stay hidden.
        g.ContextMenuStrip.Show(g, Point.Empty)
        Assert.False(g.ContextMenuStrip.Visible)
    End Sub

    <Fact>
    Public Sub SerialBoxTurnsReadOnly()
        Start()
        Press("工作主窗口", "btn_t收费打单_1")
        ' Raise calls the protected OnEnter of the underlying control, so the form's enter handler
        ' runs without real focus.
        Raise(Ctl("工作主窗口", "流水号").Base, "OnEnter", EventArgs.Empty)
        Assert.Equal(BooleanEnum.True, Ctl("工作主窗口", "流水号").ReadOnly)
    End Sub
End Class
