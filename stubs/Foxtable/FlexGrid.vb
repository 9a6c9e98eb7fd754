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

    ''' <summary>
    ''' This grid is built on a DataGridView, unlike C1FlexGrid, which has its own base control. As
    ''' a result, row and column indexes in its events count only data rows and columns, with the
    ''' header at -1, while C1FlexGrid counts its fixed row and column too.
    ''' </summary>
    Public Class C1FlexGrid
        Inherits DataGridView
        Public Table As Table
        Public ReadOnly Styles As New CellStyleCollection
        ''' <summary>
        ''' The value is only stored and never reaches the DataGridView's own BorderStyle, which
        ''' this property hides. Setting it leaves the border on screen unchanged, unlike
        ''' C1FlexGrid, where it sets the control's border.
        ''' </summary>
        Public Shadows Property BorderStyle As Util.BaseControls.BorderStyleEnum
        Friend Widths As New Dictionary(Of String, Integer)
        Friend ColFlags As New Dictionary(Of String, Dictionary(Of String, Object))
        Friend ReadOnly CellStyles As New Dictionary(Of Point, CellStyle)
        Public ReadOnly DrawnTexts As New Dictionary(Of Point, String)
        Private Pressing As Boolean
        Private Pressed As RowColEventArgs

        Public Sub New()
            Size = New Size(640, 220)
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            EnableHeadersVisualStyles = False
            ContextMenuStrip = New ContextMenuStrip
            ContextMenuStrip.Items.Add("复制", Nothing, Sub() If CurrentCell IsNot Nothing Then Clipboard.SetText(CStr(CurrentCell.FormattedValue)))
            AddHandler ContextMenuStrip.Opening, Sub(s, e)
                                                     Dim a As New BeforeShowContextMenuEventArgs(Table)
                                                     Table.Fire("BeforeShowContextMenu", a)
                                                     e.Cancel = a.Cancel
                                                 End Sub
        End Sub

        ''' <summary>
        ''' Row and col count one fixed row and column, as in C1FlexGrid's default layout.
        ''' OnCellPainting looks a style up at DisplayIndex + 1 and RowIndex + 1, so (1, 1) is the
        ''' first data cell. The stub always assumes exactly one fixed row and column.
        ''' </summary>
        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            CellStyles(New Point(col, row)) = style
        End Sub

        Private Function Args(ByVal row As Integer, ByVal col As Integer) As RowColEventArgs
            If row < 0 OrElse col < 0 Then Return Nothing
            Return New RowColEventArgs(Table, Table.Rows(row), Table.Cols(Columns(col).DataPropertyName))
        End Function

        ' A click made with the mouse reaches the parts once the grid's own mouse-down code is done, as a part may delete the row.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Pressed = Nothing
            Pressing = True
            MyBase.OnMouseDown(e)
            Pressing = False
            If Pressed IsNot Nothing Then Table.Fire("Click", Pressed)
        End Sub

        Protected Overrides Sub OnCellClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            Dim a As RowColEventArgs = Args(e.RowIndex, e.ColumnIndex)
            If a Is Nothing Then Return
            If Pressing Then Pressed = a Else Table.Fire("Click", a)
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

        ' An edit that takes its row out of the filter is shown once the edit has ended.
        Protected Overrides Sub OnCellValidated(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellValidated(e)
            Table.Source.RaiseListChangedEvents = False
            BeginInvoke(Sub()
                            Table.Source.RaiseListChangedEvents = True
                            If Table.Source.Count <> RowCount Then Table.Source.ResetBindings(False)
                        End Sub)
        End Sub

        ' A cancelled PrepareEdit leaves a check box as it was.
        Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            Dim c As DataGridViewCheckBoxCell = If(e.RowIndex < 0, Nothing, TryCast(Me(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell))
            If c IsNot Nothing AndAlso Not IsCurrentCellInEditMode Then
                c.EditingCellValueChanged = False
                InvalidateCell(c)
            End If
        End Sub

        ' Shows the named style of the grid and of its DataTable, in that order, or the given style.
        Private Sub Apply(ByVal cs As DataGridViewCellStyle, ByVal name As String, Optional ByVal style As CellStyle = Nothing)
            For Each st As CellStyle In If(style Is Nothing, {Styles(name), Table.DataTable.SysStyles(name)}, {style})
                If Not st.BackColor.IsEmpty Then cs.BackColor = st.BackColor
                If Not st.ForeColor.IsEmpty Then cs.ForeColor = st.ForeColor
                If st.Font IsNot Nothing Then cs.Font = st.Font
            Next
        End Sub

        Private Function Flags(ByVal a As TextAlignEnum) As TextFormatFlags
            Return TextFormatFlags.VerticalCenter Or If(a = TextAlignEnum.Left, TextFormatFlags.Left, If(a = TextAlignEnum.Center, TextFormatFlags.HorizontalCenter, TextFormatFlags.Right))
        End Function

        Private Function Align(ByVal a As TextAlignEnum, ByVal cs As DataGridViewContentAlignment) As DataGridViewContentAlignment
            Return If(a = TextAlignEnum.Left, DataGridViewContentAlignment.MiddleLeft, If(a = TextAlignEnum.Center, DataGridViewContentAlignment.MiddleCenter, If(a = TextAlignEnum.Right, DataGridViewContentAlignment.MiddleRight, cs)))
        End Function

        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            Dim col As Col = If(e.ColumnIndex < 0, Nothing, Table.Cols(Columns(e.ColumnIndex).DataPropertyName))
            If e.RowIndex < 0 OrElse col Is Nothing Then
                Apply(e.CellStyle, "Fixed")
                If col IsNot Nothing AndAlso col.TextAlignFixed <> TextAlignEnum.Default Then
                    e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
                    TextRenderer.DrawText(e.Graphics, CStr(e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, Flags(col.TextAlignFixed))
                    e.Handled = True
                End If
            Else
                Apply(e.CellStyle, "Normal")
                If e.RowIndex Mod 2 = 1 Then Apply(e.CellStyle, "Alternate")
                If CurrentCell IsNot Nothing AndAlso CurrentCell.RowIndex = e.RowIndex Then Apply(e.CellStyle, "CurrentRow")
                Dim cs As CellStyle = Nothing
                If CellStyles.TryGetValue(New Point(Columns(e.ColumnIndex).DisplayIndex + 1, e.RowIndex + 1), cs) Then Apply(e.CellStyle, "", cs)
                e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
                e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
                e.CellStyle.Alignment = Align(col.TextAlign, e.CellStyle.Alignment)
            End If
            MyBase.OnCellPainting(e)
            If e.RowIndex < 0 OrElse col Is Nothing Then Return
            Dim row As Row = Table.Rows(e.RowIndex)
            Me(e.ColumnIndex, e.RowIndex).ErrorText = row.DataRow.Base.GetColumnError(col.Name)
            Dim d As New DrawCellEventArgs(Table, row, col, CStr(e.FormattedValue), e.Graphics, e.CellBounds)
            d.MouseHover = e.CellBounds.Contains(PointToClient(MousePosition))
            Dim text As String = d.Text
            d.Paint = Sub() e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Table.Fire("DrawCell", d)
            If d.Drawing Then
                e.Handled = True
            ElseIf d.Text <> text Then
                DrawnTexts(New Point(e.ColumnIndex, e.RowIndex)) = d.Text
                e.Paint(e.ClipBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or DataGridViewPaintParts.SelectionBackground)
                TextRenderer.DrawText(e.Graphics, d.Text, e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, Flags(col.TextAlign))
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim area As New DataGridViewCellStyle With {.BackColor = BackgroundColor}
            Apply(area, "EmptyArea")
            If area.BackColor <> BackgroundColor Then BackgroundColor = area.BackColor
            MyBase.OnPaint(e)
            If Table.GrandTotal Then PaintGrandTotal(e.Graphics)
        End Sub

        ' The last row sums each column whose GrandTotal is on.
        Private Sub PaintGrandTotal(ByVal g As Graphics)
            Dim y As Integer = If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
            If RowCount > 0 Then y = GetRowDisplayRectangle(FirstDisplayedScrollingRowIndex + DisplayedRowCount(False) - 1, False).Bottom
            Dim cs As New DataGridViewCellStyle With {.BackColor = DefaultCellStyle.BackColor, .ForeColor = DefaultCellStyle.ForeColor, .Font = Font}
            Apply(cs, "Normal")
            Apply(cs, "GrandTotal")
            Dim cols As ColCollection = Table.Cols
            For Each c As DataGridViewColumn In Columns
                Dim r As Rectangle = GetColumnDisplayRectangle(c.Index, False)
                r = New Rectangle(r.X, y, r.Width, RowTemplate.Height)
                g.FillRectangle(New SolidBrush(cs.BackColor), r)
                Dim col As Col = cols(c.DataPropertyName)
                If col.GrandTotal Then
                    DrawnTexts(New Point(c.Index, RowCount)) = CStr(Table.Rows.Sum(Function(row) CDbl(If(row(col.Name), 0))))
                    TextRenderer.DrawText(g, DrawnTexts(New Point(c.Index, RowCount)), cs.Font, r, cs.ForeColor, Flags(col.TextAlign))
                End If
            Next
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
