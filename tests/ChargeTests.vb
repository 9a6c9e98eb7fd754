Imports Foxtable
Imports Xunit

Public Class ChargeTests
    Private Function Fees() As Table
        Return Tables("工作主窗口_ChTable")
    End Function

    <Fact>
    Public Sub ChargingPageBuildsGridsWithoutTenant()
        Start()
        Press("工作主窗口", "btn_t收费打单_1")
        Assert.True(DataTables("工作主窗口_ChTable").DataCols.Contains("xiaoji"))
        Assert.Equal("合计 :", Tables("工作主窗口_Table_Bottom").Rows(0)("合计"))
        Assert.Equal(Date.Today, Ctl("工作主窗口", "收费日期").Value)
    End Sub

    <Fact>
    Public Sub ChooseTenantSearchesActiveLeases()
        Start()
        Dim a = CheckIn(AddRoom("一楼", "101"), "孙八")
        CheckIn(AddRoom("一楼", "102"), "周九")
        Reply(DialogResult.Yes)
        Press("工作主窗口", "合同退房")
        Press("工作主窗口", "btn_t收费打单_1")
        Raise(Ctl("工作主窗口", "btn_当前住户").Base, "OnClick", EventArgs.Empty)
        Dim t As Table = Tables("选择住户_Table1")
        Assert.Equal({"孙八"}, t.Rows.Select(Function(r) r("custName")))
        Ctl("选择住户", "TextBox1").Text = "周"
        Assert.Empty(t.Rows)
        Ctl("选择住户", "TextBox1").Text = "1380"
        ClickCell(t.Name, 0, "custName", "OnCellDoubleClick")
        Assert.False(Forms("选择住户").Opened)
        Assert.Equal("一楼 - 101 - 孙八", Ctl("工作主窗口", "btn_当前住户").Value)
        Assert.Equal({"租金", "水费", "电费"}, Fees().Rows.Select(Function(r) r("freeName")))
    End Sub

    <Fact>
    Public Sub FeeListNumbersBillAndCountsPeriod()
        Start()
        Press("工作主窗口", "btn_t收费打单_1")
        Press("工作主窗口", "free_刷新")
        Assert.Equal({"请先选择住户 !"}, Messages)
        Choose(CheckIn(AddRoom()))
        Assert.Equal("0000001", Ctl("工作主窗口", "流水号").Value)
        Dim rent = Fees().Rows(0)
        Assert.Equal({New Date(2026, 1, 2), New Date(2026, 2, 1)}, {rent("Startdate"), rent("Enddate")})
    End Sub

    <Fact>
    Public Sub SelectAllTicksEveryFee()
        Start()
        Choose(CheckIn(AddRoom()))
        Ctl("工作主窗口", "free_全选").Checked = True
        Assert.True(Fees().Rows.All(Function(r) r("select")))
        Ctl("工作主窗口", "free_全选").Checked = False
        Assert.False(Fees().Rows.Any(Function(r) r("select")))
    End Sub

    <Fact>
    Public Sub MeterReadingFillsUsageRow()
        Start()
        Choose(CheckIn(AddRoom()))
        Fees().Position = 1
        ClickCell(Fees().Name, 1, "beizhu")
        Assert.Equal("水费 (5元/吨)", Ctl("水电抄表", "formTitle").Text)
        Press("水电抄表", "btn_新增")
        Press("水电抄表", "btn_新增")
        Dim t As Table = Tables("水电抄表_Table1")
        t.Rows(0)("dushu1") = 10
        t.Rows(0)("dushu2") = 25
        Assert.Equal(15.0, t.Rows(0)("yongliang"))
        ClickCell(t.Name, 1, "DeleteRow")
        Assert.Equal("按住Ctrl键点击删除!", t.Rows(1).DataRow.Base.GetColumnError("DeleteRow"))
        ClickCell(t.Name, 0, "select")
        Assert.False(Forms("水电抄表").Opened)
        Assert.Equal({15.0, "本次:25  上次:10"}, {Fees().Rows(1)("shuliang"), Fees().Rows(1)("beizhu")})
        Reopen()
        Assert.Equal(2, Rows("YF_yibiao").Count)
    End Sub

    <Fact>
    Public Sub ChargeWritesBillAndPrintsTicket()
        Start()
        PrintStraight()
        Choose(CheckIn(AddRoom()))
        Press("工作主窗口", "btn_收费")
        Fees().Rows(1)("select") = True
        Press("工作主窗口", "btn_收费")
        Assert.Equal({"未勾选任何费用!", "水费的费用为零!"}, Messages)
        Fees().Rows(1)("select") = False
        Fees().Rows(0)("select") = True
        Fees().Rows(0)("shuliang") = 1
        Fees().Rows(0)("xiaoji") = 1000
        Press("工作主窗口", "btn_收费并打印")
        Dim text As String = Printed()
        Assert.Contains("0000001", text)
        Assert.Contains("租金", text)
        Assert.Contains("合计: 1000 元", text)
        Assert.Equal("0000002", Ctl("工作主窗口", "流水号").Value)
        Reopen()
        Dim bill = Rows("YF_ChargeDetails").Single()
        Assert.Equal({"0000001", 1000.0, "收入"}, {bill("Serial"), bill("xiaoji"), bill("opType")})
    End Sub
End Class
