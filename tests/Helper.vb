Imports System.IO
Imports System.Reflection
Imports Foxtable

' Opens the project on a fresh data file and answers its dialogs as a person would.
Public Module Helper
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Answers As New Queue(Of DialogResult)
    Private Ticker As Timer
    Private DataFile As String

    Public Sub Start()
        DataFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Reopen()
    End Sub

    ' Opens the project again on the same data file, as a new start does.
    Public Sub Reopen()
        Messages.Clear()
        Answers.Clear()
        OpenProject(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Project"), DataFile)
        If Ticker Is Nothing Then
            Ticker = New Timer With {.Interval = 30}
            AddHandler Ticker.Tick, AddressOf Answer
            Ticker.Start()
        End If
    End Sub

    ' Queues the buttons to press in the next message boxes; an unqueued box gets OK.
    Public Sub Reply(ByVal ParamArray buttons As DialogResult())
        Array.ForEach(buttons, AddressOf Answers.Enqueue)
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Messages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            ElseIf TypeOf f Is PrintPreviewDialog AndAlso f.Visible Then
                Messages.Add("preview")
                f.Close()
            End If
        Next
    End Sub

    Public Function Ctl(ByVal form As String, ByVal name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    Public Sub Press(ByVal form As String, ByVal button As String)
        Ctl(form, button).PerformClick()
    End Sub

    ' Raises a real control event through its protected On… method.
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal ParamArray args As Object())
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    Public Sub ClickCell(ByVal table As String, ByVal row As Integer, ByVal col As String, Optional ByVal method As String = "OnCellClick")
        Dim g = Tables(table).Grid
        Raise(g, method, New DataGridViewCellEventArgs(g.Columns(col).Index, row))
    End Sub

    ' Clicks the cell with the mouse, holding Ctrl down when asked.
    Public Sub MouseClick(ByVal table As String, ByVal row As Integer, ByVal col As String, Optional ByVal ctrl As Boolean = False)
        Dim g = Tables(table).Grid
        g.CurrentCell = g(col, 0)
        Dim p As Point = g.PointToScreen(g.GetCellDisplayRectangle(g.Columns(col).Index, row, False).Location)
        Xdo("mousemove " & (p.X + 5) & " " & (p.Y + 5), If(ctrl, "keydown", "keyup") & " Control_L", "click 1")
        Xdo("keyup Control_L")
    End Sub

    ' Types into a box and leaves it, as a person does.
    Public Sub Key(ByVal form As String, ByVal name As String, ByVal text As String)
        Ctl(form, name).Base.Text = text
        Raise(Ctl(form, name).Base, "OnValidated", EventArgs.Empty)
    End Sub

    Public Function Painted(ByVal c As Control) As Bitmap
        Painted = New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(Painted, New Rectangle(Point.Empty, c.Size))
    End Function

    Private Sub Xdo(ByVal ParamArray commands As String())
        For Each c As String In commands
            Diagnostics.Process.Start("xdotool", c).WaitForExit()
        Next
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Public Function Rows(ByVal table As String, Optional ByVal filter As String = "") As List(Of Foxtable.DataRow)
        Return DataTables(table).Select(filter)
    End Function

    ' Adds a floor with one room through 分区管理 and 房间管理, as the user does.
    Public Function AddRoom(Optional ByVal floor As String = "一楼", Optional ByVal room As String = "101") As Foxtable.DataRow
        If Rows("YF_floor", "floorName = '" & floor & "'").Count = 0 Then
            Forms("分区管理").Open()
            Press("分区管理", "btn_新增")
            Tables("YF_floor").Current("floorName") = floor
            Press("分区管理", "btn_保存")
            Forms("分区管理").Close()
        End If
        Forms("房间管理").Open()
        Press("房间管理", "btn_新增")
        Dim r As Foxtable.DataRow = Tables("YF_room").Current.DataRow
        r("floorID") = Rows("YF_floor", "floorName = '" & floor & "'")(0)("ID")
        r("roomName") = room
        r("roomArea") = 20
        r("roomType") = "单间"
        Press("房间管理", "btn_保存")
        Forms("房间管理").Close()
        Messages.Clear()
        Return r
    End Function

    ' Checks in a tenant to the room through the 出租管理 page.
    Public Function CheckIn(ByVal room As Foxtable.DataRow, Optional ByVal name As String = "张三") As Foxtable.DataRow
        Press("工作主窗口", "btn_t出租管理_2")
        Press("工作主窗口", "sxTree")
        Dim tv = Ctl("工作主窗口", "TreeView1")
        For i As Integer = 0 To tv.Nodes.Count - 1
            For j As Integer = 0 To tv.Nodes(i).Nodes.Count - 1
                If tv.Nodes(i).Nodes(j).Name = CStr(room("ID")) Then tv.SelectedNode = tv.Nodes(i).Nodes(j)
            Next
        Next
        Ctl("工作主窗口", "rent_custName").Value = name
        Ctl("工作主窗口", "rent_Tell").Value = "13800000000"
        Ctl("工作主窗口", "rent_InDate").Value = New Date(2026, 1, 1)
        Ctl("工作主窗口", "rent_outDate").Value = New Date(2026, 12, 31)
        Press("工作主窗口", "合同新建")
        Messages.Clear()
        Return Rows("YF_rent", "roomID = " & room("ID") & " and rentState = '在租'")(0)
    End Function

    ' Chooses the tenant on the 收费打单 page through 选择住户.
    Public Sub Choose(ByVal rent As Foxtable.DataRow)
        Press("工作主窗口", "btn_t收费打单_1")
        Press("工作主窗口", "btn_选择住户")
        Dim t As Table = Tables("选择住户_Table1")
        ClickCell(t.Name, t.FindRow(rent), "custName", "OnCellDoubleClick")
    End Sub

    ' Turns the preview off; the seeded empty printer name leaves the default printer.
    Public Sub PrintStraight()
        DataTables("YF_billSetting").ReplaceFor("itemValue", False, "item = 'opToprint'")
        Seen.UnionWith(IO.Directory.GetFiles(PdfDir))
    End Sub

    Private ReadOnly PdfDir As String = If(Environment.GetEnvironmentVariable("PDF_DIR"), "/tmp/pdf")
    Private ReadOnly Seen As New HashSet(Of String)

    ' Waits for the next PDF the printer stand-in writes and reads its text back.
    Public Function Printed() As String
        For i As Integer = 1 To 100
            Dim f As String = IO.Directory.GetFiles(PdfDir).FirstOrDefault(Function(x) Not Seen.Contains(x))
            If f IsNot Nothing Then
                Threading.Thread.Sleep(300)
                Seen.Add(f)
                Dim p = Diagnostics.Process.Start(New ProcessStartInfo("pdftotext", "-layout " & f & " -") With {.RedirectStandardOutput = True, .UseShellExecute = False})
                Return p.StandardOutput.ReadToEnd()
            End If
            Threading.Thread.Sleep(150)
        Next
        Return Nothing
    End Function
End Module
