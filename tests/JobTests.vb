Imports Foxtable
Imports Xunit

Public Class JobTests
    <Fact>
    Public Sub StartOpensMainWindowWithNoticeLinks()
        Start()
        Assert.True(Forms("工作主窗口").Opened)
        Assert.Equal(4, Rows("YF_setFree").Count)
        Assert.True(DataTables("YF_room").GlobalHandler.DataRowAdding)
        Assert.True(DataTables("YF_rent").GlobalHandler.BeforeShowContextMenu)
        Dim titles = CType(Ctl("工作主窗口", "ListView2"), WinForm.ListView).Rows.Select(Function(r) r.Text)
        Assert.Equal({"分区管理", "房间管理", "费用统计"}, titles)
    End Sub

    <Fact>
    Public Sub TopNavigationShowsPageAndModuleLinks()
        Start()
        Press("工作主窗口", "btn_t基础设置_4")
        Assert.Equal(4, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        Assert.Equal(Color.Red, Ctl("工作主窗口", "btn_t基础设置_4").ForeColor)
        Assert.Equal(5, Ctl("工作主窗口", "ListView2").Rows.Count)
        Press("工作主窗口", "btn_t报表统计_3")
        Assert.Equal(3, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        Assert.Equal(Color.Black, Ctl("工作主窗口", "btn_t基础设置_4").ForeColor)
        Assert.Equal({"费用统计"}, CType(Ctl("工作主窗口", "ListView2"), WinForm.ListView).Rows.Select(Function(r) r.Text))
        Press("工作主窗口", "btn_房间管理")
        Assert.True(Forms("房间管理").Opened)
    End Sub
End Class
