Imports Foxtable
Imports Xunit

Public Class MainWindowAndSetupTests
    <Fact>
    Public Sub StartOpensMainWindowWithNoticeLinks()
        Start()
        Assert.True(Forms("工作主窗口").Opened)
        Assert.Equal("Noto Sans CJK SC", Forms("工作主窗口").BaseForm.Font.Name)
        ' Four fee templates exist right after Start; the four names 租金, 押金, 水费 and 电费 appear in
        ' the demo-limit test.
        Assert.Equal(4, Rows("YF_setFree").Count)
        Assert.True(DataTables("YF_room").GlobalHandler.DataRowAdding)
        Assert.True(DataTables("YF_rent").GlobalHandler.BeforeShowContextMenu)
        ' The home page's link list holds three entries, read in order.
        Dim titles = CType(Ctl("工作主窗口", "ListView2"), WinForm.ListView).Rows.Select(Function(r) r.Text)
        Assert.Equal({"分区管理", "房间管理", "费用统计"}, titles)
    End Sub

    <Fact>
    Public Sub TopNavigationShowsPageAndModuleLinks()
        Start()
        ' The number after the last underscore of each top button matches the tab it selects: _4
        ' selects 4, _3 selects 3.
        Press("工作主窗口", "btn_t基础设置_4")
        Assert.Equal(4, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        ' The pressed button turns red. Pressing another top button puts the previous one back to
        ' black and swaps the link list, five links here and one below.
        Assert.Equal(Color.Red, Ctl("工作主窗口", "btn_t基础设置_4").ForeColor)
        Assert.Equal(5, Ctl("工作主窗口", "ListView2").Rows.Count)
        Press("工作主窗口", "btn_t报表统计_3")
        Assert.Equal(3, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        Assert.Equal(Color.Black, Ctl("工作主窗口", "btn_t基础设置_4").ForeColor)
        Assert.Equal({"费用统计"}, CType(Ctl("工作主窗口", "ListView2"), WinForm.ListView).Rows.Select(Function(r) r.Text))
        Press("工作主窗口", "btn_房间管理")
        Assert.True(Forms("房间管理").Opened)
    End Sub

    <Fact>
    Public Sub NavigationLinkOpensFormButNotBackup()
        Start()
        Press("工作主窗口", "btn_t基础设置_4")
        ' Works on the underlying ListView so its items can be picked by key and its protected
        ' OnDoubleClick raised.
        Dim lv As ListView = Ctl("工作主窗口", "ListView2").Base
        lv.Items("数据库备份").Selected = True
        ' 数据库备份 only shows the demo message and opens nothing, while 费用设置 opens its form.
        Raise(lv, "OnDoubleClick", EventArgs.Empty)
        Assert.Equal({"演示版不开放该项功能!"}, Messages)
        lv.Items("费用设置").Selected = True
        Raise(lv, "OnDoubleClick", EventArgs.Empty)
        Assert.True(Forms("费用设置").Opened)
    End Sub

    <Fact>
    Public Sub HomeAndAboutPagesAndWebsiteLink()
        Start()
        ' 关于 selects tab 5 and hides Nav_Panel; 首页 selects tab 0 and shows it again.
        Press("工作主窗口", "btn_关于")
        Assert.Equal(5, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        Assert.False(Ctl("工作主窗口", "Nav_Panel").Visible)
        Press("工作主窗口", "btn_首页")
        Assert.Equal(0, Ctl("工作主窗口", "TabControl1").SelectedIndex)
        Assert.True(Ctl("工作主窗口", "Nav_Panel").Visible)
        Dim bin As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "opener")).FullName
        IO.File.WriteAllText(bin & "/xdg-open", "#!/bin/sh" & vbLf & "echo $1 > " & bin & "/url" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & bin & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Press("工作主窗口", "btn_联系我们")
        ' The opener runs as a separate process; the pause gives it time to write the file.
        Threading.Thread.Sleep(500)
        Assert.Equal("http://www.vendor.example", IO.File.ReadAllText(bin & "/url").Trim())
    End Sub

    <Fact>
    Public Sub ExitAsksThenSavesEverything()
        Start()
        ' The floor is only added to the table, not saved, so finding it after Reopen shows that
        ' the exit path saves.
        Tables("YF_floor").AddNew()("floorName") = "一楼"
        ' No keeps the main window open; Yes closes it.
        Reply(DialogResult.No)
        Press("工作主窗口", "btn_退出")
        Assert.True(Forms("工作主窗口").Opened)
        Reply(DialogResult.Yes)
        Press("工作主窗口", "btn_退出")
        Assert.False(Forms("工作主窗口").Opened)
        Reopen()
        Assert.Equal("一楼", Rows("YF_floor")(0)("floorName"))
    End Sub

    <Fact>
    Public Sub FloorsAddSaveAndDeleteWithTheirRooms()
        Start()
        Dim room = AddRoom()
        Dim rent = CheckIn(room)
        Forms("分区管理").Open()
        Press("分区管理", "btn_新增")
        Tables("YF_floor").Current("floorName") = "二楼"
        Press("分区管理", "btn_保存")
        Reopen()
        Dim floor = Rows("YF_floor", "floorName = '二楼'")(0)
        ' The new floor takes ID 2 because AddRoom already made 一楼, and addDate is filled with
        ' today.
        Assert.Equal(2L, floor("ID"))
        Assert.Equal(Date.Today, floor("addDate"))
        Forms("分区管理").Open()
        ' Position 0 is 一楼. Both answers are queued in order: the first delete press takes No and
        ' removes nothing, and the second takes Yes.
        Tables("YF_floor").Position = 0
        Reply(DialogResult.No, DialogResult.Yes)
        Press("分区管理", "btn_删除")
        Assert.Equal(2, Rows("YF_floor").Count)
        Press("分区管理", "btn_删除")
        Reopen()
        ' Deleting 一楼 also removes its room, that room's fees and its lease.
        Assert.Equal({"二楼"}, Rows("YF_floor").Select(Function(r) r("floorName")))
        Assert.Empty(Rows("YF_room"))
        Assert.Empty(Rows("YF_roomFree"))
        Assert.Empty(Rows("YF_rent"))
    End Sub

    <Fact>
    Public Sub RoomListCountsFiltersAndShowsFees()
        Start()
        Dim rented = AddRoom("一楼", "101")
        ' The second room's type is changed on the row and saved directly, so the type filter
        ' below has two values to tell apart.
        AddRoom("一楼", "102")("roomType") = "两室一厅"
        DataTables("YF_room").Save()
        CheckIn(rented)
        Forms("房间管理").Open()
        ' Each radio caption carries its count: one rented room, one not.
        Assert.Equal("已租 (1)", Ctl("房间管理", "Rad_已租").Text)
        Assert.Equal("未租 (1)", Ctl("房间管理", "Rad_未租").Text)
        Ctl("房间管理", "Rad_未租").Checked = True
        Assert.Equal({"102"}, Tables("房间管理_Table_房屋").Rows.Select(Function(r) r("roomName")))
        Ctl("房间管理", "Rad_全部").Checked = True
        ' 全部 together with the 单间 type leaves only room 101.
        Ctl("房间管理", "Comb_房型").Value = "单间"
        Assert.Equal({"101"}, Tables("房间管理_Table_房屋").Rows.Select(Function(r) r("roomName")))
        ' The fee table shows only the current room's fees: four rows, one per template.
        Assert.Equal(4, Tables("房间管理_Table1").Rows.Count)
        Assert.True(Tables("房间管理_Table1").Rows.All(Function(r) r("roomID") = rented("ID")))
        Dim g = Tables("房间管理_Table_房屋").Grid
        ' Painting fills DrawnTexts, where the area shows formatted as "20 ㎡".
        Painted(g)
        Assert.Equal("20 ㎡", g.DrawnTexts(New Point(g.Columns("roomArea").Index, 0)))
        ' IsRent cannot be edited: BeginEdit refuses, and a content click leaves the cell
        ' unchanged.
        g.CurrentCell = g(g.Columns("IsRent").Index, 0)
        Assert.False(g.BeginEdit(True))
        Raise(g, "OnCellContentClick", New DataGridViewCellEventArgs(g.CurrentCell.ColumnIndex, 0))
        Assert.False(CType(g.CurrentCell, IDataGridViewEditingCell).EditingCellValueChanged)
        g.CurrentCell = g(g.Columns("roomType").Index, 0)
        ClickCell("房间管理_Table_房屋", 0, "roomType")
        ' After the edit, the row no longer matches the 单间 filter, so the list empties; the change
        ' reaches the row AddRoom returned.
        g.EditingControl.Text = "一室一厅"
        g.EndEdit()
        Application.DoEvents()
        Assert.Empty(Tables("房间管理_Table_房屋").Rows)
        Assert.Equal("一室一厅", rented("roomType"))
    End Sub

    <Fact>
    Public Sub AddRoomCopiesFeeTemplatesUpToTheDemoLimit()
        Start()
        Forms("房间管理").Open()
        ' One hundred presses add rooms 1 to 100, and each room gets the four template fees in
        ' template order.
        For i As Integer = 1 To 100
            Press("房间管理", "btn_新增")
        Next
        Press("房间管理", "btn_保存")
        Assert.Equal({"租金", "押金", "水费", "电费"}, Rows("YF_roomFree", "roomID = 100").Select(Function(r) r("freeName")))
        ' The 101st press is refused with one message containing 专业版, and the totals stay at 100
        ' rooms and 100 × 4 = 400 fees.
        Press("房间管理", "btn_新增")
        Assert.Contains("专业版", Messages.Single())
        Reopen()
        Assert.Equal(100, Rows("YF_room").Count)
        Assert.Equal(400, Rows("YF_roomFree").Count)
    End Sub

    <Fact>
    Public Sub EditRoomShowsMovesSavesAndDiscards()
        Start()
        Forms("房间管理").Open()
        ' Editing with no room shows a warning.
        Press("房间管理", "btn_编辑")
        Assert.Equal({"请选择要修改的房间"}, Messages)
        Forms("房间管理").Close()
        AddRoom("一楼", "101")
        AddRoom("二楼", "201")("roomType") = "两室一厅"
        Forms("房间管理").Open()
        ' The type filter leaves only room 201, and double-clicking it opens 编辑房间 on that room.
        Ctl("房间管理", "Comb_房型").Value = "两室一厅"
        ClickCell("房间管理_Table_房屋", 0, "roomName", "OnCellDoubleClick")
        Assert.Equal("201", Ctl("编辑房间", "roomName").Value)
        Assert.Equal("二楼", Ctl("编辑房间", "楼层名称").Value)
        ' 上一个 moves to room 101 on 一楼. That room is renamed 102, moved to 二楼 and saved.
        Press("编辑房间", "btn_上一个")
        Assert.Equal("一楼", Ctl("编辑房间", "楼层名称").Value)
        Key("编辑房间", "roomName", "102")
        Ctl("编辑房间", "楼层名称").Value = "二楼"
        Press("编辑房间", "btn_保存")
        ' 下一个 moves on, and the typed 999 is dropped by 关闭.
        Press("编辑房间", "btn_下一个")
        Key("编辑房间", "roomName", "999")
        Press("编辑房间", "btn_关闭")
        Press("房间管理", "btn_新增")
        Press("房间管理", "btn_编辑")
        ' Editing the new, empty room records a message starting with Syntax as the second entry
        ' since AddRoom cleared the list.
        Assert.StartsWith("Syntax", Messages(1))
        Ctl("编辑房间", "楼层名称").Value = "一楼"
        Press("编辑房间", "btn_保存")
        Reopen()
        ' Expected rows in order: the renamed room on floor 2, 201 on floor 2, and the new room
        ' with no name on floor 1 after its save.
        Assert.Equal({"102|2", "201|2", "|1"}, Rows("YF_room").Select(Function(r) r("roomName") & "|" & r("floorID")))
        Press("工作主窗口", "btn_编辑房间")
        Assert.True(Forms("编辑房间").Opened)
    End Sub

    <Fact>
    Public Sub DeleteRoomTakesAllItsRecords()
        Start()
        Dim room = AddRoom("一楼", "101")
        AddRoom("一楼", "102")
        CheckIn(room)
        Forms("房间管理").Open()
        ' As with floors, the first delete press takes No and the second takes Yes.
        Reply(DialogResult.No, DialogResult.Yes)
        Press("房间管理", "btn_删除")
        Assert.Equal(2, Rows("YF_room").Count)
        Press("房间管理", "btn_删除")
        Reopen()
        Assert.Equal({"102"}, Rows("YF_room").Select(Function(r) r("roomName")))
        ' Room ID 1 is 101, the first room added; its fees and its lease go with it.
        Assert.Empty(Rows("YF_roomFree", "roomID = 1"))
        Assert.Empty(Rows("YF_rent"))
    End Sub

    <Fact>
    Public Sub FeeTemplatesReachRoomsAndLinkOrUnlink()
        Start()
        AddRoom()
        Forms("费用设置").Open()
        Dim t As Table = Tables("费用设置_Table1")
        ' A template price edit reaches the room's 租金 fee at once, before any save.
        t.Rows(0)("freePrice") = 1200
        Assert.Equal(1200.0, Rows("YF_roomFree", "freeName = '租金'")(0)("freePrice"))
        Dim g = t.Grid
        g.CurrentCell = g(g.Columns("IsOK").Index, 0)
        ' IsOK cannot be typed into; it changes only through a click handled by the form.
        Assert.False(g.BeginEdit(True))
        Reply(DialogResult.Yes)
        ' Row 2 is 水费. Clicking and answering Yes removes that fee from the room and clears IsOK;
        ' the second click answered Yes adds a single fee row back.
        ClickCell(t.Name, 2, "IsOK")
        Assert.Empty(Rows("YF_roomFree", "freeName = '水费'"))
        Assert.False(t.Rows(2)("IsOK"))
        Reply(DialogResult.Yes)
        ClickCell(t.Name, 2, "IsOK")
        Assert.Single(Rows("YF_roomFree", "freeName = '水费'"))
        ' The unit edited on template ID 2 survives 取消 and Reopen, on the template and on the room
        ' fee alike.
        t.Rows(1)("freeUnit") = "元/次"
        Press("费用设置", "btn_取消")
        Reopen()
        Assert.Equal({"元/次", "元/次"}, {Rows("YF_setFree", "ID = 2")(0)("freeUnit"), Rows("YF_roomFree", "freeID = 2")(0)("freeUnit")})
        Assert.True(Rows("YF_setFree", "ID = 3")(0)("IsOK"))
        ' For a Normal user, entering the grid closes the form.
        User.Type = UserTypeEnum.Normal
        Forms("费用设置").Open()
        Raise(Tables("费用设置_Table1").Grid, "OnEnter", EventArgs.Empty)
        Assert.False(Forms("费用设置").Opened)
    End Sub

    <Fact>
    Public Sub PrintSettingsLoadPresetAndSave()
        Start()
        Forms("打印设置").Open()
        ' The stored preset loads height 93, printer PDF and preview on.
        Assert.Equal(93.0, Ctl("打印设置", "Height").Value)
        Assert.Equal("PDF", Ctl("打印设置", "PrinterName").Value)
        Assert.True(Ctl("打印设置", "opToprint").Checked)
        ' A4 sets the height to 297 and disables Width; 自定义 enables it.
        Ctl("打印设置", "PaperSize").Value = "A4"
        Assert.Equal(297.0, Ctl("打印设置", "Height").Value)
        Assert.False(Ctl("打印设置", "Width").Enabled)
        Ctl("打印设置", "PaperSize").Value = "自定义"
        Assert.True(Ctl("打印设置", "Width").Enabled)
        Ctl("打印设置", "Width").Value = 150
        ' The check box writes to YF_billSetting at once, and the value is stored as the string
        ' "False".
        Ctl("打印设置", "opToprint").Checked = False
        Assert.Equal("False", Rows("YF_billSetting", "item = 'opToprint'")(0)("itemValue"))
        Press("打印设置", "btn_保存")
        Reopen()
        ' Saving stores PaperSize and Width as strings.
        Assert.Equal("自定义", Rows("YF_billSetting", "item = 'PaperSize'")(0)("itemValue"))
        Assert.Equal("150", Rows("YF_billSetting", "item = 'Width'")(0)("itemValue"))
    End Sub
End Class

