' Handlers that block editing of the IsOK column and copy edits of the listed columns onto
' YF_roomFree rows whose freeID equals the edited row's ID, then save both; Option Compare Text
' makes name checks case-insensitive.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)
        If e.Col.Name = "IsOK" Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Public Sub DataColChanged(ByVal e As DataColEventArgs)


        Select Case e.DataCol.Name
            Case "freeName", "freePrice", "freeUnit", "freeMode", "precision", "chargeCycle", "isUsing"
                With DataTables("YF_roomFree")

                    .ReplaceFor(e.DataCol.Name, e.NewValue, "freeID = " & e.DataRow("ID"))
                    .Save()
                End With
                e.DataRow.Save()

        End Select

    End Sub


End Module
