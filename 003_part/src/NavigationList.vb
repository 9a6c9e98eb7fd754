' Rebuilds ListView2 on the main work window for the module named in Args(0). It clears the
' groups, rows and images and loads three 32x32 icons. It then adds one group for each groupName,
' and one item for each open YF_Navigation row of that module, ordered by grounpSort.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
	Public Function 更新导航列表(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
		Dim Nav As Foxtable.DataTable = DataTables("YF_Navigation")
		' Doubling single quotes keeps the name inside the filter's string literal, so A'B becomes
		' A''B.
		Dim module1 As String = Replace(CStr(Args(0)), "'", "''")
		Dim ListView2 As WinForm.ListView = Forms("工作主窗口").Controls("ListView2")
		ListView2.Groups.Clear()
		ListView2.Rows.Clear()
		ListView2.Images.Clear()
		ListView2.Images.LargeSize = New Size(32, 32)
		ListView2.Images.AddLargeImage("Refrence.ico", "Refrence.ico")
		ListView2.Images.AddLargeImage("ExcelReport32.ico", "ExcelReport32.ico")
		ListView2.Images.AddLargeImage("FromExcel32.ico", "FromExcel32.ico")
		For Each Key As String In Nav.GetValues("groupName","Module = '" & module1 & "' and IsOpen = 1", "")

			With ListView2.Groups.Add
				.Name = Key
				.Text = Key
			End With
		Next
		For Each r As Foxtable.DataRow In Nav.Select("Module = '" & module1 & "'" & " " & " and IsOpen = 1 ", "grounpSort")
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
End Module
