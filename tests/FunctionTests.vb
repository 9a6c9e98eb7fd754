Imports Foxtable
Imports Xunit

Public Class FunctionTests
    <Fact>
    Public Sub TableStyleCentresColumns()
        Start()
        Forms("费用设置").Open()
        Dim t As Table = Tables("费用设置_Table1")
        Assert.True(t.Cols.All(Function(c) c.TextAlign = TextAlignEnum.Center))
        Assert.Equal(Color.AliceBlue, t.Grid.Styles("Fixed").BackColor)
    End Sub

    <Fact>
    Public Sub FormFontSkipsButtons()
        Start()
        Forms("打印设置").Open()
        Functions.Execute("设置窗体字体", Forms("打印设置"))
        Assert.Equal(10.0F, Ctl("打印设置", "PrinterName").Font.Size)
        Assert.NotEqual(10.0F, Ctl("打印设置", "btn_保存").Font.Size)
    End Sub

    <Fact>
    Public Sub CellImageDrawnAtOffset()
        Start()
        Dim bmp As New Bitmap(60, 30)
        Dim t As Table = Tables("YF_floor")
        Dim e As New DrawCellEventArgs(t, t.AddNew(), Nothing, "", Graphics.FromImage(bmp), New Rectangle(10, 5, 40, 20))
        Dim img As New Bitmap(2, 2)
        img.SetPixel(0, 0, Color.Red)
        Functions.Execute("Cell画框", e, img, 3, 4)
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(13, 9).ToArgb())
    End Sub

    <Fact>
    Public Sub RightClickShowsNoMenu()
        Start()
        Forms("分区管理").Open()
        Dim g = Tables("YF_floor").Grid
        g.ContextMenuStrip.Show(g, Point.Empty)
        Assert.False(g.ContextMenuStrip.Visible)
    End Sub

    <Fact>
    Public Sub SerialBoxTurnsReadOnly()
        Start()
        Press("工作主窗口", "btn_t收费打单_1")
        Raise(Ctl("工作主窗口", "流水号").Base, "OnEnter", EventArgs.Empty)
        Assert.Equal(BooleanEnum.True, Ctl("工作主窗口", "流水号").ReadOnly)
    End Sub
End Class
