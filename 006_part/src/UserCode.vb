' Handles a click on the IsOK cell of a fee row, linking the fee to rooms or unlinking it. Checked
' rows, once the user confirms, lose their YF_roomFree rows. Unchecked rows gain one YF_roomFree
' row per room, copying the fee's pricing fields. Either way IsOK is flipped and isUsing mirrored
' only after confirmation.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode
    Public Sub Click(e As Foxtable.RowColEventArgs)
        If e.Col.Name = "IsOK" Then
            If CBool(e.Row("IsOK")) = True Then
                Dim result1 As DialogResult
                result1 = MessageBox.Show("您确认取消该费用关联房间吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result1 = DialogResult.Yes Then
                    ' Removes every link row for this fee across all rooms; fee ID 5 gives the
                    ' filter "freeID = 5".
                    DataTables("YF_roomFree").DeleteFor("freeID = " & e.Row("ID"))
                    e.Row("IsOK") = Not (e.Row("IsOK"))
                    e.Row("isUsing") = e.Row("IsOK")
                End If
            Else
                Dim roomList As List(Of DataRow)
                roomList = DataTables("YF_room").Select("")
                Dim result1 As DialogResult
                result1 = MessageBox.Show("您确认将该费用关联房间吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result1 = DialogResult.Yes Then

                    For Each dr As DataRow In roomList


                        '新增记录
                        Dim r As Row = Tables("YF_roomFree").AddNew()

                        '给各列赋值
                        r("freeID") = e.Row("ID")
                        r("roomID") = dr("ID")
                        r("freeName") = e.Row("freeName")
                        r("freePrice") = e.Row("freePrice")
                        r("freeUnit") = e.Row("freeUnit")
                        r("freeMode") = e.Row("freeMode")
                        r("precision") = e.Row("precision")
                        r("chargeCycle") = e.Row("chargeCycle")
                        ' isUsing is copied before the flip below, so new link rows get the fee's
                        ' pre-click value.
                        r("isUsing") = e.Row("isUsing")

                    Next

                    ' Flipped only after the loop, so answering No leaves the fee row unchanged.
                    e.Row("IsOK") = Not (e.Row("IsOK"))
                    e.Row("isUsing") = e.Row("IsOK")

                End If
            End If
        End If

    End Sub
End Module
