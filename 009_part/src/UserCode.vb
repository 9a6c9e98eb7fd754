' Foxtable event handlers: a row change filters the form's Table1 by the current ID and aligns
' YF_room's position, while clicking room name, area or type starts editing.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        Dim table1 As Foxtable.Table = Tables(e.Form.Name + "_Table1")
        If e.Table.Current IsNot Nothing Then
            ' The ID goes in unquoted, so this filter expects a numeric roomID.
            table1.Filter = "roomID = " & e.Table.Current("ID")
        End If
        table1 = Nothing


        Dim table2 As Foxtable.Table = Tables(e.Form.Name + "_Table_房屋")
        If table2.Current IsNot Nothing Then
            ' FindRow maps the shared DataRow to its index in YF_room.
            Tables("YF_room").Position = Tables("YF_room").FindRow(table2.Current.DataRow)
        End If
        table2 = Nothing

    End Sub

    Public Sub Click(ByVal e As Foxtable.RowColEventArgs)
        Select Case e.Col.Name
            Case "roomName", "roomArea", "roomType"
                e.Table.StartEditing()
        End Select
    End Sub

End Module
