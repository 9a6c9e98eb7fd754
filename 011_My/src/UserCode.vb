' Opens the main window after switching on, for every loaded table, handlers that stamp new rows
' with the next ID and today's date and that cancel the context menu.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub AfterOpenProject()
        初始化表格事件()
        Forms("工作主窗口").Open()
        Functions.Execute("设置通知公告列表框")
    End Sub

    Public Sub 初始化表格事件()
        For Each dt As Foxtable.DataTable In DataTables
            dt.GlobalHandler.BeforeShowContextMenu = True
            dt.GlobalHandler.DataRowAdding = True
        Next
    End Sub

    Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)
        If e.DataTable.DataCols.Contains("ID") Then
            ' The new ID is one above the table's current maximum, so a largest ID of 41 gives 42.
            e.DataRow("ID") = e.DataTable.Compute("max(ID)") + 1

        End If
        If e.DataTable.DataCols.Contains("addDate") Then
            e.DataRow("addDate") = Date.Today


        End If
    End Sub
    Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        ' Cancelling here hides the context menu in every table enabled in the loop above.
        e.Cancel = True
    End Sub
End Module
