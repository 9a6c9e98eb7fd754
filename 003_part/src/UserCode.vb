' Styles grids, fills the notice list on the main work window, deletes rooms along with their
' dependent records, draws images in cells, and reads billing data. Every function takes a
' ParamArray of Object arguments and works through the global DataTables, Tables and Forms
' collections, so no state is kept in the module. Callers must put arguments in the positions each
' function reads. Functions that compute a value return it, and the rest return Nothing.
Option Compare Text
Imports Foxtable
Imports C1.Win.C1FlexGrid

Partial Public Module UserCode

    ''' <summary>
    ''' Styles the table named in Args(0) with list mode, dotted sky-blue borders, white rows
    ''' alternating with WhiteSmoke, a NavajoWhite current row and 26-pixel rows, and centres both
    ''' the data and fixed cells of every column.
    ''' </summary>
    Public Function 设置表格样式(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        Dim t As Table = Tables(CStr(Args(0)))
        Dim c As Col
        With t
            .UseVisualStyle = False
            .ListMode = True
            .FocusRect = False
            .Grid.ScrollBars = ScrollBars.Both
            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
            .Grid.Styles.Normal.Border.Color = Color.SkyBlue
            .Grid.Styles.Normal.Border.Style = BorderStyleEnum.Dotted
            .Grid.Styles.Normal.Border.Width = 1
            .Grid.Styles.Normal.Border.Direction = BorderDirEnum.Both
            .Grid.Styles.EmptyArea.Border.Style = BorderStyleEnum.None
            .Grid.Styles("UnchangedRowHeader").ForeColor = Color.Black
            .Grid.Styles("UnchangedRowHeader").BackColor = Color.White
            .Grid.Styles("AddedRowHeader").ForeColor = Color.DarkGray
            .Grid.Styles("AddedRowHeader").BackColor = Color.White
            .Grid.Styles("Fixed").ForeColor = Color.Black
            .Grid.Styles("Fixed").BackColor = Color.AliceBlue
            .Grid.Styles("Alternate").BackColor = Color.WhiteSmoke
            .Grid.Styles("Normal").BackColor = Color.White
            .Grid.Styles("Normal").ForeColor = Color.Black
            .Grid.Styles("EmptyArea").BackColor = Color.White
            .Grid.Styles("GrandTotal").BackColor = Color.PaleGreen
            .Grid.Styles("CurrentRow").BackColor = Color.NavajoWhite
            .Grid.Styles("CurrentRow").ForeColor = Color.Black
            .Font = New Font("微软雅黑", 9)
            .SetHeaderRowHeight(26, 22)
            .DefaultRowHeight = 26
            .ExtendLastCol = True
            .EnterKeyActionDown = True
            For Each c In t.Cols
                c.TextAlign = TextAlignEnum.Center
                c.TextAlignFixed = TextAlignEnum.Center
            Next
        End With
        Return Nothing
    End Function

	''' <summary>
	''' Works like the navigation list refresh, but takes rows from all modules where both IsOpen
	''' and isNotice equal 1.
	''' </summary>
	Public Function 设置通知公告列表框(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        Dim ListView2 As WinForm.ListView = Forms("工作主窗口").Controls("ListView2")
        Dim group As WinForm.ListViewGroup
        ListView2.Groups.Clear()
        ListView2.Rows.Clear()
        ListView2.Images.Clear()
        ListView2.Images.LargeSize = New Size(32, 32)
        ListView2.Images.AddLargeImage("Refrence.ico", "Refrence.ico")
        ListView2.Images.AddLargeImage("ExcelReport32.ico", "ExcelReport32.ico")
        ListView2.Images.AddLargeImage("FromExcel32.ico", "FromExcel32.ico")
        ' Groups come from the same filter used for the items, so every item's Group names a group
        ' that exists.
        for each key as String in DataTables("YF_Navigation").GetValues("groupName", "IsOpen = 1 and isNotice = 1", "")
            group = ListView2.Groups.Add
            group.Name = key
            group.Text = key
        Next

        For Each r As Foxtable.DataRow In DataTables("YF_Navigation").Select("IsOpen = 1 and isNotice = 1", "[grounpSort]")
            With ListView2.Rows.Add
                .Name = r("MName")
                .Text = r("Title")
                .Group = r("groupName")
                .ImageKey = r("MICO")
                .Tag = r
            End With
        Next
		Return Nothing
	End Function

	''' <summary>
	''' For each room row in the list passed as Args(0), deletes the rows whose roomID equals its ID
	''' from four dependent tables, then deletes the room row itself. Each table is saved right
	''' after its delete, so deletions saved before a failure remain.
	''' </summary>
	Public Function 删除应收(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
		Dim r As Foxtable.DataRow
		Dim ls As New List(Of Foxtable.DataRow)
		ls = Args(0)
		For Each r In ls
			With DataTables("YF_roomFree")
				.DeleteFor("roomID = " & r("ID"))
				.Save()
			End With
			With DataTables("YF_ChargeDetails")
				.DeleteFor("roomID = " & r("ID"))
				.Save()
			End With
			With DataTables("YF_rent")
				.DeleteFor("roomID = " & r("ID"))
				.Save()
			End With
			With DataTables("YF_yibiao")
				.DeleteFor("roomID = " & r("ID"))
				.Save()
			End With
			With r
				.Delete()
				.Save()
			End With

		Next

		Return Nothing
	End Function

    ''' <summary>
    ''' Args(0) is the cell-drawing argument, Args(1) the image, and Args(2) and Args(3) pixel
    ''' offsets added to the cell's x and y. A cell at 100, 40 with offsets 4 and 2 draws at 104,
    ''' 42. Group rows are skipped.
    ''' </summary>
    Public Function Cell画框(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        Dim X, Y As Integer
        With Args(0)
            If .Row.IsGroup = False Then
                .StartDraw() '//开始绘制
                X = Args(2)
                Y = Args(3)
                If .MouseHover = False Then '//如果鼠标没有停留在单元格里面
                    .Graphics.DrawImage(Args(1), .x + X, .y + Y) '//画出一张图片
                Else  '//如果鼠标停留在单元格里面
                    .Graphics.DrawImage(Args(1), .x + X, .y + Y) '//画出一张图片
                End If
                .EndDraw() '//结束绘制
            End If
        End With
        Return Nothing
    End Function

    Public Function 自动排号(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        ' Adds one to the largest Serial and pads the result to seven digits, so a maximum of 41
        ' gives 0000042.
        Return Format(DataTables("YF_ChargeDetails").Compute("max(Serial)") + 1, "0000000")
    End Function

    Public Function 查询设置(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        Dim itemTable As Foxtable.DataTable = DataTables("YF_billSetting")
        ' Finds the YF_billSetting row whose item equals Args(0) and returns its itemValue.
        Return itemTable.Find("item = '" & Replace(CStr(Args(0)), "'", "''") & "'")("itemValue")
    End Function

	''' <summary>
	''' Gives the table in Args(0) AliceBlue rows with light-blue alternates and no borders, hides
	''' the header by setting its height to zero, and uses 32-pixel rows.
	''' </summary>
	Public Function 刷新表格(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改

        With Args(0)
            .DataTable.SysStyles("Normal").BackColor = Color.AliceBlue
            .DataTable.SysStyles("Normal").ForeColor = Color.Black
            .DataTable.SysStyles("EmptyArea").BackColor = Color.AliceBlue
            .DataTable.SysStyles("Alternate").BackColor = Color.FromArgb(235, 248, 255)
            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            .Grid.Styles.Normal.Border.Style = BorderStyleEnum.None   '//网格表格线形状
            .Grid.Styles.EmptyArea.Border.Style = BorderStyleEnum.None
            .SetHeaderRowHeight(0)
            .ExtendLastCol = True
            .DefaultRowHeight = 32
        End With
        Return Nothing
	End Function
End Module
