' Handles cell clicks: clicking the beizhu cell of a row whose freeType is 用量计费 opens the 业务选择
' drop-down box showing the 水电抄表 form.
Option Compare Text
Imports Foxtable
Public Module UserCode

    '表格事件写在这里
    Public Sub Click(e As Foxtable.RowColEventArgs)
        Select Case e.Col.Name

            Case "beizhu"
                If e.Row("freeType") = "用量计费" Then
                    Dim dropDownBox1 As Foxtable.WinForm.DropDownBox
                    dropDownBox1 = e.Form.Controls("业务选择")
                    ' The drop form is set before OpenDropDown, so the box opens with this form.
                    dropDownBox1.DropFormName = "水电抄表"
                    dropDownBox1.OpenDropDown()
                End If

        End Select
    End Sub

End Module
