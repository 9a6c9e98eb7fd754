' Handles a double-click on a rental row by storing its room and rental IDs in Vars, showing a
' floor - room - customer label and floor - room title on the main window, then clicking its
' refresh button.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        e.Form.DropDownBox.CloseDropdown()
        Vars("roomID") = e.Row("roomID")
        Vars("rentID") = e.Row("ID")

        Dim Dts As Foxtable.WinForm.DropDownBox = Forms("工作主窗口").Controls("btn_当前住户")
        ' The room is found by the row's roomID and its floor by the room's floorID; each lookup
        ' assumes a matching row exists.
        Dim Dtp As Foxtable.DataRow = DataTables("YF_room").Find("ID = " & e.Row("roomID"), "", 0)
        Dim Dtf As Foxtable.DataRow = DataTables("YF_floor").Find("ID = " & Dtp("floorID"), "", 0)
        Dts.Value = Dtf("floorName") & " - " & Dtp("roomName") & " - " & e.Row("custName")
        Vars("formTitle") = Dtf("floorName") & " - " & Dtp("roomName")
        Dim btn As Foxtable.WinForm.Button = Forms("工作主窗口").Controls("free_刷新")
        btn.PerformClick()
    End Sub
End Module
