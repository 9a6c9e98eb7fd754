' Handles grid events for a charge ledger: clicking a column prints, toggles the IsHouston flag
' after a yes/no prompt, or shows a notice. PrepareEdit blocks direct editing of five columns, so
' IsHouston only changes here through the confirmed toggle. Changes to four columns are copied to
' the matching detail rows.
Option Compare Text
Imports Foxtable
Imports Foxtable.Util
Imports System.Windows.Forms
Imports 优服管家简易版.Public
Partial Public Module UserCode
Public Sub Click(ByVal e As RowColEventArgs)
	Dim result As DialogResult
	Dim message As String
	Select Case e.Col.Name
		Case "print"
			' Serial is stored in Vars before either print function is called.
			Vars("Serial") = e.Row!Serial
			If e.Row!ChargeType = "房租" Then
				Functions.Execute("PrintTicket",True)
			Else
				Functions.Execute("PrintYaJin")
			End If
			
		Case "IsHouston"
			' Locked rows exit before any prompt, so their flag cannot be toggled.
			If e.Row.Locked Then
				Exit Sub
			End If
			If e.Row("IsHouston") Then
				message = "确认取消该费用进账吗?"
			Else
				message = "确认进账该费用吗?"
			End If
			
			result = MessageBox.Show(message,"提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)
			If result = DialogResult.Yes Then
				e.Row("IsHouston") = Not e.Row("IsHouston")
			End If
			
		Case "isCheckout"
			MessageBox.Show("请到账单审核处进行结账")
			
	End Select
End Sub
Public Sub PrepareEdit(ByVal e As RowColEventArgs)
	Select Case e.Col.Name
		Case "Serial","print","heji","ChargeType","IsHouston"
			e.Cancel = True
	End Select
End Sub
Public Sub DataColChanged(ByVal e As DataColEventArgs)
	'更新子表数据
	Select Case e.DataCol.Name
		Case "IsHouston","addDate","State","payment"
			' Each YF_ChargeDetails row with this Serial gets the same-named column set to the new
			' value.
			DataTables("YF_ChargeDetails").ReplaceFor(e.DataCol.Name,e.NewValue,"Serial = '" & e.DataRow("Serial") & "'")
    End Select
End Sub
End Module
