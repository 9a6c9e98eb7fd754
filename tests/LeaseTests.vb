Imports Foxtable
Imports Xunit

Public Class LeaseTests
    ''' <summary>
    ''' Returns child j of top-level node i. CheckIn finds rooms among these child nodes by a Name
    ''' equal to the room ID.
    ''' </summary>
    Private Function Node(ByVal i As Integer, ByVal j As Integer) As Object
        Return Ctl("工作主窗口", "TreeView1").Nodes(i).Nodes(j)
    End Function

    <Fact>
    Public Sub LeaseTreeListsFloorsWithMatchingRooms()
        Start()
        ' Two floors with one room each; only room 101 gets a lease.
        Dim r101 = AddRoom("一楼", "101")
        AddRoom("二楼", "201")
        CheckIn(r101)
        ' With only rented rooms shown, a single floor remains, and the rented room's node is
        ' selected.
        Ctl("工作主窗口", "tree已租").Checked = True
        Dim tv = Ctl("工作主窗口", "TreeView1")
        Assert.Equal(1, tv.Nodes.Count)
        Assert.Equal(CStr(r101("ID")), tv.SelectedNode.Name)
        Ctl("工作主窗口", "tree未租").Checked = True
        ' The only unrented room is on 二楼, which AddRoom created second; another test reads that
        ' floor's ID back as 2.
        Assert.Equal("2", tv.Nodes(0).Name)
        Ctl("工作主窗口", "tree全部").Checked = True
        Assert.Equal(2, tv.Nodes.Count)
    End Sub

    <Fact>
    Public Sub SelectingRoomShowsRoomAndLease()
        Start()
        Dim r101 = AddRoom("一楼", "101")
        AddRoom("一楼", "102")
        ' yaNo is set on the lease row CheckIn returns, without a save, and shows up in rent_押
        ' once that room is selected.
        CheckIn(r101, "李四")("yaNo") = 2
        ' Room 102 has no lease, so the page shows the room's values (area 20 from AddRoom) with
        ' default rent and an out date one year from today.
        Ctl("工作主窗口", "TreeView1").SelectedNode = Node(0, 1)
        Assert.Equal("20 ㎡", Ctl("工作主窗口", "rent_房屋面积").Text)
        Assert.Equal("空置中", Ctl("工作主窗口", "rent_出租状态").Text)
        Assert.Equal("1000  元", Ctl("工作主窗口", "rent_租金金额").Text)
        Assert.Equal(Date.Today.AddYears(1), Ctl("工作主窗口", "rent_outDate").Value)
        Assert.False(Ctl("工作主窗口", "合同退房").Enabled)
        Ctl("工作主窗口", "TreeView1").SelectedNode = Node(0, 0)
        Assert.Equal("出租中", Ctl("工作主窗口", "rent_出租状态").Text)
        Assert.Equal("李四", Ctl("工作主窗口", "rent_custName").Value)
        Assert.True(Ctl("工作主窗口", "合同续租").Enabled)
        Assert.Equal(2.0, Ctl("工作主窗口", "rent_押").Value)
    End Sub

    <Fact>
    Public Sub CheckInWarnsThenSavesLease()
        Start()
        Dim room = AddRoom()
        Press("工作主窗口", "btn_t出租管理_2")
        ' The first press has no tenant name; the second has a name but the cleared out date. Each
        ' press records one warning, in that order.
        Ctl("工作主窗口", "rent_outDate").Value = Nothing
        Press("工作主窗口", "合同新建")
        Ctl("工作主窗口", "rent_custName").Value = "王五"
        Press("工作主窗口", "合同新建")
        Assert.Equal({"租户名称不可以为空", "合同租期不可以为空"}, Messages)
        Ctl("工作主窗口", "rent_outDate").Value = New Date(2027, 6, 30)
        ' Key sets the text and raises OnValidated; the 1500 reaches the room's 租金 fee, as the
        ' check after Reopen shows.
        Key("工作主窗口", "rent_租金金额", "1500")
        Press("工作主窗口", "合同新建")
        Assert.Equal("出租中", Ctl("工作主窗口", "rent_出租状态").Text)
        ' Reopen reloads from the same data file, so the assertions below see only what was saved.
        Reopen()
        Dim rent = Rows("YF_rent")(0)
        Assert.Equal({"王五", "在租", New Date(2027, 6, 30)}, {rent("custName"), rent("rentState"), rent("outDate")})
        Assert.Equal(1500.0, Rows("YF_roomFree", "freeName = '租金'")(0)("freePrice"))
        Assert.True(Rows("YF_room")(0)("IsRent"))
    End Sub

    <Fact>
    Public Sub RenewRewritesActiveLease()
        Start()
        CheckIn(AddRoom())
        Ctl("工作主窗口", "rent_outDate").Value = New Date(2028, 1, 31)
        Key("工作主窗口", "rent_押金金额", "2000")
        ' No at the confirmation leaves the out date at CheckIn's 2026-12-31.
        Reply(DialogResult.No)
        Press("工作主窗口", "合同续租")
        Assert.Equal(New Date(2026, 12, 31), Rows("YF_rent")(0)("outDate"))
        Reply(DialogResult.Yes)
        Press("工作主窗口", "合同续租")
        Reopen()
        Assert.Equal(New Date(2028, 1, 31), Rows("YF_rent")(0)("outDate"))
        ' Yes rewrites the same lease instead of adding one, so a single row holds the new out
        ' date, and the deposit fee becomes 2000.
        Assert.Equal(1, Rows("YF_rent").Count)
        Assert.Equal(2000.0, Rows("YF_roomFree", "freeName = '押金'")(0)("freePrice"))
    End Sub

    <Fact>
    Public Sub CheckOutEndsLease()
        Start()
        CheckIn(AddRoom())
        Reply(DialogResult.No)
        Press("工作主窗口", "合同退房")
        Assert.Equal("在租", Rows("YF_rent")(0)("rentState"))
        Reply(DialogResult.Yes)
        Press("工作主窗口", "合同退房")
        ' After check-out the tenant box is emptied.
        Assert.Equal("", Ctl("工作主窗口", "rent_custName").Value)
        Reopen()
        Assert.Equal("退租", Rows("YF_rent")(0)("rentState"))
        Assert.False(Rows("YF_room")(0)("IsRent"))
    End Sub

    <Fact>
    Public Sub HistorySearchFiltersAndMoves()
        Start()
        CheckIn(AddRoom("一楼", "101"), "赵六")
        CheckIn(AddRoom("一楼", "102"), "钱七")
        Press("工作主窗口", "btn_t出租管理_2")
        Dim box = Ctl("工作主窗口", "Drop_历史租客")
        ' Typing '1' drops the list down while focus stays in the box.
        Raise(box.Base, "OnKeyPress", New KeyPressEventArgs("1"c))
        Assert.True(box.DroppedDown AndAlso box.Base.Focused)
        box.Text = "钱"
        Dim t As Table = Tables("房间历史租客_Table1")
        Assert.Equal({"钱七"}, t.Rows.Select(Function(r) r("客户姓名")))
        ' Both leases start on 2026-01-01 through CheckIn, so this text keeps two rows, and Down
        ' moves the position from 0 to 1.
        box.Text = "2026-01"
        Raise(box.Base, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Assert.Equal(1, t.Position)
        ' The ID changed and saved in the history table is not found in YF_rent after Reopen.
        t.Rows(0)("ID") = 9
        t.DataTable.Save()
        box.Text = ""
        ' Leaving the empty box puts back the placeholder text 查看历史租客.
        Raise(box.Base, "OnLeave", EventArgs.Empty)
        Assert.Equal("查看历史租客", box.Value)
        Reopen()
        Assert.Empty(Rows("YF_rent", "ID = 9"))
    End Sub

    <Fact>
    Public Sub CustomerInfoDropsDownLeases()
        Start()
        CheckIn(AddRoom())
        Press("工作主窗口", "btn_t出租管理_2")
        ' Clicking the drop box fills its table with leases; CheckIn's default tenant is 张三.
        Raise(Ctl("工作主窗口", "Drop_客户信息").Base, "OnClick", EventArgs.Empty)
        Assert.Equal("张三", Tables("客户信息_Table1").Rows(0)("custName"))
    End Sub
End Class
