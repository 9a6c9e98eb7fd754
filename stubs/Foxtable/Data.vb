' Stand-in for the host platform: its DataTables over System.Data and SQLite, and its table views.
Imports C1.Win.C1FlexGrid
Imports D = System.Data

Namespace Foxtable

    Public Class DataTableCollection
        Implements IEnumerable(Of DataTable)
        Private ReadOnly Items As New List(Of DataTable)

        Default Public ReadOnly Property Item(ByVal name As String) As DataTable
            Get
                Return Items.Find(Function(t) t.Name = name)
            End Get
        End Property

        Friend Sub Add(ByVal table As DataTable)
            Items.RemoveAll(Function(t) t.Name = table.Name)
            Items.Add(table)
        End Sub

        Friend Sub SaveAll()
            For Each t As DataTable In Items
                t.Save()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class GlobalHandlerFlags
        Public Property DataRowAdding As Boolean
        Public Property BeforeShowContextMenu As Boolean
    End Class

    Public Class DataTable
        Public Property Name As String
        Public ReadOnly Base As D.DataTable
        Public ReadOnly GlobalHandler As New GlobalHandlerFlags
        Friend Adapter As Mono.Data.Sqlite.SqliteDataAdapter
        Private ReadOnly Wrappers As New Dictionary(Of D.DataRow, DataRow)
        Private ReadOnly Styles As New Dictionary(Of String, CellStyle)

        Public Sub New(ByVal name As String, ByVal cn As Connection)
            Me.New(name, New D.DataTable(name))
            Load(cn, "SELECT * FROM [" & name & "]")
        End Sub

        Friend Sub New(ByVal name As String, ByVal base As D.DataTable)
            Me.Name = name
            Me.Base = base
            AddHandler base.ColumnChanging, Sub(s, e) FireCol("DataColChanging", e)
            AddHandler base.ColumnChanged, Sub(s, e) FireCol("DataColChanged", e)
            LogicalDefaults()
        End Sub

        ' Logical columns start out False on new rows, never null.
        Private Sub LogicalDefaults()
            For Each c As D.DataColumn In Base.Columns
                If c.DataType Is GetType(Boolean) Then c.DefaultValue = False
            Next
        End Sub

        Friend Sub Load(ByVal cn As Connection, ByVal sql As String)
            Adapter = cn.Adapter(sql)
            Dim builder As New Mono.Data.Sqlite.SqliteCommandBuilder(Adapter) With {.ConflictOption = D.ConflictOption.OverwriteChanges}
            Base.BeginLoadData()
            Adapter.Fill(Base)
            Base.EndLoadData()
            LogicalDefaults()
        End Sub

        Private Sub FireCol(ByVal name As String, ByVal e As D.DataColumnChangeEventArgs)
            Fire(name, New DataColEventArgs(Me, New DataCol(e.Column), Wrap(e.Row), Nz(e.ProposedValue)))
        End Sub

        Friend Sub Fire(ByVal evt As String, ByVal e As Object)
            Dim parts As String() = PartsOf("DataTable", Name)
            If parts.Length = 0 Then parts = PartsOf("Table", Name)
            FireParts(parts, evt, e)
            If evt = "DataRowAdding" AndAlso GlobalHandler.DataRowAdding Then FireParts({GlobalPart}, evt, e)
        End Sub

        Friend Function Wrap(ByVal r As D.DataRow) As DataRow
            If r Is Nothing Then Return Nothing
            Dim w As DataRow = Nothing
            If Not Wrappers.TryGetValue(r, w) Then
                w = New DataRow(Me, r)
                Wrappers(r) = w
            End If
            Return w
        End Function

        Private Function Live(ByVal rows As D.DataRow()) As List(Of DataRow)
            Return rows.Where(Function(r) r.RowState <> D.DataRowState.Deleted).Select(Function(r) Wrap(r)).ToList()
        End Function

        Public Function [Select](ByVal filter As String, Optional ByVal sort As String = "") As List(Of DataRow)
            Return Live(Base.Select(filter, sort))
        End Function

        Public Function Find(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal index As Integer = 0) As DataRow
            Dim rows As List(Of DataRow) = [Select](filter, sort)
            If index < rows.Count Then Return rows(index)
            Return Nothing
        End Function

        Public Function Compute(ByVal expression As String, Optional ByVal filter As String = "") As Object
            Return Nz(Base.Compute(expression, filter))
        End Function

        Public Function GetValues(ByVal col As String, ByVal filter As String, ByVal sort As String) As List(Of String)
            Return [Select](filter, sort).Select(Function(r) CStr(r(col))).Distinct().ToList()
        End Function

        Public Sub ReplaceFor(ByVal col As String, ByVal value As Object, ByVal filter As String)
            For Each r As DataRow In [Select](filter)
                r(col) = value
            Next
        End Sub

        Public Sub DeleteFor(ByVal filter As String)
            For Each r As DataRow In [Select](filter)
                r.Delete()
            Next
        End Sub

        Public Sub Save()
            If Adapter IsNot Nothing Then Adapter.Update(Base) Else Base.AcceptChanges()
        End Sub

        Public Sub RejectChanges()
            Base.RejectChanges()
        End Sub

        Public ReadOnly Property DataCols As D.DataColumnCollection
            Get
                Return Base.Columns
            End Get
        End Property

        Public ReadOnly Property DataRows As DataRowCollection
            Get
                Return New DataRowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property SysStyles(ByVal name As String) As CellStyle
            Get
                If Not Styles.ContainsKey(name) Then Styles(name) = New CellStyle
                Return Styles(name)
            End Get
        End Property
    End Class

    Public Class DataRowCollection
        Implements IEnumerable(Of DataRow)
        Private ReadOnly Table As DataTable

        Friend Sub New(ByVal table As DataTable)
            Me.Table = table
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Table.Select("").Count
            End Get
        End Property

        Public Sub Clear(ByVal save As Boolean)
            Table.DeleteFor("")
            If save Then Table.Save()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataRow) Implements IEnumerable(Of DataRow).GetEnumerator
            Return Table.Select("").GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataCol
        Public ReadOnly Base As D.DataColumn

        Friend Sub New(ByVal base As D.DataColumn)
            Me.Base = base
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Base.ColumnName
            End Get
        End Property
    End Class

    Public Class DataRow
        Public ReadOnly DataTable As DataTable
        Public ReadOnly Base As D.DataRow
        Public Property Locked As Boolean

        Friend Sub New(ByVal table As DataTable, ByVal base As D.DataRow)
            DataTable = table
            Me.Base = base
        End Sub

        Default Public Property Item(ByVal col As String) As Object
            Get
                Return Nz(Base(col))
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso Base.Table.Columns(col).DataType IsNot GetType(String)) Then value = DBNull.Value
                Base(col) = value
            End Set
        End Property

        Public Sub Save()
            If Base.HasVersion(D.DataRowVersion.Proposed) Then Base.EndEdit()
            If DataTable.Adapter IsNot Nothing Then DataTable.Adapter.Update({Base}) Else Base.AcceptChanges()
        End Sub

        Public Sub Delete()
            Base.Delete()
        End Sub

        Public Sub SetError(ByVal col As String, ByVal text As String)
            Base.SetColumnError(col, text)
        End Sub
    End Class

    Public Class TableCollection
        Private ReadOnly Items As New Dictionary(Of String, Table)

        Default Public ReadOnly Property Item(ByVal name As String) As Table
            Get
                Dim t As Table = Nothing
                Items.TryGetValue(name, t)
                Return t
            End Get
        End Property

        Friend Sub Add(ByVal table As Table)
            Items(table.Name) = table
            LastTable = table
        End Sub
    End Class

    Public Class Table
        Public ReadOnly Property Name As String
        Public Property Form As WinForm.Form
        Public ReadOnly Grid As New C1FlexGrid
        Public ReadOnly Source As New BindingSource
        Private Data As DataTable
        Private VisibleCols As String()
        Public Property UseVisualStyle As Boolean
        Public Property ListMode As Boolean
        Public Property FocusRect As Boolean
        Public Property ExtendLastCol As Boolean
        Public Property EnterKeyActionDown As Boolean
        Public Property AllowDragColumn As Boolean
        Public Property AllowResizeRow As Boolean
        Public Property GrandTotal As Boolean
        Public Property SubtotalMode As Boolean

        Public Sub New(ByVal name As String, ByVal table As DataTable)
            Me.Name = name
            Grid.Table = Me
            If table IsNot Nothing Then DataTable = table
            AddHandler Source.CurrentChanged, Sub() Fire("CurrentChanged", New TableEventArgs(Me))
            AddHandler Grid.Enter, Sub() LastTable = Me
            AddHandler Grid.DataBindingComplete, Sub() ShowCols()
        End Sub

        Public Property DataTable As DataTable
            Get
                Return Data
            End Get
            Set(ByVal value As DataTable)
                Data = value
                Source.DataSource = New D.DataView(value.Base)
                Grid.DataSource = Nothing
                Grid.DataSource = Source
            End Set
        End Property

        Public WriteOnly Property DataSource As DataTable
            Set(ByVal value As DataTable)
                value.Name = Name
                DataTables.Add(value)
                VisibleCols = Nothing
                DataTable = value
            End Set
        End Property

        Friend Sub Fire(ByVal name As String, ByVal e As Object)
            If Form IsNot Nothing AndAlso Not Form.Opened Then Return
            FireParts(PartsOf("Table", Me.Name), name, e)
            If name = "BeforeShowContextMenu" AndAlso Data.GlobalHandler.BeforeShowContextMenu Then FireParts({GlobalPart}, name, e)
        End Sub

        Public ReadOnly Property Cols As ColCollection
            Get
                Dim all As New List(Of Col)
                If VisibleCols IsNot Nothing Then all.AddRange(VisibleCols.Where(Function(n) Data.Base.Columns.Contains(n)).Select(Function(n) New Col(Me, n, True)))
                For Each c As D.DataColumn In Data.Base.Columns
                    If all.Find(Function(x) x.Name = c.ColumnName) Is Nothing Then all.Add(New Col(Me, c.ColumnName, VisibleCols Is Nothing))
                Next
                Return New ColCollection(all)
            End Get
        End Property

        Public ReadOnly Property Rows(ByVal index As Integer) As Row
            Get
                If index < 0 OrElse index >= Source.Count Then Return Nothing
                Return New Row(Me, Data.Wrap(CType(Source(index), D.DataRowView).Row))
            End Get
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return Enumerable.Range(0, Source.Count).Select(Function(i) Rows(i)).ToList()
            End Get
        End Property

        Public ReadOnly Property Current As Row
            Get
                Return Rows(Source.Position)
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return Source.Position
            End Get
            Set(ByVal value As Integer)
                Source.Position = Math.Max(0, Math.Min(value, Source.Count - 1))
            End Set
        End Property

        Public Property Filter As String
            Get
                Return Source.Filter
            End Get
            Set(ByVal value As String)
                Source.Filter = value
            End Set
        End Property

        Public Property Sort As String
            Get
                Return Source.Sort
            End Get
            Set(ByVal value As String)
                Source.Sort = value
            End Set
        End Property

        Public Property AllowEdit As Boolean
            Get
                Return Not Grid.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                Grid.ReadOnly = Not value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return Grid.Font
            End Get
            Set(ByVal value As Font)
                Grid.Font = value
            End Set
        End Property

        Public Property DefaultRowHeight As Integer
            Get
                Return Grid.RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                Grid.RowTemplate.Height = value
            End Set
        End Property

        Public Function AddNew() As Row
            Dim e As New DataRowEventArgs(Data, Nothing)
            Data.Fire("BeforeAddDataRow", e)
            If e.Cancel Then Return Nothing
            Dim r As DataRow = Data.Wrap(Data.Base.NewRow())
            Data.Fire("DataRowAdding", New DataRowEventArgs(Data, r))
            Data.Base.Rows.Add(r.Base)
            Position = FindRow(r)
            Return New Row(Me, r)
        End Function

        Public Function FindRow(ByVal r As DataRow) As Integer
            For i As Integer = 0 To Source.Count - 1
                If CType(Source(i), D.DataRowView).Row Is r.Base Then Return i
            Next
            Return -1
        End Function

        Public Sub Fill(ByVal sql As String, ByVal connection As String, ByVal keep As Boolean)
            Dim dt As New DataTable(Name, New D.DataTable(Name))
            dt.Load(Connections(connection), sql)
            dt.Adapter = Nothing
            DataSource = dt
        End Sub

        Public Sub StartEditing()
            Grid.BeginEdit(True)
        End Sub

        Public Sub SetColVisibleWidth(ByVal spec As String)
            VisibleCols = Nothing
            If spec IsNot Nothing Then
                Dim parts As String() = spec.Split("|"c)
                VisibleCols = Enumerable.Range(0, parts.Length \ 2).Select(Function(i) parts(i * 2)).ToArray()
                Grid.Widths = Enumerable.Range(0, parts.Length \ 2).ToDictionary(Function(i) parts(i * 2), Function(i) CInt(parts(i * 2 + 1)))
            End If
            ShowCols()
        End Sub

        Private Sub ShowCols()
            For Each c As DataGridViewColumn In Grid.Columns
                c.Visible = VisibleCols Is Nothing OrElse VisibleCols.Contains(c.DataPropertyName)
                If Data.Base.Columns.Contains(c.DataPropertyName) Then c.HeaderText = Data.Base.Columns(c.DataPropertyName).Caption
            Next
            If VisibleCols Is Nothing Then Return
            For i As Integer = VisibleCols.Length - 1 To 0 Step -1
                Dim c As DataGridViewColumn = Grid.Columns(VisibleCols(i))
                If c IsNot Nothing Then
                    c.DisplayIndex = 0
                    c.Width = Grid.Widths(VisibleCols(i))
                End If
            Next
        End Sub

        Public Sub SetHeaderRowHeight(ByVal height As Integer, Optional ByVal other As Integer = 0)
            Grid.ColumnHeadersVisible = height > 0
            If height > 0 Then Grid.ColumnHeadersHeight = height
        End Sub

        Public Sub AutoSizeCols(Optional ByVal extra As Integer = 0)
            Grid.AutoResizeColumns()
        End Sub

        ''' <summary>
        ''' StopRedraw calls SuspendLayout, which in WinForms holds back only layout and not
        ''' painting, so the grid keeps repainting between StopRedraw and ResumeRedraw, unlike the
        ''' platform, whose StopRedraw stops drawing the table until ResumeRedraw.
        ''' </summary>
        Public Sub StopRedraw()
            Grid.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            Grid.ResumeLayout()
        End Sub

        Public Sub SetSubtotalMode(ByVal value As Boolean)
            SubtotalMode = value
        End Sub
    End Class

    Public Class ColCollection
        Inherits List(Of Col)

        Friend Sub New(ByVal cols As List(Of Col))
            MyBase.New(cols)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Col
            Get
                Return Find(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    Public Class Col
        Public ReadOnly Property Name As String
        Public ReadOnly Property Visible As Boolean
        Private ReadOnly Table As Table

        Friend Sub New(ByVal table As Table, ByVal name As String, ByVal visible As Boolean)
            Me.Table = table
            Me.Name = name
            Me.Visible = visible
        End Sub

        Private ReadOnly Property Flags As Dictionary(Of String, Object)
            Get
                If Not Table.Grid.ColFlags.ContainsKey(Name) Then Table.Grid.ColFlags(Name) = New Dictionary(Of String, Object)
                Return Table.Grid.ColFlags(Name)
            End Get
        End Property

        Private Function Flag(ByVal key As String, ByVal unset As Object) As Object
            Return If(Flags.ContainsKey(key), Flags(key), unset)
        End Function

        Public Property TextAlign As TextAlignEnum
            Get
                Return Flag("TextAlign", TextAlignEnum.Default)
            End Get
            Set(ByVal value As TextAlignEnum)
                Flags("TextAlign") = value
            End Set
        End Property

        Public Property TextAlignFixed As TextAlignEnum
            Get
                Return Flag("TextAlignFixed", TextAlignEnum.Default)
            End Get
            Set(ByVal value As TextAlignEnum)
                Flags("TextAlignFixed") = value
            End Set
        End Property

        Public Property UsetBuildInEditor As Boolean
            Get
                Return Flag("UsetBuildInEditor", False)
            End Get
            Set(ByVal value As Boolean)
                Flags("UsetBuildInEditor") = value
            End Set
        End Property

        Public Property ComboList As String
            Get
                Return Flag("ComboList", Nothing)
            End Get
            Set(ByVal value As String)
                Flags("ComboList") = value
            End Set
        End Property

        Public Property GrandTotal As Boolean
            Get
                Return Flag("GrandTotal", False)
            End Get
            Set(ByVal value As Boolean)
                Flags("GrandTotal") = value
            End Set
        End Property
    End Class

    Public Class Row
        Public ReadOnly Table As Table
        Public ReadOnly DataRow As DataRow
        ''' <summary>
        ''' IsGroup is always False here, because SetSubtotalMode only stores its flag and no
        ''' subtotal rows are ever built; in the platform, the group rows that subtotals add report
        ''' True.
        ''' </summary>
        Public ReadOnly IsGroup As Boolean = False

        Friend Sub New(ByVal table As Table, ByVal row As DataRow)
            Me.Table = table
            DataRow = row
        End Sub

        Default Public Property Item(ByVal col As String) As Object
            Get
                Return DataRow(col)
            End Get
            Set(ByVal value As Object)
                DataRow(col) = value
            End Set
        End Property

        Public Property Locked As Boolean
            Get
                Return DataRow.Locked
            End Get
            Set(ByVal value As Boolean)
                DataRow.Locked = value
            End Set
        End Property

        Public Sub Save()
            DataRow.Save()
        End Sub

        Public Sub Delete()
            DataRow.Delete()
        End Sub
    End Class

    Public Class DataTableBuilder
        Private ReadOnly Name As String
        Private ReadOnly Cols As New List(Of D.DataColumn)

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal type As Type, Optional ByVal length As Integer = 0, Optional ByVal expression As String = "", Optional ByVal caption As String = "")
            Dim c As New D.DataColumn(name, type, expression)
            If caption <> "" Then c.Caption = caption
            Cols.Add(c)
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal type As Type, ByVal expression As String, ByVal caption As String)
            AddDef(name, type, 0, expression, caption)
        End Sub

        Public Sub Build(ByVal replace As Boolean)
            DataTables.Add(BuildDataSource())
        End Sub

        Public Function BuildDataSource() As DataTable
            Dim t As New D.DataTable(Name)
            For Each c As D.DataColumn In Cols
                t.Columns.Add(New D.DataColumn(c.ColumnName, c.DataType, c.Expression) With {.Caption = c.Caption})
            Next
            Return New DataTable(Name, t)
        End Function
    End Class

    Public Class SQLJoinTableBuilder
        Public Property ConnectionName As String
        Public Property Filter As String
        Private From As String
        Private ReadOnly Cols As New List(Of String)

        Public Sub New(ByVal name As String, ByVal table As String)
            From = table
        End Sub

        Public Sub AddTable(ByVal table1 As String, ByVal col1 As String, ByVal table2 As String, ByVal col2 As String)
            From &= " INNER JOIN " & table2 & " ON " & table1 & "." & col1 & " = " & table2 & "." & col2
        End Sub

        Public Sub AddCols(ByVal ParamArray cols As String())
            Me.Cols.AddRange(cols)
        End Sub

        Public Function BuildSql() As String
            Dim sql As String = "SELECT " & String.Join(", ", Cols) & " FROM " & From
            If Filter <> "" Then sql &= " WHERE " & Filter
            Return Text.RegularExpressions.Regex.Replace(sql, "\{(\w+)\}", "$1")
        End Function
    End Class
End Namespace
