Imports Foxtable
Imports Xunit

Public Class RuleTests
    <Fact>
    Public Sub MissingSelectionsWarn()
        Start()
        Forms("分区管理").Open()
        ' Each press with nothing selected adds one warning, in press order, and 押金管理 stays
        ' closed.
        Press("分区管理", "btn_删除")
        Forms("房间管理").Open()
        Press("房间管理", "btn_删除")
        Press("工作主窗口", "btn_押金管理")
        Press("工作主窗口", "btn_账单查询")
        Assert.Equal({"请选择要删除的数据!", "请选择要修改的房间", "请先选择住户 !", "请先选择住户 !"}, Messages)
        Assert.False(Forms("押金管理").Opened)
    End Sub

    <Fact>
    Public Sub VoucherPaySignsTheChargeNegative()
        Start()
        ' Choose opens the 收费打单 page and picks the lease by double-clicking its row in 选择住户.
        Choose(CheckIn(AddRoom()))
        ' With voucher 付, an amount of 300 is saved as −300 with opType 支出.
        Ctl("工作主窗口", "free_凭证字").Value = "付"
        Tables("工作主窗口_ChTable").Rows(0)("select") = True
        Tables("工作主窗口_ChTable").Rows(0)("xiaoji") = 300
        Press("工作主窗口", "btn_收费")
        Dim r = Rows("YF_ChargeDetails").Single()
        Assert.Equal({-300.0, "支出"}, {r("xiaoji"), r("opType")})
    End Sub

    <Fact>
    Public Sub ZeroFeeStopsWholeBill()
        Start()
        Choose(CheckIn(AddRoom()))
        Dim t As Table = Tables("工作主窗口_ChTable")
        t.Rows(0)("select") = True
        t.Rows(0)("xiaoji") = 1000
        ' Row 2 is 电费, selected with no amount. Its warning stops the whole bill, so row 0's 1000
        ' is not saved either.
        t.Rows(2)("select") = True
        Press("工作主窗口", "btn_收费")
        Assert.Equal({"电费的费用为零!"}, Messages)
        Assert.Empty(Rows("YF_ChargeDetails"))
    End Sub

    <Fact>
    Public Sub PeriodFollowsLastChargeElseChosenLease()
        Start()
        Dim room = AddRoom("一楼", "101")
        Dim first = CheckIn(room)
        ' A second lease on another room gets a different in-date, so the start dates below must
        ' come from the chosen lease.
        CheckIn(AddRoom("一楼", "102"), "吴十")("InDate") = New Date(2026, 5, 10)
        Choose(first)
        Dim t As Table = Tables("工作主窗口_ChTable")
        ' With no charge yet, the period starts at CheckIn's in-date, 2026-01-01.
        Assert.Equal(New Date(2026, 1, 1), t.Rows(0)("Startdate"))
        t.Rows(0)("select") = True
        t.Rows(0)("xiaoji") = 1000
        Press("工作主窗口", "btn_收费")
        ' After charging, the row moves to the next month: 2026-02-01 to 2026-02-28.
        Assert.Equal({New Date(2026, 2, 1), New Date(2026, 2, 28)}, {t.Rows(0)("Startdate"), t.Rows(0)("Enddate")})
        first("rentState") = "退租"
        ' A new lease on the same room goes back to its own in-date, 2026-01-01, not to the month
        ' after the earlier lease's charge.
        Choose(CheckIn(room, "郑一"))
        Assert.Equal(New Date(2026, 1, 1), t.Rows(0)("Startdate"))
    End Sub

    <Fact>
    Public Sub PreviewReplacesPrintingWhenOn()
        Start()
        Choose(CheckIn(AddRoom()))
        Tables("工作主窗口_ChTable").Rows(0)("select") = True
        Tables("工作主窗口_ChTable").Rows(0)("xiaoji") = 1000
        Press("工作主窗口", "btn_收费并打印")
        ' Preview is on in the stored settings, so the helper closes the preview window and
        ' records "preview" after the success message.
        Assert.Equal({"收费成功!", "preview"}, Messages)
    End Sub
End Class
