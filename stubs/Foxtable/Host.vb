' Stand-in for the host platform: its globals, the start, and the calls into the parts.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Xml

Namespace Foxtable

    Public Module Host
        Public DataTables As DataTableCollection
        Public Tables As TableCollection
        Public Forms As FormCollection
        Public Vars As VarCollection
        Public Functions As New FunctionCollection
        Public Connections As ConnectionCollection
        Public User As UserInfo
        Public Syscmd As New SyscmdInfo
        Public ProjectFolder As String
        Friend DataFile As String
        Friend LastTable As Table
        Friend Project As XmlDocument
        Friend Parts As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property ModifierKey As Keys
            Get
                Return System.Windows.Forms.Control.ModifierKeys
            End Get
        End Property

        Public ReadOnly Property InstalledPrinters As PrinterSettings.StringCollection
            Get
                Return PrinterSettings.InstalledPrinters
            End Get
        End Property

        Public ReadOnly Property CurrentTable As Table
            Get
                Return LastTable
            End Get
        End Property

        Public Sub Main(ByVal args As String())
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Project")
            If args.Length > 0 Then folder = args(0)
            OpenProject(folder)
            Application.Run(Forms(MainFormName).BaseForm)
        End Sub

        Friend ReadOnly Property MainFormName As String
            Get
                Return Project.DocumentElement.GetAttribute("Main")
            End Get
        End Property

        Public Sub OpenProject(ByVal folder As String, Optional ByVal dataFile As String = Nothing)
            If Forms IsNot Nothing Then Forms.CloseAll()
            ProjectFolder = Path.GetFullPath(folder)
            If dataFile Is Nothing Then dataFile = Path.Combine(ProjectFolder, "Data.db")
            Host.DataFile = dataFile
            Project = New XmlDocument()
            Project.Load(Path.Combine(ProjectFolder, "Project.xml"))
            DataTables = New DataTableCollection
            Tables = New TableCollection
            Forms = New FormCollection
            Vars = New VarCollection
            User = New UserInfo
            LastTable = Nothing
            Connections = New ConnectionCollection
            Dim isNew As Boolean = Not File.Exists(dataFile)
            Dim cn As New Connection("Data", dataFile)
            Connections.Add(cn)
            If isNew Then cn.Execute(File.ReadAllText(Path.Combine(ProjectFolder, "Schema.sql")))
            For Each name As String In cn.TableNames()
                Dim dt As New DataTable(name, cn)
                DataTables.Add(dt)
                Tables.Add(New Table(name, dt))
            Next
            For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "0*.dll")
                Dim part As String = Path.GetFileNameWithoutExtension(f)
                If Not Parts.ContainsKey(part) Then Parts(part) = Assembly.LoadFrom(f).GetType("UserCode")
            Next
            RemoveHandler Application.ThreadException, AddressOf ShowError
            AddHandler Application.ThreadException, AddressOf ShowError
            Call_(GlobalPart, "AfterOpenProject", New Object() {})
        End Sub

        ' An error raised in the grid's own code inside the message loop is shown like a handler's.
        Private Sub ShowError(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
            MessageBox.Show(e.Exception.Message)
        End Sub

        Friend ReadOnly Property GlobalPart As String
            Get
                Return Project.DocumentElement.GetAttribute("Global")
            End Get
        End Property

        ' Names the parts that hold the events of a table or DataTable, from Project.xml.
        Friend Function PartsOf(ByVal kind As String, ByVal name As String) As String()
            For Each n As XmlElement In Project.DocumentElement.SelectNodes("Events")
                If n.GetAttribute(kind) = name Then Return n.GetAttribute("Parts").Split(","c)
            Next
            Return New String() {}
        End Function

        ' Calls a method of a part; an exception from the handler passes through unwrapped.
        Friend Function Call_(ByVal part As String, ByVal method As String, ByVal args As Object()) As Object
            Dim t As Type = Nothing
            If Not Parts.TryGetValue(part, t) Then Return Nothing
            Dim m As MethodInfo = t.GetMethod(method, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
            If m Is Nothing Then Return Nothing
            Try
                Return m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        Friend Sub CallHandler(ByVal handler As String, ByVal e As Object)
            Dim p As String() = handler.Split(":"c)
            If p.Length = 2 Then Handle(p(0), p(1), e) Else Handle(Project.DocumentElement.GetAttribute("Handlers"), handler, e)
        End Sub

        Friend Sub FireParts(ByVal parts As IEnumerable(Of String), ByVal method As String, ByVal e As Object)
            For Each p As String In parts
                Handle(p, method, e)
            Next
        End Sub

        ' The host shows what a handler throws in a message box and goes on.
        Private Sub Handle(ByVal part As String, ByVal method As String, ByVal e As Object)
            Try
                Call_(part, method, New Object() {e})
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Friend Function Nz(ByVal v As Object) As Object
            If TypeOf v Is DBNull Then Return Nothing
            Return v
        End Function
    End Module

    Public Class VarCollection
        Private ReadOnly Items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal name As String) As Object
            Get
                Dim v As Object = Nothing
                Items.TryGetValue(name, v)
                Return v
            End Get
            Set(ByVal value As Object)
                Items(name) = value
            End Set
        End Property

        Public Property Var(ByVal name As String) As Object
            Get
                Return Item(name)
            End Get
            Set(ByVal value As Object)
                Item(name) = value
            End Set
        End Property
    End Class

    Public Class FunctionCollection
        Public Function Execute(ByVal name As String, ByVal ParamArray args As Object()) As Object
            Return Call_(Project.DocumentElement.GetAttribute("Functions"), name, New Object() {args})
        End Function
    End Class

    Public Enum UserTypeEnum
        Normal
        Administrator
    End Enum

    Public Class UserInfo
        ''' <summary>
        ''' Every user is an administrator in this stub, whereas the host gives the type of the user
        ''' who logged on, so code that checks for a normal user never takes that branch here.
        ''' </summary>
        Public Property Type As UserTypeEnum = UserTypeEnum.Administrator
    End Class

    Public Enum BooleanEnum
        [Default]
        [True]
        [False]
    End Enum

    Public Enum TextAlignEnum
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum ChartTypeEnum
        Bar
        BarB
        Pie
        Doughnut
        Line
    End Enum

    Public Class SyscmdInfo
        Public ReadOnly Project As New ProjectCommands
        Public ReadOnly Column As New ColumnCommands
        Public ReadOnly Filter As New FilterCommands
    End Class

    Public Class ProjectCommands
        Public Sub [Exit](ByVal save As Boolean)
            If save Then DataTables.SaveAll()
            Forms.CloseAll()
            Application.Exit()
        End Sub

        ' Writes the current table's visible rows as tab-separated text beside the data file, named after the table.
        Public Sub ExportToExcel()
            Dim t As Table = CurrentTable
            Dim cols As New List(Of String)
            For Each c As Col In t.Cols
                If c.Visible Then cols.Add(c.Name)
            Next
            Dim lines As New List(Of String) From {String.Join(vbTab, cols)}
            For Each r As Row In t.Rows
                lines.Add(String.Join(vbTab, cols.ConvertAll(Function(c) CStr(r(c)))))
            Next
            File.WriteAllLines(Path.Combine(Path.GetDirectoryName(DataFile), t.Name & ".xls"), lines)
        End Sub
    End Class

    Public Class ColumnCommands
        Public Sub UnHide()
            CurrentTable.SetColVisibleWidth(Nothing)
        End Sub
    End Class

    ' The host's advanced filter dialog is not rebuilt: a plain stand-in.
    Public Class FilterCommands
        Public Sub Advanced()
        End Sub
    End Class

    Public Class Process
        Public Property File As String

        ' Hands the address to the desktop's opener, as the system shell would.
        Public Sub Start()
            System.Diagnostics.Process.Start("xdg-open", File)
        End Sub
    End Class

    Public Class ConnectionCollection
        Inherits List(Of Connection)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Connection
            Get
                Return Find(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    Public Class Connection
        Public ReadOnly Property Name As String
        Public ReadOnly Property SourceType As Integer = 0
        Friend ReadOnly Base As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(ByVal name As String, ByVal file As String)
            Me.Name = name
            Base = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
            Base.Open()
        End Sub

        Friend Sub Execute(ByVal sql As String)
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, Base)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function TableNames() As List(Of String)
            Dim names As New List(Of String)
            Using cmd As New Mono.Data.Sqlite.SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name", Base)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        names.Add(rd.GetString(0))
                    End While
                End Using
            End Using
            Return names
        End Function

        Friend Function Adapter(ByVal sql As String) As Mono.Data.Sqlite.SqliteDataAdapter
            Return New Mono.Data.Sqlite.SqliteDataAdapter(sql, Base)
        End Function
    End Class

    Public Class ControlEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Sender As Object

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object)
            Me.Form = form
            Me.Sender = sender
        End Sub
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Public Property KeyCode As Keys
        Public Property Cancel As Boolean

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal key As Keys)
            MyBase.New(form, sender)
            KeyCode = key
        End Sub
    End Class

    Public Class ControlKeyPressEventArgs
        Inherits ControlEventArgs
        Public Property KeyChar As Char

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal key As Char)
            MyBase.New(form, sender)
            KeyChar = key
        End Sub
    End Class

    Public Class FormattingEventArgs
        Inherits ControlEventArgs
        Public Property Value As Object
        Public Property Text As String

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal value As Object)
            MyBase.New(form, sender)
            Me.Value = value
            Text = CStr(value)
        End Sub
    End Class

    Public Class DropDownClosedEventArgs
        Inherits ControlEventArgs

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object)
            MyBase.New(form, sender)
        End Sub
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Property Node As WinForm.TreeNode

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal node As WinForm.TreeNode)
            MyBase.New(form, sender)
            Me.Node = node
        End Sub
    End Class

    Public Class StripItemEventArgs
        Inherits ControlEventArgs
        Public Property StripItem As ToolStripItem

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal item As ToolStripItem)
            MyBase.New(form, sender)
            StripItem = item
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form

        Public Sub New(ByVal form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class TableEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Table As Table

        Public Sub New(ByVal table As Table)
            Me.Table = table
            Form = table.Form
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public Property Row As Row
        Public Property Col As Col
        Public Property Cancel As Boolean

        Public Sub New(ByVal table As Table, ByVal row As Row, ByVal col As Col)
            MyBase.New(table)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Inherits TableEventArgs
        Public Property Cancel As Boolean

        Public Sub New(ByVal table As Table)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        Public Property Text As String
        Public Property Graphics As Graphics
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property MouseHover As Boolean
        Friend Drawing As Boolean
        Friend Paint As Action

        Public Sub New(ByVal table As Table, ByVal row As Row, ByVal col As Col, ByVal text As String, ByVal g As Graphics, ByVal bounds As Rectangle)
            MyBase.New(table, row, col)
            Me.Text = text
            Graphics = g
            X = bounds.X
            Y = bounds.Y
            Width = bounds.Width
            Height = bounds.Height
        End Sub

        Public Sub StartDraw()
            Drawing = True
            If Paint IsNot Nothing Then Paint()
        End Sub

        Public Sub EndDraw()
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits EventArgs
        Public Property DataTable As DataTable
        Public Property DataCol As DataCol
        Public Property DataRow As DataRow
        Public Property NewValue As Object

        Public Sub New(ByVal table As DataTable, ByVal col As DataCol, ByVal row As DataRow, ByVal value As Object)
            DataTable = table
            DataCol = col
            DataRow = row
            NewValue = value
        End Sub
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public Property DataTable As DataTable
        Public Property DataRow As DataRow
        Public Property Cancel As Boolean

        Public Sub New(ByVal table As DataTable, ByVal row As DataRow)
            DataTable = table
            DataRow = row
        End Sub
    End Class
End Namespace
