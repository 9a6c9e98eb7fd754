' When the current row changes, the form's "_freeTable" table is filtered to rows with that
' Serial.
Option Compare Text
Imports Foxtable
Imports Foxtable.Util
Imports System.Windows.Forms
Imports 优服管家简易版.Public
Partial Public Module UserCode
Public Sub CurrentChanged(ByVal e As TableEventArgs)
	' With no current row, the previous filter stays in place.
	If Not e.Table.Current Is Nothing Then
		Tables(e.Form.Name & "_freeTable").Filter = "Serial = '" & e.Table.Current("Serial") & "'"
	End If
End Sub
End Module
