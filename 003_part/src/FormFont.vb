' Sets each control of the form in Args(0) to one shared 10-point font, skipping controls whose
' names start with an underscore or btn_.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
	Public Function 设置窗体字体(ByVal ParamArray Args As Object()) As Object '//本客户端方法禁止修改
        Dim frm As WinForm.Form = Args(0)
        Dim f As New System.Drawing.Font("微软雅黑", 10)

        For Each _ctrl As WinForm.Control In frm.Controls

			' 判断控件名字，如果是需要排除的控件，则不设置为指定字体。
			If _ctrl.Name.StartsWith("_") Or _ctrl.Name.StartsWith("btn_") Then
				Continue For
			End If
            _ctrl.Font = f
        Next
		Return Nothing
	End Function
End Module
