' Handles grid events for room data: it locks four status columns outside the YF_room table,
' refuses new rows past 100, appends a square-metre unit to area cells and opens the room edit
' form on double-click. Option Compare Text makes the name matches below case-insensitive.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        ' In YF_room the status flags stay editable, so the column lock is skipped.
        If e.Table.Name = "YF_room" Then
            Return
        End If
        Select Case e.Col.Name
            Case "IsRent", "isArrears", "isOverdue", "isHouston"
                ' Cancelling the prepare-edit event stops the cell from entering edit mode.
                e.Cancel = True
        End Select
    End Sub


    Public Sub BeforeAddDataRow(ByVal e As Foxtable.DataRowEventArgs)
        ' The count excludes the row being added, so the 101st room is refused.
        If e.DataTable.DataRows.Count >= 100 Then
            e.Cancel = True
            MessageBox.Show("房间数量不可以大于100!" & vbCrLf & "如果您需要管理更多房间,请联系客服,使用专业版!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        If e.Col.Name = "roomArea" Then
            ' Only the drawn text gets the unit; the cell's value is unchanged.
            e.Text = e.Text & " ㎡"
        End If
    End Sub


    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Forms("编辑房间").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub
End Module
