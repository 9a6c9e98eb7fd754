' Handles form, control and grid events for a room-rental desk. It builds in-memory summary,
' charge and bill grids. It writes deposit and fee records to YF_ChargeDetails, keeps leases in
' YF_rent and the IsRent flag of YF_room in step, and stores print settings in YF_billSetting.
' Handlers share state through Vars: roomID and rentID for the chosen tenant, Serial for the last
' bill, and wh and btnON for tab navigation. They chain work by calling PerformClick on named
' buttons such as where, btn_刷新, btn_sx, sxTree and free_刷新. Option Compare Text makes every = and
' <> between strings in this module, and each Select Case on text, case-insensitive.
Option Compare Text
Imports Foxtable

Public Module UserCode
    ''' <summary>
    ''' Rebuilds the house and income summary grid from scratch. A fresh two-column table is bound
    ''' on each call, so earlier rows vanish. One row is then added per label in S and filled by a
    ''' Compute over YF_room or YF_ChargeDetails.
    ''' </summary>
    Public  Sub AxrU2HkulQUsnGbGO(ByVal e As Foxtable.ControlEventArgs)
Dim bd As New DataTableBuilder("表格")
'New datatablebuilder
With bd
.AddDef("项目",GetType(String))
' Both columns are String because each total is stored with its unit text appended, e.g. "12 间   "
' or "3400 元  ".
.AddDef("合计",GetType(String))
End With 
Dim tb As Table = Tables(e.Form.Name & "_Table_房屋情况统计")
'Source
tb.DataSource = bd.BuildDataSource
Dim row As Row

Dim dt As foxtable.DataTable

 ' Runs after the new data source is bound and before any row exists, so the named function sees
 ' the empty table.
 Functions.Execute("刷新表格",tb) 

'列宽
tb.SetColVisibleWidth("项目|150|合计|120")                          ''设置表格的样式
tb.Cols("合计").TextAlign = TextAlignEnum.Right

'内容
Dim S As String()={"房屋总数","已租房屋","未租房屋","欠费房屋","合同到期","面积总和","","","今日累计","昨日累计","本月累计","本年累计"}
dt = DataTables("YF_room")       ''房屋列表

For i=0 To S.Length-1
   row=tb.AddNew
    	 	row("项目")="  "&S(i)
    			 ' Blank labels match no Case, so their 合计 stays empty.
    			 Select Case S(i)
    			 
    			 	Case "房屋总数"
    			  	row("合计")=dt.Compute("count(ID)","")& " 间   "
    			 	
    			 		Case "已租房屋"
    			  	' Rooms whose IsRent is neither 1 nor 0 (for instance null) fall into neither
    			  	' count, so 已租 plus 未租 can be less than 房屋总数.
    			  	row("合计")=dt.Compute("count(ID)","IsRent = 1")& " 间   "
    			 	
    			 	Case "未租房屋"
    			  	row("合计")=dt.Compute("count(ID)","IsRent = 0")& " 间   "
    			 	
    			 	Case "欠费房屋"
    			  	row("合计")=dt.Compute("count(ID)","isArrears = 1")& " 间   "
    			 	
    			 	Case "合同到期"
    			  	row("合计")=dt.Compute("count(ID)","isOverdue = 1")& " 间   "
    			 	
    			 	Case "面积总和"
    			  	row("合计")=dt.Compute("sum(roomArea)","")& " ㎡   "
    			  	
    			  	Case "今日累计"
    			  	' Date.Today is turned into text with the current culture and placed between #
    			  	' marks. The equality holds only for addDate values stored with no time of
    			  	' day, since a payment at 14:00 differs from midnight.
    			  	row("合计")=DataTables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate = #"& Date.Today &" # ")& " 元  "
    		
										Case "昨日累计"
    			  	row("合计")=DataTables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate = #"&Date.Today.AddDays(-1)&" # ")& " 元  "
    			 
    			 	Case "本月累计"
	  	' The month window runs from the 1st to the last day, both inclusive. DaysInMonth handles
	  	' month length, e.g. February of a leap year gives 29.
	  	Dim startDateThisMonth as Date=new Date(Date.Today.Year,Date.Today.Month,1)
				
  	Dim endDateThisMonth as Date=new Date(Date.Today.Year,Date.Today.Month,Date.DaysInMonth(Date.Today.Year,Date.Today.Month))
								
row("合计")=DataTables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& startDateThisMonth &" # and addDate <= #"&endDateThisMonth &"#")& " 元  "
    		

Case "本年累计"
	Dim   startDateThisYear  as Date=New Date(Date.Today.Year,1,1)
	   
' December always has 31 days, so this is the last day of the current year.
Dim endDateThisYears  as Date=new Date(Date.Today.Year,12,Date.DaysInMonth(Date.Today.Year,12))

row("合计")=DataTables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& startDateThisYear &" # and addDate <= #"&endDateThisYears &"#")& " 元  "
    			End Select




' Overwrites the blank label at index 7 after the Select, turning it into the heading for the
' income rows that follow.
If i=7 then
row("项目")=" 收费情况统计 "
End if

Next
Dim myStyle As C1.Win.C1FlexGrid.CellStyle = tb.Grid.Styles.Add("自定义的样式")
		myStyle.ForeColor = Color.FromArgb(22,147,17)
myStyle.Font = New Font("华文宋体",12.0f, FontStyle.Bold)


' The style is applied by fixed grid coordinates, not by label. It marks the heading only while
' the label order in S and the row layout above stay unchanged.
tb.Grid.SetCellStyle(8, 1, myStyle)
End Sub
''' <summary>
''' Opens the form whose name equals the name of the sender's current item. The backup item shows a
''' notice instead, and nothing happens when no item is current.
''' </summary>
Public  Sub AlEgYt0ln7nhKUAkS(ByVal e As Foxtable.ControlEventArgs)
If  e.Sender.Current IsNot Nothing then 
If e.Sender.Current.Name="数据库备份" then
MessageBox.Show("演示版不开放该项功能!")

Else
'Form open
Forms(e.Sender.Current.Name).Open()
End if
End if
End Sub
''' <summary>
''' Both Vars are written before clicking where, so a handler that reads them, like the tab switcher
''' in this module, sees tab 2 and this section's button.
''' </summary>
Public  Sub AgjfVb3KMpWqwoSk8(ByVal e As Foxtable.ControlEventArgs)
Vars.Var("wh")=2
Vars.Var("btnON")="btn_t出租管理_2"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
btn.PerformClick
End Sub
''' <summary>
''' Shows tab 5 full-width by hiding Nav_Panel. The handler that selects tab 0 makes the panel
''' visible again.
''' </summary>
Public  Sub AmpUEWl4sxw3CvIGR(ByVal e As Foxtable.ControlEventArgs)
Dim tab As WinForm.TabControl
tab=e.Form.Controls("TabControl1")
tab.SelectedIndex=5

e.Form.Controls("Nav_Panel").Visible=False
End Sub
''' <summary>
''' Re-runs whatever is bound to the refresh button so the visible data matches the current state.
''' </summary>
Public  Sub AUuCexCO5QgxGQzUQ(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_刷新")
 btn.PerformClick()
End Sub
Public  Sub AG0vVHrP0wiuNXYTN(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_刷新")
 btn.PerformClick()
End Sub
Public  Sub Axm0eO4ryhfDVQVj7(ByVal e As Foxtable.ControlEventArgs)
e.Sender.ReadOnly=BooleanEnum.True
End Sub
''' <summary>
''' Copies the check box state into the select column of each row in the form's _ChTable. The
''' charge-save step picks rows with select = 1, so it then sees all or none chosen.
''' </summary>
Public  Sub AT5M7U4AljBdihZZa(ByVal e As Foxtable.ControlEventArgs)
For Each r As Row In Tables(e.Form.Name & "_ChTable").Rows
r("select")=e.Sender.Checked
Next



End Sub
''' <summary>
''' Steps YF_room one row forward and shows that room's floor name. The current room needs a floorID
''' that exists in YF_floor; otherwise Find returns Nothing and the field read fails.
''' </summary>
Public  Sub AtckDE95uCX1GHKDP(ByVal e As Foxtable.ControlEventArgs)
With Tables("YF_room")
.Position += 1
End With
e.Form.Controls("楼层名称").Value=Datatables("YF_floor").Find("ID = "&Tables("YF_room").Current("floorID"))("floorName")
End Sub
''' <summary>
''' A tenant counts as chosen once btn_当前住户 no longer shows the placeholder 选择住户. Only then is the
''' bill lookup form opened in the 业务选择 drop-down.
''' </summary>
Public  Sub ANte8brq0SSUjfJ3u(ByVal e As Foxtable.ControlEventArgs)
If e.Form.Controls("btn_当前住户").Value<>"选择住户" Then
Dim dr As WinForm.DropDownBox
dr=e.Form.Controls("业务选择")
dr.DropFormName="账单查询"
dr.OpenDropDown
Else

MessageBox.Show("请先选择住户 !")

End if


End Sub
''' <summary>
''' Display only: the cell value is unchanged and 元 is appended to the shown text.
''' </summary>
Public  Sub AnjrnxlflXrGXzjZP(ByVal e As Foxtable.FormattingEventArgs)
e.Text=e.Value &"  元"
End Sub
''' <summary>
''' Records a deposit receipt. The room, the lease and the room's 押金 fee row are looked up from Vars
''' roomID and rentID. The bill number, payment mode and date come from the current row of the
''' form's _Table_Top grid. Each of the three lookups must find a row, or the field reads fail
''' before anything is saved.
''' </summary>
Public  Sub AJ8Rqm0VB7IrX5wrY(ByVal e As Foxtable.ControlEventArgs)
Dim dt as Table=Tables("YF_ChargeDetails")
Dim topRow as Row=Tables(e.Form.Name & "_Table_Top").Current
Dim row as Row
Dim dr as DataRow=Datatables("YF_room").Find("ID = "&Vars.Var("roomID"))
Dim dr1 as DataRow=Datatables("YF_rent").Find("ID = "&Vars.Var("rentID"))
Dim dr2 as DataRow=Datatables("YF_roomFree").Find("roomID = "&Vars.Var("roomID") & "and freeName = '押金' ")
row=dt.AddNew
row("Serial")=topRow("Serial")
row("roomID")=dr("ID")
row("rentID")=dr1("ID")
row("freeType")=dr2("freeMode")
row("freeName")=dr2("freeName")
row("price")=dr2("freePrice")
' The full deposit price goes in as a positive subtotal with quantity 1. The refund handler writes
' the same amount negated.
row("xiaoji")=dr2("freePrice")
row("payment")=topRow("payment")
row("ChargeType")="押金"
row("shuliang")=1
row("opType")="收入"
row("IsHouston")=1
row("addDate")=topRow("Paydate")
row("beizhu")=""
row("Startdate")=dr1("InDate")
row("Enddate")=dr1("outDate")
row("State")="正常"
' Saved at once, so the refresh triggered below already includes this row.
row.Save

MessageBox.Show("收取押金成功!","提示",MessageBoxButtons.OK,MessageBoxIcon.Information)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_sx")
 btn.PerformClick()
' Vars Serial is updated after the refresh click, so code run by that click still sees the
' previous bill number.
Vars.Var("Serial")=row("Serial")
End Sub
''' <summary>
''' Runs when the selected tab changes. Tab 0 does nothing, and tabs 2 and 3 delegate to the tree
''' and monthly-statistics buttons. Tab 1 rebuilds the charge entry grid and its total strip.
''' </summary>
Public  Sub AtehIGuzmhi5xY2YE(ByVal e As Foxtable.ControlEventArgs)
Select Case e.Sender.SelectedIndex

Case 0

Case 1

' Once a tenant is chosen the existing grids are left as they are, so returning to tab 1 does not
' wipe generated charges.
If e.Form.Controls("btn_当前住户").Value<>"选择住户" Then
Exit Sub
End If
' Defines the editable charge lines. The fee generation and charge-save handlers read and write
' these column names, such as select, freeID, Price, shuliang, xiaoji, Startdate and Enddate.
Dim dtb As New DataTableBuilder("收费表")
    With dtb        'datatable定义
    	.AddDef("select",GetType(Boolean),"","全选")
    		.AddDef("freeID",GetType(Integer),"","费用ID")
 	    .AddDef("roomID",GetType(Integer),16,"","房间ID")
				.AddDef("rentID",GetType(Integer),16,"","合同ID")
    	.AddDef("freeName",GetType(String),8,"","费用名称")
    		.AddDef("Price",GetType(Single),"","单价")
    		.AddDef("shuliang",GetType(Double),"","数量/月数")
    		.AddDef("Unit",GetType(String),8,"","单位")
    		.AddDef("freeType",GetType(String),8,"","费用类型")
    		.AddDef("Startdate",GetType(date),8,"","起始日期")
    		.AddDef("Enddate",GetType(date),8,"","结束日期")
    		.AddDef("chargeCycle",GetType(Byte),"","收费周期")
    		.AddDef("xiaoji",GetType(Double),"","小计")
    	
    		.AddDef("beizhu",GetType(String),60,"","备注")
    	
    	
    	
    	.Build(True)             

End With
	Dim tb As Table = Tables(e.Form.Name & "_ChTable")
'Source
tb.DataSource = dtb.BuildDataSource

tb.SetColVisibleWidth("select|60|freeName|100|Startdate|110|Enddate|110|shuliang|80|Price|80|xiaoji|100|Unit|60|beizhu|60")
tb.allowedit=True
 Functions.Execute("设置表格样式",tb.Name) 
tb.AllowDragColumn=false
tb.Cols("Startdate").UsetBuildInEditor=True
tb.Cols("Enddate").UsetBuildInEditor=True
tb.Cols("shuliang").UsetBuildInEditor=True
tb.Cols("xiaoji").UsetBuildInEditor=True
tb.Cols("beizhu").ComboList="..."

 Dim dtb1 As New DataTableBuilder("bottom")
    With dtb1        'datatable定义
    	.AddDef("合计",GetType(String))
    		.AddDef("大写金额",GetType(String),50)
    		.AddDef("账单备注",GetType(String))
End With
	Dim tb1 As Table = Tables(e.Form.Name & "_Table_Bottom")
'Source
tb1.DataSource = dtb1.BuildDataSource

tb1.SetColVisibleWidth("合计|60|大写金额|520|账单备注|20")

' Header height 0 hides the header, so the single row reads as a label-and-value strip.
tb1.SetHeaderRowHeight(0)
tb1.DefaultRowHeight=38

tb1.ExtendLastCol=True
tb1.Grid.BorderStyle=C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
tb1.DataTable.SysStyles("Normal").BackColor=Color.White
 
 For Each Col As Col In tb1.Cols
Col.TextAlign=TextAlignEnum.Left
Next
Dim row as Row
' The one row gets only its label here; the amount and capital-amount cells are left empty.
row=tb1.AddNew  
row("合计")="合计 :"  
' Defaults the charge date to today each time the tab is rebuilt. The charge-save handler writes
' this value to addDate.
e.Form.Controls("收费日期").value=Date.Today     
Case 2
Dim btn As WinForm.Button
btn=e.Form.Controls("sxTree")
btn.PerformClick()
Case 3
Dim btn As WinForm.Button
btn=e.Form.Controls("TJ_按月统计")
btn.PerformClick()
End Select
End Sub
Public  Sub AatenrgNKv5U4cSzE(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_刷新")
 btn.PerformClick()
End Sub
''' <summary>
''' Fills the form's bill list with one row per distinct Serial among all of the room's charge
''' records. It then narrows the list to the current lease and shows that bill's lines in
''' _freeTable.
''' </summary>
Public  Sub ARF1OEDUajRNg4klQ(ByVal e As Foxtable.ControlEventArgs)
Dim dt As foxtable.DataTable
dt=Datatables("YF_ChargeDetails")
Dim dr As DataRow
Dim row As DataRow

Dim rt As Row


Dim drs As New  List(Of DataRow)
drs = dt.Select("roomID = "&Vars.Var("roomID"))  
	Dim tb As Table = Tables(e.Form.Name & "_Table_流水表")
	tb.StopRedraw
	 For Each dr In drs

' Checks the grid's own table, so a Serial already listed is skipped. Its heji stays as computed
' when it was first added.
row = tb.DataTable.Find("Serial = '"&dr("Serial")&"'")
If row Is Nothing Then
rt = tb.AddNew
	rt("Serial") = dr("Serial")
rt("roomID") = dr("roomID")
rt("rentID") = dr("rentID")
rt("addDate") = dr("addDate")
rt("ChargeType") = dr("ChargeType")
rt("opType") = dr("opType")
rt("IsHouston") = dr("IsHouston")
' heji is the sum over every record with this Serial. For example, two lines of 100 and 50 under
' one Serial give a single row with 150.
rt("heji") =dt.Compute("sum(xiaoji)","Serial = '"&dr("Serial")&"'")
rt("payment") = dr("payment")
rt("State") =  dr("State")
rt.Locked=dr.Locked
End If
Next

tb.ResumeRedraw
' Filtering happens after all the room's bills are added, so bills of earlier leases on the same
' room are kept but hidden.
tb.Filter = "rentID = "&Vars.Var("rentID")
Tables(e.Form.Name & "_freeTable").Filter ="Serial = ''"
' Selects the first bill and points _freeTable at its Serial so the detail grid matches the
' highlighted bill.
If tb.Rows(0) IsNot Nothing Then
tb.Position=0
If tb.Current IsNot Nothing Then
Tables(e.Form.Name & "_freeTable").Filter ="Serial = '"&tb.Current("Serial")&"'"
End if
End if
End Sub
''' <summary>
''' Generates the fee lines for the chosen tenant. The grid is cleared and a new bill number is
''' placed in 流水号. One line is added per active fee of the room whose freeMode is not 押金; deposits
''' go through the separate deposit handlers.
''' </summary>
Public  Sub AB6wfoUFQ9dSopNM4(ByVal e As Foxtable.ControlEventArgs)
If e.Form.Controls("btn_当前住户").Value="选择住户" Then
MessageBox.Show("请先选择住户 !")
Else

e.Form.Controls("free_全选").checked=false
Dim Tb3 As Table=Tables("YF_roomFree")
Dim Tb1 As Table=Tables("YF_ChargeDetails")
Dim Tb2 As Table=Tables("YF_rent")

Dim Tb As Table=Tables(e.Form.Name & "_ChTable")
Tb.DataTable.DataRows.Clear(TRUE)
e.Form.Controls("流水号").Value=functions.Execute("自动排号" )
Dim drs As New  List(Of DataRow)
drs = Tb3.DataTable.Select("roomID = "&Vars.Var("roomID") & " And isUsing = 1 and freeMode<> '押金'")
Dim row As Row,dr As DataRow
Dim startDate as Date
Dim endDate as Date
For Each r As  DataRow In drs
row=tb.AddNew
row("freeID") = r("ID")
row("roomID") = Vars.Var("roomID") 
row("rentID") = Vars.Var("rentID") 
row("freeName")=r("freeName")
row("Price")=r("freePrice")
row("Unit")=r("freeUnit")
row("freeType")=r("freeMode")
row("chargeCycle")=r("chargeCycle")

'------------------------------------------


 dr=Tb1.DataTable.Find("freeName = '"&r("freeName")&"' and roomID = "&Vars.Var("roomID")&" and rentID = "&Vars.Var("rentID"),"Enddate DESC")
' The search above takes the latest charge of the same fee name for this room and lease, ordered
' by Enddate descending, so the new period continues directly after it.
If dr IsNot Nothing Then
 	startDate=dr("Enddate")
Else
 ' With no earlier charge, the period starts on the InDate of the chosen lease: the day before
 ' is taken here because one day is added below.
 startDate=	Tb2.DataTable.Find("ID = "&Vars.Var("rentID"))("InDate").AddDays(-1)
 	
End If         
' The new period starts the day after the last charged period ended.
row("Startdate")=startDate.AddDays(1)

endDate=row("Startdate")
 ' The period spans chargeCycle whole months minus one day: starting on the 1st with chargeCycle 3
 ' gives an end on the last day of the third month. AddMonths clamps to month length. A start on
 ' the 31st plus one month into a 30-day month lands on the 30th, so the end becomes the 29th.
 endDate=endDate.AddMonths(r("chargeCycle"))
  endDate=endDate.AddDays(-1)
      
row("Enddate")=endDate


' Computed once at generation; editing Price or shuliang afterwards does not recompute it here.
row("xiaoji")=row("Price")*row("shuliang")

Next
End if
End Sub
''' <summary>
''' Asks before deleting and hands the current room's row to 删除应收. Nothing is done without a current
''' room.
''' </summary>
Public  Sub ACEY2a6m9w3hJweRu(ByVal e As Foxtable.ControlEventArgs)
Dim a As DialogResult
Dim dtb As Table=Tables(e.Form.Name & "_Table_房屋")
If dtb.Current IsNot Nothing Then
        a=MessageBox.Show("您确认要删除该条数据吗?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
        IF A=DialogResult.YES THEN
        dim drs as new list(Of DataRow)
      
            drs.add(dtb.Current.DataRow)
            
           ' Room deletion is passed as a list because 删除应收 is also called with all rooms
           ' of a floor.
           Functions.Execute("删除应收",drs)

End if

Else

MessageBox.Show("请选择要修改的房间")

End if

dtb = Nothing
End Sub
''' <summary>
''' Filters the history-tenant grid while the drop-down is open. Empty text uses ID = -1 so the list
''' shows nothing rather than everyone.
''' </summary>
Public  Sub AhbsX4Rz3ffE52CTp(ByVal e As Foxtable.ControlEventArgs)
Dim drp As WinForm.DropDownBox=e.Sender
If drp.DroppedDown Then
Dim dtb As Table=Tables("房间历史租客_Table1")
 If drp.Text="" Then
    	dtb.Filter="ID = -1"
    Else            
   
' Single quotes are doubled so the text stays a valid literal, e.g. a'b becomes '%a''b%'. The %
' marks make Like a contains match, applied to name, phone and both dates.
Dim Str1 As String="'%"&drp.Text.Replace("'","''")&"%'"     
dtb.Filter="客户姓名 Like "&Str1 &" Or 联系电话 Like "&Str1 &        
   				 " Or 入住日期 Like "&Str1 &           
   				 " Or 退房日期 Like "&Str1       
   			
    End If
 End if
End Sub
''' <summary>
''' Restores the prompt text when the box is left empty.
''' </summary>
Public  Sub AL1cMkRAkVNIsfh5v(ByVal e As Foxtable.ControlEventArgs)
If e.Sender.Value="" Then

	e.Sender.Value="查看历史租客"
End If
End Sub
Public  Sub AbhwQzjtFnfsdDYNA(ByVal e As Foxtable.ControlEventArgs)
Dim drp As WinForm.DropDownBox = e.Sender      
If drp.DroppedDown Then                  
drp.CloseDropdown      
End If
End Sub
''' <summary>
''' Typing opens the drop-down if it is closed, so the filter handler has a visible list to act on.
''' </summary>
Public  Sub Acke0yALD0D5jBJRs(ByVal e As Foxtable.ControlKeyPressEventArgs)
Dim drp As WinForm.DropDownBox=e.Sender
If drp.DroppedDown=False Then
drp.OpenDropDown
End If


End Sub
''' <summary>
''' While the list is open, Up and Down move the history grid's current row. e.Cancel keeps the key
''' from reaching the text box.
''' </summary>
Public  Sub AkV8AalOtc3diDb3u(ByVal e As Foxtable.ControlKeyEventArgs)
Dim drp As WinForm.DropDownBox=e.Sender    
If drp.DroppedDown Then   

Dim  dtb As Table=Tables("房间历史租客_Table1")
    If e.KeyCode=Keys.Up Then
        dtb.Position-=1
        e.Cancel=True
    

    elseIf e.KeyCode=Keys.Down Then
       dtb.Position+=1
       e.Cancel=True
    
    End if
    End if
End Sub
''' <summary>
''' Switches to the basic-settings tab (wh 4) the same way as the other navigation handlers,
''' refreshes the navigation list for that section, then opens the zone form.
''' </summary>
Public  Sub AttM74101ITsxjdCY(ByVal e As Foxtable.ControlEventArgs)
Vars.Var("wh")=4
Vars.Var("btnON")="btn_t基础设置_4"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
btn.PerformClick
 Functions.Execute("更新导航列表","基础设置")
Forms("分区管理").open()
End Sub
''' <summary>
''' Rebuilds the shared summary grid as twelve month rows for the year chosen in TJ_年份 and charts
''' them.
''' </summary>
Public  Sub AuKAoTZ7U2lzsgI3C(ByVal e As Foxtable.ControlEventArgs)
e.Form.Controls("TJ_标题").Text="按月份统计收费情况"
Dim Dtbm=New datatableBuilder("表格")    
With Dtbm
    	.AddDef("月份",GetType(String))
    		.AddDef("汇总",GetType(Double))
    
    End With 
    
    	Dim Btmm As Table =Tables(e.Form.Name & "_Table_月份汇总表")
    	Btmm.DataSource=Dtbm.BuildDataSource
    		Btmm.DataTable.SysStyles("Normal").BackColor=Color.White
    		Btmm.DataTable.SysStyles("Normal").ForeColor=Color.Black
    	Btmm.DataTable.SysStyles("EmptyArea").BackColor=Color.White
    		Btmm.DataTable.SysStyles("Alternate").BackColor=Color.FromArgb(252,252,252)
    		Btmm.Grid.BorderStyle =C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
    		Btmm.Grid.Styles.Normal.Border.Style =C1.Win.C1FlexGrid.BorderStyleEnum.Flat
    	Btmm.Grid.Styles.EmptyArea.Border.Style =C1.Win.C1FlexGrid.BorderStyleEnum.None
    	Btmm.SetHeaderRowHeight(32)
    	Btmm.ExtendLastCol=true
    	Btmm.DefaultRowHeight=32
    	Btmm.SetColVisibleWidth("月份|100|汇总|100")
    	Btmm.Cols("汇总").TextAlign=TextAlignEnum.Right
    		Dim Sx_rq As String
    		Dim A() As String = {"一月份","二月份","三月份","四月份","五月份","六月份","七月份","八月份","九月份","十月份","十一月份","十二月份"}
    			Dim p As Row
    	Sx_rq =e.Form.Controls("TJ_年份").Value
    			Dim Year As Integer
    	' The year is the text before the first space of the selector value, so a value like "N 年"
    	' yields N. A value that is not a number there makes the assignment fail.
    	Year= Sx_rq.Split(" ")(0)
    	For i= 0 To A.Length- 1
    		p=Btmm.AddNew
    p("月份")="  "&A(i)
    ' Each branch does the same thing for one month: row i covers month i+1, from its 1st to its
    ' last day inclusive. The daily totals have the same no-time-of-day precondition.
    Select Case(A(i))
    Case("一月份")
    		Dim Date12 as Date=New Date(Year,1,1)
    
    		Dim Date13 as Date=New Date(Year,1,Date.DaysInMonth(Year,1))
   p("汇总")= Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date12 &" # and addDate <= #"&Date13 &"#")
   Case("二月份")
    		Dim Date22 as Date=New Date(Year,2,1)
    
    		Dim Date23 as Date=New Date(Year,2,Date.DaysInMonth(Year,2))
    	p("汇总")= Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date22 &" # and addDate <= #"&Date23 &"#")
    
    Case("三月份")
    		Dim Date32 as Date=New Date(Year,3,1)
    
    		Dim Date33 as Date=New Date(Year,3,Date.DaysInMonth(Year,3))
    	p("汇总")=	Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date32 &" # and addDate <= #"&Date33 &"#")
    		
    Case("四月份")
    		Dim Date42 as Date=New Date(Year,4,1)
    
    		Dim Date43 as Date=New Date(Year,4,Date.DaysInMonth(Year,4))
    p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date42 &" # and addDate <= #"&Date43 &"#")
  
       
    Case("五月份")
    		Dim Date52 as Date=New Date(Year,5,1)
    
    		Dim Date53 as Date=New Date(Year,5,Date.DaysInMonth(Year,5))
     p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date52 &" # and addDate <= #"&Date53 &"#")
      
    Case("六月份")
    		Dim Date62 as Date=New Date(Year,6,1)
    
    		Dim Date63 as Date=New Date(Year,6,Date.DaysInMonth(Year,6))
          p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date62 &" # and addDate <= #"&Date63 &"#")
     
    Case("七月份")
    		Dim Date72 as Date=New Date(Year,7,1)
    
    		Dim Date73 as Date=New Date(Year,7,Date.DaysInMonth(Year,7))
           p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date72 &" # and addDate <= #"&Date73 &"#")
          
    Case("八月份")
    		Dim Date82 as Date=New Date(Year,8,1)
    
    		Dim Date83 as Date=New Date(Year,8,Date.DaysInMonth(Year,8))
          p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date82 &" # and addDate <= #"&Date83 &"#")
   
    Case("九月份")
    		Dim Date92 as Date=New Date(Year,9,1)
    
    		Dim Date93 as Date=New Date(Year,9,Date.DaysInMonth(Year,9))
             p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date92 &" # and addDate <= #"&Date93 &"#")
    		
    Case("十月份")
    		Dim Date102 as Date=New Date(Year,10,1)
    
    		Dim Date103 as Date=New Date(Year,10,Date.DaysInMonth(Year,10))
   p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date102 &" # and addDate <= #"&Date103 &"#")
    
    		
    
    
    
    Case("十一月份")
    		Dim Date112 as Date=New Date(Year,11,1)
    
    		Dim Date113 as Date=New Date(Year,11,Date.DaysInMonth(Year,11))
             p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date112 &" # and addDate <= #"&Date113 &"#")
   
    
    Case("十二月份")
    		Dim Date122 as Date=New Date(Year,12,1)
    
    		Dim Date123 as Date=New Date(Year,12,Date.DaysInMonth(Year,12))
            p("汇总")=Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date122 &" # and addDate <= #"&Date123 &"#")
   
End Select
	
    	Next
    	
			
    	' Column and table grand totals give a yearly sum under the twelve rows.
    	With Btmm
    	.Cols("汇总").GrandTotal=True
    	
    	.GrandTotal=True
    	End with
Dim chart As WinForm.Chart
	chart=e.Form.Controls("Chart1")
 chart.AxisX.ClearValueLabel()  	
	 chart.AxisY.ClearValueLabel()  
  chart.ChartType=ChartTypeEnum.BarB  
  ' The chart is bound to the grid by name, so it plots the rows just added. The old series are
  ' cleared first, so each run leaves exactly one.
  chart.DataSource=Btmm.Name
	chart.SeriesList.Clear()
	Dim cseries As WinForm.ChartSeries=chart.SeriesList.Add 
cseries.X.DataField="月份"
cseries.Y.DataField = "汇总"
  chart.LegendVisible = False
  	chart.InVerted = True
	chart.VisualEffect = True
  ' Each bar is labelled with its Y value, the month's sum.
  cseries.DataLabelText="{#YVAL}"


End Sub
Public  Sub AlYJyWg0rKqH4Ykti(ByVal e As Foxtable.ControlEventArgs)
Forms("编辑房间").Open()
End Sub
''' <summary>
''' On load, builds the one-row bill header. Label cells and value cells alternate (收费日期 then
''' Paydate, 收费方式 then payment, 账单号 then Serial), the header row is hidden, and payment defaults to
''' 现金. Serial is left empty; the handler that calls 自动排号 writes it into this row.
''' </summary>
Public  Sub Altr5codoxwn0qocd(ByVal e As Foxtable.FormEventArgs)
Dim bd As New DataTableBuilder("topt")
With bd
.AddDef("收费日期",GetType(String))
.AddDef("Paydate",GetType(Date))
.AddDef("收费方式",GetType(String))
.AddDef("payment",GetType(String))
.AddDef("账单号",GetType(String))
.AddDef("Serial",GetType(String))
End With 


dim tb as Table=Tables(e.Form.Name & "_Table_Top")
tb.DataSource=bd.BuildDataSource
tb.SetColVisibleWidth("收费日期|100|Paydate|120|收费方式|100|payment|120|账单号|100|Serial|120")
tb.SetHeaderRowHeight(0)
tb.DefaultRowHeight=28
tb.ExtendLastCol=True
tb.allowedit=True

Dim row as Row
For each col As Col In tb.Cols
Col.TextAlign=TextAlignEnum.Center
Next
row=tb.AddNew
row("收费日期")="收费日期"
row("Paydate")=Date.Today
tb.Cols("Paydate").UsetBuildInEditor=true
row("收费方式")="收费方式"
row("payment")="现金"
tb.Cols("payment").ComboList="现金|微信|支付宝|刷卡|转账"
row("账单号")="账单号"

Dim btn As WinForm.Button
btn=e.Form.Controls("btn_sx")
' Triggers the refresh only once the header row exists. The deposit handlers read Paydate and
' payment from this row.
btn.PerformClick

End Sub
''' <summary>
''' Clicks free_刷新 on 工作主窗口 from this form's event, so that window reflects changes made here.
''' </summary>
Public  Sub AyHgOtyQOtmuGJqMn(ByVal e As Foxtable.FormEventArgs)
Dim btn As WinForm.Button
btn=Forms("工作主窗口").Controls("free_刷新")
btn.PerformClick()
End Sub
''' <summary>
''' Shows the history of one fee for one room. The current line of 工作主窗口_ChTable supplies roomID and
''' freeID and must exist. Newest records come first by ID.
''' </summary>
Public  Sub ANa4bYH7ZBivm6Vok(ByVal e As Foxtable.FormEventArgs)
Dim r As Row=Tables("工作主窗口_ChTable").Current 
Dim tb As Table = Tables(e.Form.Name & "_Table1")
tb.AllowResizeRow=False
 Functions.Execute("设置表格样式",tb.Name) 
tb.Filter = "roomID = "&r("roomID")&" and freeID = "&r("freeID")
tb.Sort="ID DESC"
' The title runs name, price and unit together, e.g. "水费 (3.5吨)".
e.Form.Controls("formTitle").Text=r("freeName")&" ("&r("Price")&r("Unit")&")"
End Sub
''' <summary>
''' Clearing the filter before saving shows all meter rows again once the drop-down closes.
''' </summary>
Public  Sub Awf84gos0Pjy4PslC(ByVal e As Foxtable.DropDownClosedEventArgs)
With Tables("YF_yibiao")
.Filter=""
.DataTable.Save
End with
End Sub
''' <summary>
''' Saves fee settings, confirms and closes. The cancel handler instead rejects the pending edits.
''' </summary>
Public  Sub AkllLPmEupeTe6ZSh(ByVal e As Foxtable.ControlEventArgs)
DataTables("YF_setFree").Save
MessageBox.Show("保存成功!","提示")
e.Form.Close
End Sub
Public  Sub AUBwuraPuLeu1jsQw(ByVal e As Foxtable.FormEventArgs)
Dim tb As Table=Tables(e.Form.Name & "_Table1")
 Functions.Execute("设置表格样式",tb.Name) 
End Sub
''' <summary>
''' Uses the same grid and chart as the monthly view, rebuilt with one row per enabled fee in
''' YF_setFree. Whichever view ran last owns the grid.
''' </summary>
Public  Sub AwRMLpwpVyayqbpCh(ByVal e As Foxtable.ControlEventArgs)
e.Form.Controls("TJ_标题").Text="按收费项目统计收费情况"
Dim Dtbm=New datatableBuilder("表格")    
With Dtbm
    	.AddDef("费用项目",GetType(String))
    		.AddDef("汇总",GetType(Double))
    
    End With 
    
    	Dim Btmm As Table =Tables(e.Form.Name & "_Table_月份汇总表")
    	Btmm.DataSource=Dtbm.BuildDataSource
    		Btmm.DataTable.SysStyles("Normal").BackColor=Color.White
    		Btmm.DataTable.SysStyles("Normal").ForeColor=Color.Black
    	Btmm.DataTable.SysStyles("EmptyArea").BackColor=Color.White
    		Btmm.DataTable.SysStyles("Alternate").BackColor=Color.FromArgb(252,252,252)
    		Btmm.Grid.BorderStyle =C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
    		Btmm.Grid.Styles.Normal.Border.Style =C1.Win.C1FlexGrid.BorderStyleEnum.Flat
    	Btmm.Grid.Styles.EmptyArea.Border.Style =C1.Win.C1FlexGrid.BorderStyleEnum.None
    	Btmm.SetHeaderRowHeight(32)
    	Btmm.ExtendLastCol=true
    	Btmm.DefaultRowHeight=32
    	Btmm.SetColVisibleWidth("费用项目|100|汇总|100")
    	Btmm.Cols("汇总").TextAlign=TextAlignEnum.Right
    	
    		
    		
    		
    		Dim Sx_rq As String
    	Sx_rq =e.Form.Controls("TJ_年份").Value
    			Dim Year As Integer
    	Year= Sx_rq.Split(" ")(0)
    	For each r As DataRow In DataTables("YF_setFree").Select(" IsOK = 1")
    		Dim p As Row=Btmm.AddNew 
    		p("费用项目")=r("freeName") 
    
    Dim Date12 as Date=New Date(Year,1,1)
    
    		Dim Date13 as Date=New Date(Year,12,Date.DaysInMonth(Year,12))
   ' The yearly range is the same for every fee; only the freeName condition changes, so fees
   ' sharing a name are summed together.
   p("汇总")= Datatables("YF_ChargeDetails").Compute("sum(xiaoji)","addDate >= #"& Date12 &" # and addDate <= #"&Date13 &"# and freeName = '"&r("freeName")&"'")
   
   
   Next
   
   
      With Btmm
    	.Cols("汇总").GrandTotal=True
    	
    	.GrandTotal=True
    	End with
    
Dim chart As WinForm.Chart
	chart=e.Form.Controls("Chart1")
	chart.AxisX.ClearValueLabel() 
	chart.AxisY.ClearValueLabel()
		chart.SeriesList.Clear()
	chart.VisualEffect = True
	chart.ChartType=ChartTypeEnum.Doughnut
' One series per fee row, each with a single point, gives one doughnut slice per fee. The 租金 slice
' is pulled out by 20 to stand apart.
For Each row As Row In Btmm.Rows
Dim Cseries As WinForm.ChartSeries = Chart.SeriesList.Add
	
	Cseries.Length = 1
	Cseries.Text = Row("费用项目")&"("&row("汇总")&")"

	Cseries.Y(0) = Row("汇总")
  	If Row("费用项目") = "租金" Then
		Cseries.Offset =20
  	End If
  	Cseries.DataLabelText=row("费用项目")&":"&row("汇总")
  	
  	Next
End Sub
Public  Sub ANBoLQ8DpdhYsRTV7(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("sxTree")
btn.PerformClick()
End Sub
''' <summary>
''' Closes for normal users, so only other user types keep this form open.
''' </summary>
Public  Sub ADvfslSkehMwOtUy0(ByVal e As Foxtable.ControlEventArgs)
If User.Type=UserTypeEnum.normal Then
e.Form.Close
End if
End Sub
Public  Sub AOJy8LIKKNpscxroT(ByVal e As Foxtable.ControlEventArgs)
Vars.Var("wh")=4
Vars.Var("btnON")="btn_t基础设置_4"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
btn.PerformClick
Functions.Execute("更新导航列表","基础设置")
Forms("房间管理").open()
End Sub
''' <summary>
''' The caption is copied first so the code run by 生成费用's click can tell which button started it, as
''' with the 收费并打印 check in the charge-save handler.
''' </summary>
Public  Sub AyI9lzt4rMg279av7(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("生成费用")
btn.Text=e.Sender.Text
btn.PerformClick
End Sub
Public  Sub ABlsY8ZivbrEIE1I8(ByVal e As Foxtable.ControlEventArgs)
Forms("费用统计").Open()
End Sub
Public  Sub AA4JNtvBHFR6tTYiJ(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("sxTree")
btn.PerformClick()
End Sub
Public  Sub AgcJgdL9z41XMyLLZ(ByVal e As Foxtable.ControlEventArgs)
e.Form.Close
End Sub
''' <summary>
''' The captions show counts over the whole YF_room table, while the filter combines the checked
''' rental radio with the room type. E.g. 已租 with type A gives "IsRent = 1 and roomType = 'A'". 全部
''' with type 全部 gives an empty filter, which shows all rooms.
''' </summary>
Public  Sub AhkmZdg2qUq6Y9mbO(ByVal e As Foxtable.ControlEventArgs)
e.Form.Controls("Rad_全部").Text="全部 ("&DataTables("YF_room").Compute("count(ID)")&")"
e.Form.Controls("Rad_已租").Text="已租 ("&DataTables("YF_room").Compute("count(ID)","IsRent = 1")&")"
e.Form.Controls("Rad_未租").Text="未租 ("&DataTables("YF_room").Compute("count(ID)","IsRent = 0")&")"
Dim Filter As String
If e.Form.Controls("Rad_已租").Checked Then
Filter = "IsRent = 1"
ElseIf e.Form.Controls("Rad_未租").Checked Then
Filter = "IsRent = 0"
Else
Filter = ""
End If
Dim cb As WinForm.ComboBox = e.Form.Controls("Comb_房型")
If cb.Value <> "全部" Then
' The and is added only when a rent condition is already there, so the type condition can stand
' alone.
If Filter <> "" Then Filter = Filter &" and "
Filter = Filter & "roomType = '"&cb.Value &"'"
End If
Tables(e.Form.Name & "_Table_房屋").Filter = Filter

End Sub
''' <summary>
''' Exits the project only after a Yes.
''' </summary>
Public  Sub AaJId0VZOoVcBat1h(ByVal e As Foxtable.ControlEventArgs)
 Dim TsMsg As DialogResult      
TsMsg = MessageBox.Show("您确定退出系统吗?","提示",  		 MessageBoxButtons.YesNo,MessageBoxIcon.Question)        
If TsMsg=DialogResult.Yes then    
	Syscmd.Project.Exit(True)
End If
End Sub
''' <summary>
''' Refunds the deposit after a Yes. The record mirrors the deposit receipt but takes a new bill
''' number from 自动排号, a negated amount and opType 支出. Sums over xiaoji therefore net the deposit to
''' zero; a 1000 deposit adds -1000 here.
''' </summary>
Public  Sub AJFP3pfFc7BUEPIEn(ByVal e As Foxtable.ControlEventArgs)
Dim a As DialogResult
        a=MessageBox.Show("您确定要退押金吗?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
           
        IF A=DialogResult.no THEN      
Exit Sub        
End If
Dim dt as Table=Tables("YF_ChargeDetails")
Dim topRow as Row=Tables(e.Form.Name & "_Table_Top").Current
Dim row as Row
Dim dr as DataRow=Datatables("YF_room").Find("ID = "&Vars.Var("roomID"))
Dim dr1 as DataRow=Datatables("YF_rent").Find("ID = "&Vars.Var("rentID"))
Dim dr2 as DataRow=Datatables("YF_roomFree").Find("roomID = "&Vars.Var("roomID") & "and freeName = '押金' ")
row=dt.AddNew
row("Serial")=Functions.Execute("自动排号" )
row("roomID")=dr("ID")
row("rentID")=dr1("ID")
row("freeType")=dr2("freeMode")
row("freeName")=dr2("freeName")
row("price")=dr2("freePrice")
row("xiaoji")=-dr2("freePrice")
row("payment")=topRow("payment")
row("ChargeType")="押金"
row("shuliang")=1
row("opType")="支出"
row("IsHouston")=1
row("addDate")=topRow("Paydate")
row("beizhu")="退还押金"
row("Startdate")=dr1("InDate")
row("Enddate")=dr1("outDate")
row("State")="正常"
row.Save


Dim btn As WinForm.Button
btn=e.Form.Controls("btn_sx")
 btn.PerformClick()
Vars.Var("Serial")=row("Serial")
End Sub
''' <summary>
''' Same navigation pattern as the other where handlers, targeting tab 1.
''' </summary>
Public  Sub AHOxXwxb8RdL66NpC(ByVal e As Foxtable.ControlEventArgs)
Vars.Var("wh")=1
Vars.Var("btnON")="btn_t收费打单_1"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
btn.PerformClick()
End Sub
''' <summary>
''' Fills the bill header's Serial from 自动排号.
''' </summary>
Public  Sub A8th2lbSvlUnAmJsy(ByVal e As Foxtable.ControlEventArgs)
Tables(e.Form.Name & "_Table_Top").Current("Serial")=Functions.Execute("自动排号")
End Sub
''' <summary>
''' Selects the tab given by Vars wh. It colours each control whose name starts with btn_t: the one
''' named in Vars btnON red, all others black, so at most one navigation button is highlighted.
''' </summary>
Public  Sub AQ3wHr7nXe5TbKz2M(ByVal e As Foxtable.ControlEventArgs)
Dim tab As WinForm.TabControl
tab=e.Form.Controls("TabControl1")
tab.SelectedIndex=Vars.Var("wh")
For Each c As WinForm.Control In e.Form.Controls
If c.Name.StartsWith("btn_t") Then
c.ForeColor=IIf(c.Name=Vars.Var("btnON"),Color.Red,Color.Black)
End If
Next
End Sub
Public  Sub AMakDhYrlvxyT1AiC(ByVal e As Foxtable.ControlEventArgs)
' Prints the bill list with the title held in Vars formTitle.
Functions.Execute("PrintTable",Tables(e.Form.Name & "_Table_流水表"),Vars.Var("formTitle"))
End Sub
Public  Sub AiBhOrrF6LgV3EUYz(ByVal e As Foxtable.FormEventArgs)
Functions.Execute("设置表格样式","YF_floor")
End Sub
''' <summary>
''' Opens the room editor only if a room is current.
''' </summary>
Public  Sub AtI5GL7kQDvM8TpJC(ByVal e As Foxtable.ControlEventArgs)
Dim dtb As Table=Tables(e.Form.Name & "_Table_房屋")
If dtb.Current IsNot Nothing Then
Forms("编辑房间").Open()
Else
MessageBox.Show("请选择要修改的房间")
End if

dtb = Nothing
End Sub
''' <summary>
''' Copies the floor picked in 楼层名称 to the current room's floorID, then saves rooms and fees
''' together. If nothing is picked, the floor stays unchanged.
''' </summary>
Public  Sub AvC49Tv8AAf68loVT(ByVal e As Foxtable.ControlEventArgs)
Dim cb As WinForm.ComboBox = e.Form.Controls("楼层名称")
Dim dr As DataRow = cb.SelectedItem
If dr IsNot Nothing Then
Tables("YF_room").Current("floorID") = dr("ID")
End If


Datatables("YF_room").Save
Datatables("YF_roomFree").Save
MessageBox.Show("保存成功!","提示")


End Sub
''' <summary>
''' Creates a lease for the room selected in TreeView1. The node's Name is the room ID, set when the
''' tree is built, and is reused for the fee and room updates.
''' </summary>
Public  Sub AooWn7fJUtjADC2k8(ByVal e As Foxtable.ControlEventArgs)
If e.Form.Controls("rent_custName").Value="" Then
MessageBox.Show("租户名称不可以为空")
elseIf e.Form.Controls("rent_InDate").Value=nothing or e.Form.Controls("rent_outDate").Value=Nothing then
MessageBox.Show("合同租期不可以为空")
Else
Dim dbb As Table= Tables("YF_rent")
Dim row As Row=dbb.AddNew
Dim tv As WinForm.TreeView
Tv=e.Form.Controls("TreeView1")
row("roomID")= Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name
row("custName")=e.Form.Controls("rent_custName").Value
row("Tell")=e.Form.Controls("rent_Tell").Value
row("IDNumber")=e.Form.Controls("rent_IDNumber").Value
row("rentState")="在租"
row("yaNo")=e.Form.Controls("rent_押").Value
row("fuNo")=e.Form.Controls("rent_付").Value
row("InDate")=e.Form.Controls("rent_InDate").Value
row("outDate")=e.Form.Controls("rent_outDate").Value
' The lease, fee prices and room flag are saved in three separate steps, in this order, and each
' Save commits on its own.
dbb.DataTable.Save

 
Dim db As DataTable = DataTables("YF_roomFree")
' Writes the entered rent and deposit amounts into the room's 租金 and 押金 fee rows, which the fee
' generation and deposit handlers read.
db.ReplaceFor("freePrice",e.Form.Controls("rent_租金金额").Value,"roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" And freeName = '租金'")
db.ReplaceFor("freePrice",e.Form.Controls("rent_押金金额").Value,"roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" And freeName = '押金'")
db.Save

Dim da As DataTable = DataTables("YF_room")
da.ReplaceFor("IsRent",TRUE,"ID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name)        
da.Save


' Button states switch to the rented pattern, matching what the tree handler sets for a room with
' IsRent.
e.Form.Controls("合同新建").Enabled=False
e.Form.Controls("合同续租").Enabled=TRUE
e.Form.Controls("合同退房").Enabled=TRUE
 
MessageBox.Show("客户入住成功!")
end if


End Sub
''' <summary>
''' Saves the ticked charge lines as one bill. All ticked lines are checked for a zero subtotal
''' first, so either every line is written or none is.
''' </summary>
Public  Sub AS7KfwMvgVxWADHin(ByVal e As Foxtable.ControlEventArgs)
Dim dt1 as Foxtable.Table=Tables("YF_ChargeDetails")
Dim dt2 as Foxtable.DataTable= DataTables(e.Form.Name & "_ChTable")
Dim dr as DataRow
dr=dt2.Find("select = 1","",0)
If dr is nothing then
MessageBox.Show("未勾选任何费用!")
Exit sub
end if
For each r As DataRow In dt2.Select("select = 1")
	If r("xiaoji") = 0 Then
		MessageBox.Show(r("freeName")&"的费用为零!")
		Return
	end if
Next
' All lines share the bill number in 流水号. The voucher word decides the sign: 收 keeps the amount
' and records 收入, anything else negates it and records 支出. For example, a 300 line under a non-收
' voucher is saved as -300.
For each r As DataRow In dt2.Select("select = 1")
Dim row As Row = dt1.AddNew()
row("Serial")=e.Form.Controls("流水号").Value
row("roomID")=r("roomID")
row("rentID")=r("rentID")
row("freeType")=r("freeType")
row("freeName")=r("freeName")
row("ChargeType")="房租"
row("price")=r("Price")
row("shuliang")=r("shuliang")
row("xiaoji")=r("xiaoji")*iif(e.Form.Controls("free_凭证字").Value="收",1,-1)
row("payment")=e.Form.Controls("付款方式").Value
row("opType")=iif(e.Form.Controls("free_凭证字").Value="收","收入","支出")
row("IsHouston")=1
row("addDate")=e.Form.Controls("收费日期").Value

row("beizhu")=r("beizhu")
row("Startdate")=r("Startdate")
row("Enddate")=r("Enddate")
row("State")="正常"
row.Save

Next
' Vars Serial is set before printing and refreshing, so code run by either sees this bill's
' number.
Vars.Var("Serial")=e.Form.Controls("流水号").Value

MessageBox.Show("收费成功!","提示",MessageBoxButtons.OK,MessageBoxIcon.Information)
If e.Sender.Text="收费并打印" Then
 Functions.Execute("PrintTicket")  

End if
Dim btn As WinForm.Button
btn=e.Form.Controls("free_刷新")
 btn.PerformClick()
 
End Sub
''' <summary>
''' On load, lists only tenants whose lease is 在租.
''' </summary>
Public  Sub AYGVIwyKxUdiNvbnc(ByVal e As Foxtable.FormEventArgs)
Dim tb As Table = Tables(e.Form.Name & "_Table1")
 Functions.Execute("设置表格样式",tb.Name) 
tb.Filter="rentState = '在租'"
End Sub
Public  Sub A8KhCetp1WiTpYqWv(ByVal e As Foxtable.ControlEventArgs)
Tables("YF_floor").AddNew
End Sub
Public  Sub AosbfVA5p0BMIYVAT(ByVal e As Foxtable.ControlEventArgs)
 Functions.Execute("PrintYaJin")
End Sub
''' <summary>
''' Opens the fixed web address with the system's default handler.
''' </summary>
Public  Sub AACf19AGmfD2z8qDP(ByVal e As Foxtable.ControlEventArgs)
Dim p As New Process 
p.File="http://www.vendor.example"
p.Start
End Sub
Public  Sub Axltgu9swWytDV864(ByVal e As Foxtable.ControlEventArgs)
Vars.Var("wh")=4
Vars.Var("btnON")="btn_t基础设置_4"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
btn.PerformClick
 Functions.Execute("更新导航列表","基础设置")
End Sub
''' <summary>
''' Adds a meter reading row prefilled from the current charge line: room, fee, lease and period.
''' The reading date is today.
''' </summary>
Public  Sub AtTvTWvVGmFSqVXbP(ByVal e As Foxtable.ControlEventArgs)
Dim tbs As Table=Tables("YF_yibiao")
Dim row1 as Row=Tables("工作主窗口_ChTable").Current
Dim row as Row=tbs.AddNew
row("roomID")=row1("roomID")
row("freeID")=row1("freeID")
row("rentID")=row1("rentID")
row("starDate")=row1("Startdate")
row("endDate")=row1("Enddate")
row("addDate")=Date.Today

End Sub
''' <summary>
''' Adds a room and gives it one fee row for each enabled fee template in YF_setFree, copying price,
''' unit, mode, precision, cycle and use flag. The rows are added here, not saved.
''' </summary>
Public  Sub AXeGeRDEyGVotKin7(ByVal e As Foxtable.ControlEventArgs)
Dim row as Row
Dim row1 As Row = Tables("YF_room").AddNew
' AddNew can yield Nothing, in which case no fee rows are created.
If row1 Is Nothing Then Exit Sub
Dim dtb As List(Of DataRow)= DataTables("YF_setFree").Select("IsOK = 1")
For Each r As DataRow In dtb
row = Tables("YF_roomFree").AddNew
row("freeID") = r("ID")
row("roomID") = row1("ID")
row("freeName") = r("freeName")
row("freePrice") = r("freePrice")
row("freeUnit") = r("freeUnit")
row("freeMode") = r("freeMode")
row("precision") = r("precision")
row("chargeCycle") = r("chargeCycle")
row("isUsing") = r("isUsing")
Next

End Sub
''' <summary>
''' Display only: appends ㎡ to the shown text.
''' </summary>
Public  Sub AayVlxIu3zkb6pyKa(ByVal e As Foxtable.FormattingEventArgs)
e.Text=e.Value &" ㎡"
End Sub
Public  Sub AQHFxGjLiOn2zi6OV(ByVal e As Foxtable.ControlEventArgs)
DataTables("YF_floor").Save

MessageBox.Show("保存成功!")
End Sub
Public  Sub AZsjCAjDiVgRUSquG(ByVal e As Foxtable.ControlEventArgs)
e.Form.Close
End Sub
''' <summary>
''' On load, styles both grids and then refreshes them through btn_刷新.
''' </summary>
Public  Sub AS5UYGAQWNr925p1Z(ByVal e As Foxtable.FormEventArgs)
Dim tb As Table = Tables(e.Form.Name & "_Table_房屋")
 Functions.Execute("设置表格样式",tb.Name) 

Dim tb1 As Table = Tables(e.Form.Name & "_Table1")
 Functions.Execute("设置表格样式",tb1.Name) 

Dim btn As WinForm.Button
btn=e.Form.Controls("btn_刷新")
 btn.PerformClick()
End Sub
Public  Sub AcwF3tyuvOnhGXWke(ByVal e As Foxtable.FormEventArgs)
e.Form.Controls("楼层名称").Value=DataTables("YF_floor").Find("ID = "&Tables("YF_room").Current("floorID"))("floorName")
End Sub
''' <summary>
''' On close, unsaved room and fee edits are discarded; only what the save buttons stored remains.
''' </summary>
Public  Sub A1csFInl4rjdSTtGh(ByVal e As Foxtable.FormEventArgs)
DataTables("YF_room").RejectChanges
DataTables("YF_roomFree").RejectChanges
End Sub
''' <summary>
''' Previous-room counterpart of the next-room handler, with the same floorID requirement.
''' </summary>
Public  Sub ATETuIPuXNRvpo7p3(ByVal e As Foxtable.ControlEventArgs)
With Tables("YF_room")
.Position -= 1
End With
e.Form.Controls("楼层名称").Value=Datatables("YF_floor").Find("ID = "&Tables("YF_room").Current("floorID"))("floorName")
End Sub
Public  Sub AgexXYLt5srYEvM5F(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("sxTree")
btn.PerformClick()
End Sub
Public  Sub AW6ODqE6CMlUDamD6(ByVal e As Foxtable.ControlEventArgs)
Dim dr As WinForm.DropDownBox
dr=e.Form.Controls("业务选择")
dr.DropFormName="选择住户"
dr.OpenDropDown
End Sub
Public  Sub Aa3APct5jMZuflpNT(ByVal e As Foxtable.ControlEventArgs)
Dim dr As WinForm.DropDownBox
dr=e.Form.Controls("业务选择")
dr.DropFormName="选择住户"
dr.OpenDropDown
End Sub
Public  Sub AqajAqcn5g1CaFCaa(ByVal e As Foxtable.ControlEventArgs)
DataTables("YF_room").Save
DataTables("YF_roomFree").Save
End Sub
''' <summary>
''' On load, the printer list is built as "|a|b" and trimmed to "a|b"; with no printers the list is
''' left alone. Each YF_billSetting row is then pushed to the form: Landscape picks one of two radio
''' buttons and opToprint sets a check box. Any other item is written to the control it names, so
''' that control must exist on the form.
''' </summary>
Public  Sub A2oi8jD2F8KZsA4BV(ByVal e As Foxtable.FormEventArgs)
Dim strList As String = ""
Dim cb As WinForm.ComboBox = e.Form.Controls("PrinterName")
For each PName As String In InstalledPrinters
strList = strList & "|" & PName
Next
If strList.Trim("|") > "" Then 
cb.ComboList = strList.Trim("|")
cb.SelectedIndex = 0
End if
Dim dt As DataTable= DataTables("YF_billSetting")
For Each r As DataRow In dt.DataRows
If r("item") = "Landscape" Then
	If r("itemValue") Then e.Form.Controls("Landscape").Checked = True Else e.Form.Controls("Rad_纵向").Checked = True
Elseif r("item") = "opToprint" Then
	e.Form.Controls("opToprint").Checked = r("itemValue")
Else
	e.Form.Controls(r("item")).value = r("itemValue")
End If
Next
End Sub
''' <summary>
''' Saves one setting as soon as its control changes, keyed by the control's name.
''' </summary>
Public  Sub AaEktBVBc6CJXMhJe(ByVal e As Foxtable.ControlEventArgs)
Dim dt As  DataTable = DataTables("YF_billSetting")
dt.ReplaceFor("itemValue",e.Sender.Value,"item = '"&e.Sender.Name &"'")
dt.Save
End Sub
Public  Sub A7dUq5S5hFoB8Nx9x(ByVal e As Foxtable.ControlEventArgs)
Dim dt As  DataTable = DataTables("YF_billSetting")
dt.ReplaceFor("itemValue",e.Sender.Checked,"item = '"&e.Sender.Name &"'")
dt.Save
End Sub
''' <summary>
''' The paper presets set size and margins and lock width and height; A4 at 210 by 297 indicates
''' millimetres. 自定义 only unlocks width and height and keeps the current numbers.
''' </summary>
Public  Sub A3ZfyjcI3TVcnpioQ(ByVal e As Foxtable.ControlEventArgs)
Dim Width As WinForm.NumericComboBox = e.Form.Controls("Width")
Dim Height As WinForm.NumericComboBox = e.Form.Controls("Height")
Dim LeftMargin As WinForm.NumericComboBox = e.Form.Controls("LeftMargin")
Dim RightMargin As WinForm.NumericComboBox = e.Form.Controls("RightMargin")
Dim TopMargin As WinForm.NumericComboBox = e.Form.Controls("TopMargin")
Dim BottomMargin As WinForm.NumericComboBox = e.Form.Controls("BottomMargin")
Select Case e.Sender.Value
 Case "三等份"
		Width.Value = 210
		Height.Value = 93
		LeftMargin.Value = 10
		RightMargin.Value = 10
		TopMargin.Value = 10
		BottomMargin.Value = 0
		Width.Enabled = FALSE
		Height.Enabled = FALSE
	Case "二等份"
		Width.Value = 210
		Height.Value = 140
		LeftMargin.Value = 10
		RightMargin.Value = 10
		TopMargin.Value = 10
		BottomMargin.Value = 10
		Width.Enabled = FALSE
		Height.Enabled = FALSE
	Case "A4"
		Width.Value = 210
		Height.Value = 297
		LeftMargin.Value = 10
		RightMargin.Value = 10
		TopMargin.Value = 10
		BottomMargin.Value = 10
		Width.Enabled = FALSE
		Height.Enabled = FALSE
	Case "自定义"
		Width.Enabled = TRUE
		Height.Enabled = TRUE
End Select


End Sub
''' <summary>
''' Deletes the current floor after confirmation. All rooms on that floor are passed to 删除应收 first,
''' then the floor row is deleted and saved.
''' </summary>
Public  Sub A7UOscqJMoitFW5JU(ByVal e As Foxtable.ControlEventArgs)
Dim a As DialogResult
Dim tb As Table = Tables("YF_floor")
If tb.Current IsNot Nothing Then
	a=MessageBox.Show("确认要删除该条数据吗?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
	IF A=DialogResult.YES THEN
		dim drs as new list(Of DataRow)
		drs=DataTables("YF_room").Select("floorID = "&tb.Current("ID"))
		Functions.Execute("删除应收",drs)
		tb.Current.Delete
		tb.DataTable.Save
	End if
	else
		MessageBox.Show("请选择要删除的数据!","提示")
	end if

tb = Nothing
End Sub
Public  Sub ASUewYwRgIrPZGRvy(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_刷新")
 btn.PerformClick()
End Sub
Public  Sub AWTIqH9lIYGu6DFWV(ByVal e As Foxtable.ControlEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("生成费用")
btn.Text=e.Sender.Text
btn.PerformClick
End Sub
Public  Sub AMqx6VYCuXlw77wGB(ByVal e As Foxtable.ControlEventArgs)
Dim tb As Table = Tables(e.Form.Name & "_Table1")
Dim txt As WinForm.TextBox = e.Form.Controls("TextBox1")

' The placeholder text counts as empty, so only the 在租 filter is applied.
If txt.Text = "" Or txt.Text = "姓名/电话查找" Then
	tb.Filter = "rentState = '在租'"
Else
  	' Quotes are doubled as in the history filter and the text is wrapped in % for a contains
  	' match on name or phone. The 在租 condition always applies.
  	Dim str As String = "'%"&txt.Text.Replace("'","''")&"%'"
	  tb.Filter = "rentState = '在租' and (custName Like "&str &"or Tell Like "&str &")"
End If
End Sub
''' <summary>
''' On entering, the prompt text is cleared so typing starts empty, while real text is selected for
''' overwrite. The leave handler puts the prompt back when the box is empty.
''' </summary>
Public  Sub AGcd8RDxChmlUalUF(ByVal e As Foxtable.ControlEventArgs)
If e.Sender.Text = "姓名/电话查找" Then
	e.Sender.Text = ""
Else
	e.Sender.SelectAll
End If
End Sub
Public  Sub AgtM70OlwpZTgvYpc(ByVal e As Foxtable.ControlEventArgs)
If e.Sender.Text = "" Then
	e.Sender.Text = "姓名/电话查找"
End If
End Sub
''' <summary>
''' Ends the active lease of the selected room. Its 在租 row becomes 退租, the room's IsRent is cleared
''' and the lease fields are emptied. An 在租 lease must exist for the room, or the row lookup yields
''' Nothing.
''' </summary>
Public  Sub AiCzGjd70py24DjUU(ByVal e As Foxtable.ControlEventArgs)
Dim a As DialogResult
a=MessageBox.Show("确认改租户退租?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
If a=DialogResult.No Then
	exit sub
End if
Dim tv As WinForm.TreeView
Tv =e.Form.Controls("TreeView1")
Dim tab As Table = Tables("YF_rent")
Dim row As DataRow = tab.DataTable.Find("roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" and "&    				"rentState = '在租'")
 row("rentState")="退租"  

       
tab.DataTable.Save  
Dim db As DataTable = DataTables("YF_room")
db.ReplaceFor("IsRent",FALSE,"ID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name)        
db.Save 
e.Form.Controls("rent_custName").Value=Nothing
e.Form.Controls("rent_IDNumber").Value=Nothing
e.Form.Controls("rent_Tell").Value=Nothing
e.Form.Controls("rent_InDate").Value=Nothing
e.Form.Controls("rent_outDate").Value=Nothing
MessageBox.Show("客户退房成功!")


End Sub
Public  Sub Abo7FL9VdyrkkcYrz(ByVal e As Foxtable.ControlEventArgs)
Dim p As New Process 
p.File="http://www.vendor.example"
p.Start
End Sub
''' <summary>
''' Only level-1 nodes, the rooms under each floor, load data; floor nodes are ignored.
''' </summary>
Public  Sub AS2FjtGTXv5L9p94K(ByVal e As Foxtable.TreeViewEventArgs)
If e.Node.Level<>1 Then
Exit Sub
End if
e.Form.Controls("rent_出租单元").ReadOnly=BooleanEnum.True
e.Form.Controls("rent_房屋面积").ReadOnly=BooleanEnum.True
e.Form.Controls("rent_房型").ReadOnly=BooleanEnum.True
Dim db4 As Table  = Tables("YF_room")
Dim  db As DataRow= db4.DataTable.Find("ID = "&Ctype(e.Node,CustomTreeNodeProperty).Name)
' Moves YF_room to the selected room so fields bound to the room show it.
db4.Position=db4.FindRow(db)
Dim   dbr As DataRow = DataTables("YF_roomFree").Find("roomID = "&Ctype(e.Node,CustomTreeNodeProperty).Name &"and freeName = '租金'")
If dbr IsNot Nothing Then
e.Form.Controls("rent_租金金额").Value=dbr("freePrice")
End If
Dim   dbc As DataRow = DataTables("YF_roomFree").Find("roomID = "&Ctype(e.Node,CustomTreeNodeProperty).Name &"and freeName = '押金'")
If dbc IsNot Nothing Then
e.Form.Controls("rent_押金金额").Value=dbc("freePrice")
End If

' For a rented room, the 在租 lease is loaded into the fields and made current in YF_rent. Otherwise
' the fields are cleared and the dates default to today and one year later.
If db("IsRent") Then

e.Form.Controls("合同新建").Enabled=False
e.Form.Controls("合同续租").Enabled=TRUE
e.Form.Controls("合同退房").Enabled=TRUE

e.Form.Controls("rent_出租状态").ForeColor = Color.Red
Dim db1 As DataRow = Tables("YF_rent").DataTable.Find("roomID = "&Ctype(e.Node,CustomTreeNodeProperty).Name &" and rentState = '在租'")
                             
if db1 IsNot Nothing then                             
Dim db5 As Table  = Tables("YF_rent")
db5.Position=db5.FindRow(db1)
e.Form.Controls("rent_custName").Value=db1("custName") 
e.Form.Controls("rent_IDNumber").Value=db1("IDNumber")
e.Form.Controls("rent_Tell").Value=db1("Tell")        
e.Form.Controls("rent_InDate").Value=db1("InDate")    
e.Form.Controls("rent_outDate").Value=db1("outDate")  
e.Form.Controls("rent_押").Value=db1("yaNo")
e.Form.Controls("rent_付").Value=db1("fuNo")
End if
Else
e.Form.Controls("合同新建").Enabled=TRUE
e.Form.Controls("合同续租").Enabled=False
e.Form.Controls("合同退房").Enabled=False
e.Form.Controls("rent_出租状态").ForeColor = Color.Forestgreen
e.Form.Controls("rent_custName").Value=Nothing
e.Form.Controls("rent_IDNumber").Value=Nothing
e.Form.Controls("rent_Tell").Value=Nothing
e.Form.Controls("rent_InDate").Value=DATE.Today
e.Form.Controls("rent_outDate").Value=DATE.Today.AddYears(1)

End if
End Sub
''' <summary>
''' Shows 出租中 for a true value and 空置中 otherwise.
''' </summary>
Public  Sub AAQBYJD5GzY0THjq6(ByVal e As Foxtable.FormattingEventArgs)
e.Text = Iif(e.Value,"出租中","空置中")

End Sub
''' <summary>
''' Defines the bill list columns filled by the room bill handler. Rows sort newest date first, then
''' highest Serial, and heji gets a grand total.
''' </summary>
Public  Sub ArN4pJvBk0e7Q2rRt(ByVal e As Foxtable.FormEventArgs)
Dim bd As New DataTableBuilder ("gt")
With bd
                    .AddDef("Serial",GetType(String),"","账单流水号")
                    .AddDef("roomID",GetType(Integer))
    
     		.AddDef("rentID",GetType(integer))

    		.AddDef("addDate",GetType(Date),"","收费日期")
				 	.AddDef("ChargeType",GetType(String),"","费用类型")

    		.AddDef("opType",GetType(String),"","记账类型")
    
				   .AddDef("heji",GetType(Double),"","合计金额")
    		.AddDef("payment",GetType(String),"","收款方式")
    				
    		.AddDef("IsHouston",GetType(Boolean),"","是否入账")
    
				    .AddDef("isCheckout",GetType(Boolean),"","是否结账")
    
				    .AddDef("State",GetType(String),"","状态")
    		.AddDef("print",GetType(String),"","补打单据")
    
    
    
    
    End With 
    
    	Dim Tb As Table=Tables(e.Form.Name & "_Table_流水表")
    
    Tb.DataSource=bd.BuildDataSource
  Tb.Sort="addDate DESC,Serial DESC"
    
    
    		Tb.SetColVisibleWidth("Serial|100|addDate|100|ChargeType|100|opType|100|payment|100|heji|120|State|100|IsHouston|80|print|100")
    			Tb.AllowEdit=TRUE
    			  	functions.Execute("设置表格样式",tb.Name ) 
    	Tb.Cols("payment").ComboList="现金|微信|支付宝|转账"
   
    Tb.Cols("addDate").UsetBuildInEditor=True
    		
    		' The State choices mark a bill as normal, void or bad debt.
    		Tb.Cols("State").ComboList="正常|作废|坏账"
    	Tb.Cols("heji").GrandTotal=True
    	tb.GrandTotal=True
    	
   
    Functions.Execute("设置表格样式",e.Form.Name &"_freeTable")
End Sub
Public  Sub AJ14Vslb5zaMAFUIO(ByVal e As Foxtable.FormEventArgs)
Dim btn As WinForm.Button
btn=e.Form.Controls("btn_账单查询")
 btn.PerformClick()
End Sub
Public  Sub A6my28BwrcAKX4w2Z(ByVal e As Foxtable.FormEventArgs)
End Sub
Public  Sub AvnlSU2U9vzgGGgJy(ByVal e As Foxtable.FormattingEventArgs)
e.Text=e.Value &"  元"
End Sub
Public  Sub AD2h9wGDNJZb8uPqT(ByVal e As Foxtable.ControlEventArgs)
Dim txt As WinForm.DropDownBox = e.Form.Controls("Drop_客户信息")
	txt.DropFormName = "客户信息"
	txt.OpenDropDown
End Sub
Public  Sub ARYTlVvYK9jqwbWFE(ByVal e As Foxtable.ControlEventArgs)
 Vars.Var("wh")=3
Vars.Var("btnON")="btn_t报表统计_3"
Dim btn As WinForm.Button
btn=e.Form.Controls("where")
   btn.PerformClick()
 Functions.Execute("更新导航列表","报表统计")
End Sub
''' <summary>
''' Renews by overwriting the existing 在租 lease row in place with the form values, so no new lease
''' row is created and its state stays 在租. Fee prices are then updated as for a new lease.
''' </summary>
Public  Sub APv3fnHgSAGv2imwq(ByVal e As Foxtable.ControlEventArgs)
Dim a As DialogResult
a=MessageBox.Show("确认改租户续租?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
If a=DialogResult.No Then
	exit sub
End if
Dim tv As WinForm.TreeView
Tv =e.Form.Controls("TreeView1")
Dim tab As Table = Tables("YF_rent")
Dim row As DataRow = tab.DataTable.Find("roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" and "&    				"rentState = '在租'")
row("roomID")= Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name
row("custName")=e.Form.Controls("rent_custName").Value
row("Tell")=e.Form.Controls("rent_Tell").Value
row("IDNumber")=e.Form.Controls("rent_IDNumber").Value
row("InDate")=e.Form.Controls("rent_InDate").Value
row("outDate")=e.Form.Controls("rent_outDate").Value
row("yaNo")=e.Form.Controls("rent_押").Value
row("fuNo")=e.Form.Controls("rent_付").Value
tab.DataTable.Save

 Dim db As DataTable = DataTables("YF_roomFree")
db.ReplaceFor("freePrice",e.Form.Controls("rent_租金金额").Value,"roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" And freeName = '租金'")
db.ReplaceFor("freePrice",e.Form.Controls("rent_押金金额").Value,"roomID = "&Ctype(tv.SelectedNode,CustomTreeNodeProperty).Name &" And freeName = '押金'")
db.Save

MessageBox.Show("客户续住成功!")
End Sub
Public  Sub AJ5c2zXlQ7ogpXCan(ByVal e As Foxtable.ControlEventArgs)
DataTables("YF_setFree").RejectChanges
e.Form.Close
End Sub
Public  Sub Af4X83Ej5urMcVHne(ByVal e As Foxtable.ControlEventArgs)
If e.Form.Controls("btn_当前住户").Value<>"选择住户" Then
Forms("押金管理").Open()
Else

MessageBox.Show("请先选择住户 !")

End if
End Sub
Public  Sub ACGHbnY9gaFx5Ohjm(ByVal e As Foxtable.ControlEventArgs)
e.Form.Close
End Sub
Public  Sub AVZ7Xq2EM3EnfE1Ts(ByVal e As Foxtable.ControlEventArgs)
Dim tab As WinForm.TabControl
tab=e.Form.Controls("TabControl1")
tab.SelectedIndex=0

e.Form.Controls("Nav_Panel").Visible=True
End Sub
''' <summary>
''' Inverse of the settings loader: every YF_billSetting row takes its value from the control it
''' names, and all rows are saved together.
''' </summary>
Public  Sub AIFtTDUhkUswoBzaM(ByVal e As Foxtable.ControlEventArgs)
Dim dt As  DataTable = DataTables("YF_billSetting")
For Each r As DataRow In dt.DataRows
If r("item") = "Landscape" Then
	If e.Form.Controls("Landscape").Checked Then r("itemValue") = True Else r("itemValue") = FALSE
Elseif r("item") = "opToprint" Then
	r("itemValue") = e.Form.Controls("opToprint").Checked
Else
	r("itemValue") =  e.Form.Controls(r("item")).value
End If
Next
DataTables("YF_billSetting").Save
MessageBox.Show("保存成功!","提示")
End Sub
''' <summary>
''' Maximizes the form and fills the detail report with charges joined to their room and lease for
''' the year chosen on 工作主窗口.
''' </summary>
Public  Sub AqsZHDLp6HScnipuP(ByVal e As Foxtable.FormEventArgs)
e.Form.BaseForm.WindowState=FormWindowState.Maximized
Dim cnName As String = Connections(0).Name
Dim jtb As New SQLJoinTableBuilder("查询表1","YF_ChargeDetails")
jtb.ConnectionName = cnName
jtb.AddTable("YF_ChargeDetails","roomID","YF_room","ID") 'INNER JOIN,其他可用JoinModeEnum.LeftJoin
jtb.AddTable("YF_ChargeDetails","rentID","YF_rent","ID")
jtb.AddCols("roomName as 房间名称","roomType as 房间类型","custName as 客户名称","Tell as 电话","{YF_ChargeDetails}.addDate as 收费日期","Serial as 流水号","Startdate as 开始日期","Enddate as 结束日期","freeType as 费用类型","ChargeType as 收费类型","payment as 收款方式","freeName as 费用名称","price as 费用单价","shuliang as 数量周期","xiaoji as 费用小计","State as 费用状态","beizhu as 备注")
Dim tb As Table = Tables(e.Form.Name & "_Table1")
Dim Year As String =Forms("工作主窗口").Controls("TJ_年份").Value

Dim a As Integer
a=Year.Split(" ")(0)
Dim date12 As Date=New Date(a,1,1)
Dim date13 As Date=New Date(a,12,Date.DaysInMonth(a,12))
' Date literals differ by backend: SourceType 1 uses #date#, and SourceType 2 (SQL Server) uses
' quoted text. Any other type sets no filter, so every year is returned.
If Connections(cnName).SourceType = 1 Then
	jtb.Filter = "YF_ChargeDetails.addDate >= #"&DATE12 &"# and YF_ChargeDetails.addDate <= #"&date13 &"#"
ElseIf Connections(cnName).SourceType = 2 Then 'SQL Server
	jtb.Filter = "YF_ChargeDetails.addDate >= '"&DATE12 &"' and YF_ChargeDetails.addDate <= '"&date13 &"'"
End If 
tb.Fill(jtb.BuildSql, cnName, TRUE)   
Functions.Execute("设置表格样式",tb.Name )
tb.AutoSizeCols(10)
tb = Nothing
End Sub
''' <summary>
''' Dispatches on the menu item name; unknown names do nothing.
''' </summary>
Public  Sub A8dhJ8THDuJDe12jp(ByVal e As Foxtable.StripItemEventArgs)
Select Case e.StripItem.Name
Case "智能统计"
	'设置智能统计开关状态
	Tables(e.Form.Name & "_Table1").SetSubtotalMode(TRUE)
Case "高级筛选"
	Syscmd.Filter.Advanced
Case "列设置"  
 	Syscmd.Column.UnHide
Case "导出报表"
	Syscmd.Project.ExportToExcel
End Select      
End Sub
''' <summary>
''' Rebuilds the room tree. Each floor becomes a top node keyed by its ID, and each room a child
''' keyed by its room ID, which later handlers read back as the node Name.
''' </summary>
Public  Sub ACM1YA4TqZ98nQmzl(ByVal e As Foxtable.ControlEventArgs)
	Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
	Dim tn As WinForm.TreeNode
tv.Nodes.Clear()
	Dim str As String
	' With neither radio checked, str stays Nothing and concatenates as empty, so all rooms are
	' listed.
	If e.Form.Controls("tree未租").Checked Then
		str = " and IsRent = 0"
	ElseIf e.Form.Controls("tree已租").Checked Then
 		str = " and IsRent = 1"
	End If
	tv.StopRedraw()
	For Each r As DataRow In DataTables("YF_floor").Select("")
		tn = tv.Nodes.Add(r("ID"),r("floorName"),"MarkCell16.ico")
		for each r2 As DataRow In DataTables("YF_room").Select("floorID = "&r("ID")&str)
			tn.Nodes.Add(r2("ID"),r2("roomName"),"Home.ico")
		Next
		' Floors left with no matching rooms are removed, so every remaining top node has a child
		' and the selection below finds one.
		If tn.Nodes.Count = 0 Then tn.Delete()
	Next
	If tv.Nodes.Count > 0 Then
  	tv.ExpandAll()
		tv.SelectedNode = tv.Nodes(0).Nodes(0)
	End If
	tv.ResumeRedraw()
End Sub
End Module
