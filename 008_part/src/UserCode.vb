' Recomputes yongliang as dushu2 minus dushu1 when either reading changes.
Option Compare Text
Imports Foxtable

Public Module UserCode
	Public Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
		Select Case e.DataCol.Name
			Case "dushu1"
				' The incoming value comes from NewValue; for example, dushu2 50 with new dushu1
				' 30 gives 20.
				e.DataRow("yongliang") = e.DataRow("dushu2") - e.NewValue
			Case "dushu2" '读数二
				e.DataRow("yongliang") = e.NewValue - e.DataRow("dushu1")
		End Select
	End Sub

End Module
