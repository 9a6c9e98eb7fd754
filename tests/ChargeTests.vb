Imports Foxtable
Imports Xunit

Public Class ChargeTests
    ''' <summary>
    ''' Gives the fee grid of the main window, which is rebuilt each time a tenant is chosen, so
    ''' callers look it up again rather than holding an old reference.
    ''' </summary>
    Private Function Fees() As Table
        Return Tables("工作主窗口_ChTable")
    End Function

    <Fact>
    Public Sub ChargingPageBuildsGridsWithoutTenant()
        ' Opens the charging page with no tenant chosen. The three checks expect the added xiaoji
        ' column, the "合计 :" label in the first row of the bottom table, and today's date as the
        ' default charge date.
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
        ' The Yes answer is set before the 合同退房 press, so it is already waiting when that press
        ' runs.
        Reply(DialogResult.Yes)
        Press("工作主窗口", "合同退房")
        Press("工作主窗口", "btn_t收费打单_1")
        Raise(Ctl("工作主窗口", "btn_当前住户").Base, "OnClick", EventArgs.Empty)
        Dim t As Table = Tables("选择住户_Table1")
        ' Only 孙八 is listed, so the lease on 102 that 合同退房 touched is left out of the active
        ' leases.
        Assert.Equal({"孙八"}, t.Rows.Select(Function(r) r("custName")))
        Ctl("选择住户", "TextBox1").Text = "周"
        ' Typing "周" matches nothing, because the only row that would match is the lease that is
        ' no longer active.
        Assert.Empty(t.Rows)
        Ctl("选择住户", "TextBox1").Text = "1380"
        ClickCell(t.Name, 0, "custName", "OnCellDoubleClick")
        Assert.False(Forms("选择住户").Opened)
        ' The button text joins floor, room and tenant with " - ", as in "一楼 - 101 - 孙八".
        Assert.Equal("一楼 - 101 - 孙八", Ctl("工作主窗口", "btn_当前住户").Value)
        Assert.Equal({"租金", "水费", "电费"}, Fees().Rows.Select(Function(r) r("freeName")))
    End Sub

    <Fact>
    Public Sub FeeListNumbersBillAndCountsPeriod()
        Start()
        Press("工作主窗口", "btn_t收费打单_1")
        Press("工作主窗口", "free_刷新")
        ' Refreshing with no tenant only shows the prompt and builds no fee list.
        Assert.Equal({"请先选择住户 !"}, Messages)
        Choose(CheckIn(AddRoom()))
        ' Bill serials are seven digits with leading zeros, and the first one is "0000001".
        Assert.Equal("0000001", Ctl("工作主窗口", "流水号").Value)
        Dim rent = Fees().Rows(0)
        Assert.Equal({New Date(2026, 1, 1), New Date(2026, 1, 31)}, {rent("Startdate"), rent("Enddate")})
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
        ' Row 1 of the fee list is the water fee, so clicking its remark cell opens the
        ' meter-reading form with the water unit price in the title.
        Fees().Position = 1
        ClickCell(Fees().Name, 1, "beizhu")
        Assert.Equal("水费 (5元/吨)", Ctl("水电抄表", "formTitle").Text)
        Press("水电抄表", "btn_新增")
        Press("水电抄表", "btn_新增")
        Dim t As Table = Tables("水电抄表_Table1")
        ' A plain click on the delete cell only sets this error text, while the Ctrl-click that
        ' follows (the True argument) deletes with no message.
        MouseClick(t.Name, 1, "DeleteRow")
        Assert.Equal("按住Ctrl键点击删除!", t.Grid(t.Grid.Columns("DeleteRow").Index, 1).ErrorText)
        MouseClick(t.Name, 1, "DeleteRow", True)
        Assert.Empty(Messages)
        Press("水电抄表", "btn_新增")
        t.Rows(0)("dushu1") = 10
        t.Rows(0)("dushu2") = 25
        ' Usage is the second reading minus the first: 25 - 10 = 15.
        Assert.Equal(15.0, t.Rows(0)("yongliang"))
        ClickCell(t.Name, 0, "select")
        Assert.False(Forms("水电抄表").Opened)
        Assert.Equal({15.0, "本次:25  上次:10"}, {Fees().Rows(1)("shuliang"), Fees().Rows(1)("beizhu")})
        Reopen()
        ' Three rows were added and one was deleted, which leaves 2 readings saved after
        ' reopening.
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
        ' The first press has nothing ticked. The second has only the water fee ticked, and its
        ' amount is still zero, so each press gives its own message.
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
        ' A successful charge moves the next serial forward by one, here from "0000001" to
        ' "0000002".
        Assert.Equal("0000002", Ctl("工作主窗口", "流水号").Value)
        Reopen()
        Dim bill = Rows("YF_ChargeDetails").Single()
        Assert.Equal({"0000001", 1000.0, "收入"}, {bill("Serial"), bill("xiaoji"), bill("opType")})
    End Sub
End Class

Public Class BillTests
    ''' <summary>
    ''' Ticks the first n fee rows, sets their amounts in order and charges them once, so
    ''' Charge(1000, 10) makes one bill totalling 1010.
    ''' </summary>
    Private Sub Charge(ByVal ParamArray amounts As Double())
        For i As Integer = 0 To amounts.Length - 1
            Tables("工作主窗口_ChTable").Rows(i)("select") = True
            Tables("工作主窗口_ChTable").Rows(i)("xiaoji") = amounts(i)
        Next
        Press("工作主窗口", "btn_收费")
    End Sub

    Private Sub ChargeInMarch()
        Start()
        Choose(CheckIn(AddRoom()))
        ' A date of 15 March puts the charge in the third month, which is row index 2 of the
        ' monthly report.
        Ctl("工作主窗口", "收费日期").Value = New Date(2026, 3, 15)
    End Sub

    <Fact>
    Public Sub DepositsCollectRefundAndPrint()
        Start()
        PrintStraight()
        Choose(CheckIn(AddRoom()))
        Press("工作主窗口", "btn_押金管理")
        Dim top As Table = Tables("押金管理_Table_Top")
        Assert.Equal("0000001", top.Current("Serial"))
        top.Grid.CurrentCell = top.Grid(top.Grid.Columns("Serial").Index, 0)
        ' BeginEdit returning False shows that the Serial cell cannot be edited.
        Assert.False(top.Grid.BeginEdit(True))
        top.Current("payment") = "微信"
        Press("押金管理", "btn_收取押金")
        Reply(DialogResult.Yes)
        Press("押金管理", "btn_退押金")
        Press("押金管理", "btn_打印")
        Assert.Contains("-1000", Printed())
        Forms("押金管理").Close()
        ' Collecting the deposit used "0000001" and the refund used "0000002", so the next serial
        ' is "0000003".
        Assert.Equal("0000003", Ctl("工作主窗口", "流水号").Value)
        Reopen()
        Assert.Equal({"0000001|1000|微信", "0000002|-1000|微信"}, Rows("YF_ChargeDetails").Select(Function(r) r("Serial") & "|" & r("xiaoji") & "|" & r("payment")))
    End Sub

    <Fact>
    Public Sub BillQueryListsEntersAndReprints()
        Start()
        PrintStraight()
        Choose(CheckIn(AddRoom()))
        Charge(1000, 10)
        Press("工作主窗口", "btn_账单查询")
        Dim t As Table = Tables("账单查询_Table_流水表")
        Assert.Equal({1010.0, "收入"}, {t.Rows.Single()("heji"), t.Rows(0)("opType")})
        Painted(t.Grid)
        ' DrawnTexts is keyed by (column index, grid row), and grid row 1 holds data row 0.
        Assert.Equal("1010", t.Grid.DrawnTexts(New Point(t.Grid.Columns("heji").Index, 1)))
        Assert.Equal(2, Tables("账单查询_freeTable").Rows.Count)
        ' Both answers are set ahead of the clicks and the state change below, and they are used
        ' in this order.
        Reply(DialogResult.No, DialogResult.Yes)
        ClickCell(t.Name, 0, "IsHouston")
        Assert.True(t.Rows(0)("IsHouston"))
        ClickCell(t.Name, 0, "IsHouston")
        t.Rows(0)("State") = "作废"
        ' After the second click and the void, every saved line of the bill has IsHouston cleared
        ' and State set to "作废".
        Assert.True(Rows("YF_ChargeDetails").All(Function(r) r("IsHouston") = False AndAlso r("State") = "作废"))
        ClickCell(t.Name, 0, "print")
        Assert.Contains("补打", Printed())
        ClickCell(t.Name, 0, "isCheckout")
        Assert.Equal("请到账单审核处进行结账", Messages.Last())
        Press("账单查询", "btn_打印")
        Assert.Contains("一楼 - 101", Printed())
    End Sub

    <Fact>
    Public Sub MonthlyReportTotalsTheYear()
        ChargeInMarch()
        Charge(1000)
        Press("工作主窗口", "btn_t报表统计_3")
        Dim t As Table = Tables("工作主窗口_Table_月份汇总表")
        Assert.Equal(12, t.Rows.Count)
        ' The March row holds the 1000 charged on 15 March.
        Assert.Equal(1000.0, t.Rows(2)("汇总"))
        Painted(t.Grid)
        Assert.Equal("1000", t.Grid.DrawnTexts(New Point(1, 12)))
        Dim chart = Ctl("工作主窗口", "Chart1")
        Assert.Equal(ChartTypeEnum.BarB, chart.ChartType)
        Assert.Equal("汇总", chart.SeriesList(0).Y.DataField)
    End Sub

    <Fact>
    Public Sub FeeReportTotalsEachFee()
        ChargeInMarch()
        Charge(1000, 30)
        Press("工作主窗口", "btn_t报表统计_3")
        Press("工作主窗口", "TJ_按项目统计")
        Dim t As Table = Tables("工作主窗口_Table_月份汇总表")
        Assert.Equal({"租金", "押金", "水费", "电费"}, t.Rows.Select(Function(r) r("费用项目")))
        ' Charge(1000, 30) put 30 on the second fee row, the water fee, which is row 2 in this
        ' report's order.
        Assert.Equal(30.0, t.Rows(2)("汇总"))
        Dim series As List(Of WinForm.ChartSeries) = Ctl("工作主窗口", "Chart1").SeriesList
        ' Only the first series is shifted, by 20, and the others stay at 0.
        Assert.Equal({20, 0, 0, 0}, series.Select(Function(s) s.Offset))
        Assert.Equal(1000.0, series(0).Y(0))
    End Sub

    <Fact>
    Public Sub HouseReportCountsRoomsAndIncome()
        Start()
        AddRoom("一楼", "102")
        Choose(CheckIn(AddRoom()))
        Charge(1000)
        Press("工作主窗口", "btn_t报表统计_3")
        Press("工作主窗口", "TJ_房屋统计")
        Dim t = Tables("工作主窗口_Table_房屋情况统计").Rows.Select(Function(r) r("合计")).ToList()
        ' The first six 合计 cells are counts and area, each padded with trailing spaces. The first
        ' count is 2 because two rooms exist, even though only one is let.
        Assert.Equal({"2 间   ", "1 间   ", "1 间   ", "0 间   ", "0 间   ", "40 ㎡   "}, t.Take(6))
        Assert.Equal("1000 元  ", t(8))
        ' A report line with no amount still shows its unit, so the cell has nothing before " 元".
        Assert.Equal(" 元  ", t(9))
    End Sub

    <Fact>
    Public Sub DetailReportJoinsChargesAndReachesHost()
        Start()
        Choose(CheckIn(AddRoom()))
        Charge(1000)
        Press("工作主窗口", "btn_t报表统计_3")
        Press("工作主窗口", "btn_费用统计")
        Dim t As Table = Tables("费用统计_Table1")
        Assert.Equal({"101", "张三", "租金"}, {t.Rows(0)("房间名称"), t.Rows(0)("客户名称"), t.Rows(0)("费用名称")})
        Dim menu As MenuStrip = Ctl("费用统计", "Menu1").Base
        Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.Items("智能统计")))
        Assert.True(t.SubtotalMode)
        Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.Items("导出报表")))
        ' The export file is named after the table with ".xls" appended.
        Assert.Contains("张三", IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetTempPath(), "费用统计_Table1.xls")))
    End Sub
End Class
