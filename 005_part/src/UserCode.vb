' Handles grid cell clicks: reading columns start editing, the select column marks one row, copies
' its values into the current row of 工作主窗口_ChTable and closes the form, and Ctrl-click on
' DeleteRow deletes the row.
Option Compare Text

Imports System.Windows.Forms
Imports Foxtable

Public Module UserCode

    Public Sub Click(ByVal e As Foxtable.RowColEventArgs)
        '单元格点击事件
        e.Row.DataRow.SetError("DeleteRow", "")

        ' Option Compare Text makes these column-name matches case-insensitive.
        Select Case e.Col.Name
            Case "dushu1", "dushu2"
                e.Table.StartEditing()

            Case "select"
                ' Clearing every row first leaves only the clicked row selected.
                For Each dr As Foxtable.Row In e.Table.Rows
                    dr("select") = False
                Next
                e.Row("select") = True
                e.Row.Save()

                Dim row1 As Foxtable.Row = Tables("工作主窗口_ChTable").Current
                row1("shuliang") = e.Row("yongliang")
                row1("Startdate") = e.Row("starDate")
                row1("Enddate") = e.Row("endDate")
                row1("beizhu") = "本次:" & e.Row("dushu2") & "  上次:" & e.Row("dushu1")

                e.Form.Close()

            Case "DeleteRow"
                If ModifierKey = Keys.Control Then
                    e.Row.Delete()
                Else
                    e.Row.DataRow.SetError("DeleteRow", "按住Ctrl键点击删除!")
                End If
        End Select

    End Sub

End Module
