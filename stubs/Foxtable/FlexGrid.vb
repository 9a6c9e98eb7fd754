' Stand-in for the host platform's grid: the few C1.Win.C1FlexGrid types the parts touch, over a DataGridView.
Imports Foxtable

Namespace C1.Win.C1FlexGrid

    Public Enum BorderStyleEnum
        None
        Flat
        Dotted
        Raised
    End Enum

    Public Enum BorderDirEnum
        Both
        Horizontal
        Vertical
    End Enum

    Public Class CellBorder
        Public Property Color As Color
        Public Property Style As BorderStyleEnum
        Public Property Width As Integer
        Public Property Direction As BorderDirEnum
    End Class

    Public Class CellStyle
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public Property Font As Font
        Public ReadOnly Border As New CellBorder
    End Class

    Public Class CellStyleCollection
        Private ReadOnly Items As New Dictionary(Of String, CellStyle)

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                If Not Items.ContainsKey(name) Then Items(name) = New CellStyle
                Return Items(name)
            End Get
        End Property

        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property

        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return Item("EmptyArea")
            End Get
        End Property

        Public Function Add(ByVal name As String) As CellStyle
            Items(name) = New CellStyle
            Return Items(name)
        End Function
    End Class

    Public Class C1FlexGrid
        Inherits DataGridView
        Public Table As Table
        Public ReadOnly Styles As New CellStyleCollection
        Public Shadows Property BorderStyle As Util.BaseControls.BorderStyleEnum
        Friend Widths As New Dictionary(Of String, Integer)
        Friend ColFlags As New Dictionary(Of String, Dictionary(Of String, Object))
        Friend ReadOnly CellStyles As New Dictionary(Of Point, CellStyle)
        Public ReadOnly DrawnTexts As New Dictionary(Of Point, String)

        Public Sub New()
            Size = New Size(640, 220)
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            ContextMenuStrip = New ContextMenuStrip
            ContextMenuStrip.Items.Add("复制", Nothing, Sub() If CurrentCell IsNot Nothing Then Clipboard.SetText(CStr(CurrentCell.FormattedValue)))
            AddHandler ContextMenuStrip.Opening, Sub(s, e)
                                                     Dim a As New BeforeShowContextMenuEventArgs(Table)
                                                     Table.Fire("BeforeShowContextMenu", a)
                                                     e.Cancel = a.Cancel
                                                 End Sub
        End Sub

        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            CellStyles(New Point(col, row)) = style
        End Sub

        Private Function Args(ByVal row As Integer, ByVal col As Integer) As RowColEventArgs
            If row < 0 OrElse col < 0 Then Return Nothing
            Return New RowColEventArgs(Table, Table.Rows(row), Table.Cols(Columns(col).DataPropertyName))
        End Function

        Protected Overrides Sub OnCellClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            Dim a As RowColEventArgs = Args(e.RowIndex, e.ColumnIndex)
            If a IsNot Nothing Then Table.Fire("Click", a)
        End Sub

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            Dim a As RowColEventArgs = Args(e.RowIndex, e.ColumnIndex)
            If a IsNot Nothing Then Table.Fire("DoubleClick", a)
        End Sub

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            Dim a As RowColEventArgs = Args(e.RowIndex, e.ColumnIndex)
            If a IsNot Nothing Then
                Table.Fire("PrepareEdit", a)
                e.Cancel = a.Cancel
            End If
            MyBase.OnCellBeginEdit(e)
        End Sub

        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            Dim a As RowColEventArgs = Args(e.RowIndex, e.ColumnIndex)
            If a Is Nothing Then Return
            Dim d As New DrawCellEventArgs(Table, a.Row, a.Col, CStr(e.FormattedValue), e.Graphics, e.CellBounds)
            d.MouseHover = e.CellBounds.Contains(PointToClient(MousePosition))
            Dim text As String = d.Text
            d.Paint = Sub() e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Table.Fire("DrawCell", d)
            If d.Drawing Then
                e.Handled = True
            ElseIf d.Text <> text Then
                DrawnTexts(New Point(e.ColumnIndex, e.RowIndex)) = d.Text
                e.Paint(e.ClipBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or DataGridViewPaintParts.SelectionBackground)
                TextRenderer.DrawText(e.Graphics, d.Text, e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter)
                e.Handled = True
            End If
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
    End Enum
End Namespace
