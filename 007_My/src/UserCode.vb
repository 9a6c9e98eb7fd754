' Grid event handlers: only the Paydate and payment columns remain editable, and three named
' columns get a WhiteSmoke fill.
Option Compare Text

Imports System.Drawing

Public Module UserCode
    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        ' Option Compare Text makes these column-name matches case-insensitive.
        If e.Col.Name = "Paydate" Or e.Col.Name = "payment" Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Select Case e.Col.Name
            Case "收费日期", "收费方式", "账单号"
                e.Graphics.FillRectangle(Brushes.WhiteSmoke, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
        End Select
    End Sub

End Module
