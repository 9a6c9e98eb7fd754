' Stand-in for the host platform's forms: windows built from Project.xml over System.Windows.Forms.
Imports System.IO
Imports System.Xml
Imports W = System.Windows.Forms

Namespace Foxtable

    Public Class FormCollection
        Private ReadOnly Items As New Dictionary(Of String, WinForm.Form)

        Default Public ReadOnly Property Item(ByVal name As String) As WinForm.Form
            Get
                If Not Items.ContainsKey(name) Then Items(name) = New WinForm.Form(name)
                Return Items(name)
            End Get
        End Property

        Friend Sub CloseAll()
            For Each f As WinForm.Form In Items.Values.ToList()
                If f.Name <> MainFormName Then f.Close()
            Next
            Item(MainFormName).Close()
        End Sub
    End Class

    Public Class CustomTreeNodeProperty
        Public Overridable Property Name As String
    End Class
End Namespace

Namespace Foxtable.WinForm

    Public Class ControlCollection
        Implements IEnumerable(Of Control)
        Private ReadOnly Form As Form

        Friend Sub New(ByVal form As Form)
            Me.Form = form
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Control
            Get
                Return Form.All(name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Control) Implements IEnumerable(Of Control).GetEnumerator
            Return Form.TopLevel.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Form
        Public ReadOnly Property Name As String
        Public Property BaseForm As W.Form
        Public Property DropDownBox As DropDownBox
        Friend ReadOnly All As New Dictionary(Of String, Control)
        Friend ReadOnly TopLevel As New List(Of Control)
        Private ReadOnly Def As XmlElement
        Private ReadOnly Handlers As New Dictionary(Of String, String)
        Private Shared ReadOnly EventNames As String() = {"Click", "DoubleClick", "Enter", "Leave", "TextChanged", "KeyPress", "KeyDown", "CheckedChanged", "SelectedIndexChanged", "ValueChanged", "AfterSelectNode", "DropDownClosed", "Formatting", "ItemClick"}

        Friend Sub New(ByVal name As String)
            Me.Name = name
            Def = Project.DocumentElement.SelectSingleNode("Form[@Name='" & name & "']")
            For Each a As XmlAttribute In Def.Attributes
                Handlers(a.Name) = a.Value
            Next
        End Sub

        Public ReadOnly Property Controls As ControlCollection
            Get
                Return New ControlCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return BaseForm IsNot Nothing
            End Get
        End Property

        Public Sub Open()
            Open(-1, -1)
        End Sub

        Public Sub Open(ByVal x As Integer, ByVal y As Integer)
            If Opened Then
                BaseForm.Activate()
                Return
            End If
            Build()
            If x >= 0 Then
                Dim screen As Rectangle = W.Screen.PrimaryScreen.WorkingArea
                BaseForm.StartPosition = FormStartPosition.Manual
                BaseForm.Location = New Point(Math.Min(x, screen.Right - BaseForm.Width), Math.Min(y, screen.Bottom - BaseForm.Height))
            End If
            Show()
        End Sub

        Friend Sub OpenDropDown(ByVal box As DropDownBox)
            If Opened Then Close()
            DropDownBox = box
            Build()
            BaseForm.StartPosition = FormStartPosition.Manual
            BaseForm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            BaseForm.Location = box.Base.PointToScreen(New Point(0, box.Base.Height))
            Show()
            box.Base.FindForm().Activate()
            box.Base.Focus()
        End Sub

        Private Sub Show()
            FireForm("AfterLoad")
            BaseForm.Show()
            FireForm("Shown")
        End Sub

        Public Sub Close()
            If Opened Then BaseForm.Close()
        End Sub

        Private Sub FireForm(ByVal evt As String)
            If Handlers.ContainsKey(evt) Then CallHandler(Handlers(evt), New FormEventArgs(Me))
        End Sub

        Private Sub Build()
            All.Clear()
            TopLevel.Clear()
            BaseForm = New W.Form With {.Text = If(Def.GetAttribute("Text"), Name), .Size = New Size(Val(Def.GetAttribute("Width")), Val(Def.GetAttribute("Height"))), .Font = New Font("Noto Sans CJK SC", 9)}
            Dim root As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            BaseForm.Controls.Add(root)
            AddChildren(Def, root, True)
            AddHandler BaseForm.FormClosed, AddressOf Closed
            For Each g As C1.Win.C1FlexGrid.C1FlexGrid In Grids
                g.Table.Fire("CurrentChanged", New TableEventArgs(g.Table))
            Next
        End Sub

        Private ReadOnly Property Grids As List(Of C1.Win.C1FlexGrid.C1FlexGrid)
            Get
                Return All.Values.Select(Function(c) c.Base).OfType(Of C1.Win.C1FlexGrid.C1FlexGrid).ToList()
            End Get
        End Property

        Private Sub Closed(ByVal sender As Object, ByVal e As EventArgs)
            FireForm("AfterClose")
            For Each g As C1.Win.C1FlexGrid.C1FlexGrid In Grids
                g.Parent.Controls.Remove(g)
            Next
            BaseForm = Nothing
            If Name = MainFormName Then DataTables.SaveAll()
            If DropDownBox IsNot Nothing Then
                Dim box As DropDownBox = DropDownBox
                DropDownBox = Nothing
                box.Fire("DropDownClosed", New DropDownClosedEventArgs(box.Form, box))
            End If
        End Sub

        Private Sub AddChildren(ByVal parent As XmlElement, ByVal container As W.Control, ByVal top As Boolean)
            For Each el As XmlElement In parent.ChildNodes.OfType(Of XmlElement)()
                If el.Name = "Item" Then Continue For
                If el.Name = "Page" Then
                    Dim page As New TabPage(el.GetAttribute("Text"))
                    Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
                    page.Controls.Add(flow)
                    container.Controls.Add(page)
                    AddChildren(el, flow, False)
                    Continue For
                End If
                Dim c As Control = Make(el)
                c.Name = el.GetAttribute("Name")
                If TypeOf c Is Menu Then BaseForm.Controls.Add(c.Base) Else container.Controls.Add(c.Base)
                All(c.Name) = c
                If top Then TopLevel.Add(c)
                AddChildren(el, c.Inner, False)
                Dim events = el.Attributes.OfType(Of XmlAttribute).Where(Function(a) EventNames.Contains(a.Name)).ToList()
                events.ForEach(Sub(a) c.Handlers(a.Name) = a.Value)
                c.Setup(el)
                events.ForEach(Sub(a) c.Hook(a.Name))
            Next
        End Sub

        Private Function Make(ByVal el As XmlElement) As Control
            Select Case el.Name
                Case "Button" : Return New Button(Me, New W.Button With {.AutoSize = True})
                Case "TextBox" : Return New TextBox(Me, New W.TextBox)
                Case "ComboBox" : Return New ComboBox(Me, New W.ComboBox)
                Case "NumericComboBox" : Return New NumericComboBox(Me, New W.ComboBox)
                Case "DateTimePicker" : Return New DateTimePicker(Me, New W.DateTimePicker With {.ShowCheckBox = True, .Format = DateTimePickerFormat.Short})
                Case "CheckBox" : Return New Control(Me, New W.CheckBox With {.AutoSize = True})
                Case "RadioButton" : Return New Control(Me, New W.RadioButton With {.AutoSize = True})
                Case "Label" : Return New Control(Me, New W.Label With {.AutoSize = True})
                Case "Panel" : Return New Control(Me, New FlowLayoutPanel With {.Size = New Size(200, 400)})
                Case "TabControl" : Return New TabControl(Me, New W.TabControl With {.Size = New Size(900, 560)})
                Case "TreeView" : Return New TreeView(Me, New W.TreeView With {.Size = New Size(180, 400), .HideSelection = False})
                Case "ListView" : Return New ListView(Me, New W.ListView With {.Size = New Size(190, 390)})
                Case "DropDownBox" : Return New DropDownBox(Me, New W.TextBox)
                Case "Chart" : Return New Chart(Me, New W.Panel With {.Size = New Size(400, 300), .BorderStyle = BorderStyle.FixedSingle})
                Case "Menu" : Return New Menu(Me, New MenuStrip)
                Case "Table" : Return MakeTable(el)
            End Select
            Throw New ArgumentException(el.Name)
        End Function

        Private Function MakeTable(ByVal el As XmlElement) As Control
            Dim name As String = el.GetAttribute("Name")
            Dim t As Table
            If el.GetAttribute("Main") = "True" Then
                t = Tables(name)
            Else
                Dim source As DataTable = If(el.HasAttribute("DataTable"), DataTables(el.GetAttribute("DataTable")), New DataTable(Me.Name & "_" & name, New System.Data.DataTable))
                t = New Table(Me.Name & "_" & name, source)
                If el.HasAttribute("Sql") Then t.Fill(el.GetAttribute("Sql"), Connections(0).Name, True)
                Tables.Add(t)
            End If
            t.Form = Me
            Return New Control(Me, t.Grid)
        End Function
    End Class

    Public Class Control
        Public ReadOnly Property Form As Form
        Public ReadOnly Base As W.Control
        Friend ReadOnly Handlers As New Dictionary(Of String, String)
        Private Raw As Object
        Private Bound As String()
        Private Updating As Boolean
        Private Typed As Boolean

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            Me.Form = form
            Me.Base = base
        End Sub

        Friend Overridable ReadOnly Property Inner As W.Control
            Get
                Return Base
            End Get
        End Property

        Friend Overridable Sub Setup(ByVal el As XmlElement)
            Base.Name = el.GetAttribute("Name")
            If el.HasAttribute("Text") Then Base.Text = el.GetAttribute("Text")
            If el.HasAttribute("Width") Then Base.Width = Val(el.GetAttribute("Width"))
            If el.HasAttribute("Height") Then Base.Height = Val(el.GetAttribute("Height"))
            If el.GetAttribute("Visible") = "False" Then Base.Visible = False
            If el.GetAttribute("FlowBreak") = "True" Then CType(Base.Parent, FlowLayoutPanel).SetFlowBreak(Base, True)
            If el.GetAttribute("Checked") = "True" Then Checked = True
            If el.HasAttribute("List") Then CallByName(Me, "ComboList", CallType.Let, el.GetAttribute("List"))
            If el.HasAttribute("Value") Then Value = el.GetAttribute("Value")
            If el.HasAttribute("Bind") Then
                Bound = el.GetAttribute("Bind").Split("."c)
                Dim t As Table = Tables(Bound(0))
                AddHandler t.Source.CurrentItemChanged, AddressOf Refresh
                AddHandler t.Source.ListChanged, AddressOf Refresh
                AddHandler Base.Disposed, Sub()
                                              RemoveHandler t.Source.CurrentItemChanged, AddressOf Refresh
                                              RemoveHandler t.Source.ListChanged, AddressOf Refresh
                                          End Sub
                Refresh()
            End If
            ' What the user types becomes the value once the box is left.
            If Bound IsNot Nothing OrElse Handlers.ContainsKey("Formatting") Then
                AddHandler Base.TextChanged, Sub() Typed = True
                AddHandler Base.Validated, Sub() If Typed Then Value = GetValue()
            End If
        End Sub

        Private Sub Refresh()
            Dim r As Row = Tables(Bound(0)).Current
            Updating = True
            Value = If(r Is Nothing, Nothing, r(Bound(1)))
            Updating = False
        End Sub

        Friend Sub Hook(ByVal evt As String)
            Select Case evt
                Case "KeyDown"
                    AddHandler Base.KeyDown, Sub(s, e)
                                                 Dim a As New ControlKeyEventArgs(Form, Me, e.KeyCode)
                                                 Fire(evt, a)
                                                 e.Handled = a.Cancel
                                             End Sub
                Case "KeyPress"
                    AddHandler Base.KeyPress, Sub(s, e) Fire(evt, New ControlKeyPressEventArgs(Form, Me, e.KeyChar))
                Case "Formatting", "DropDownClosed", "ItemClick", "AfterSelectNode"
                Case Else
                    Dim info = Base.GetType().GetEvent(If(evt = "ValueChanged", "TextChanged", evt))
                    info.AddEventHandler(Base, New EventHandler(Sub(s, e) Fire(evt, New ControlEventArgs(Form, Me))))
            End Select
        End Sub

        Friend Sub Fire(ByVal evt As String, ByVal e As Object)
            If Handlers.ContainsKey(evt) Then CallHandler(Handlers(evt), e)
        End Sub

        Public Property Name As String
            Get
                Return Base.Name
            End Get
            Set(ByVal value As String)
                Base.Name = value
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return Base.Text
            End Get
            Set(ByVal value As String)
                Base.Text = value
            End Set
        End Property

        ' A control with a Formatting handler keeps the raw value and shows the handler's text.
        Public Property Value As Object
            Get
                If Handlers.ContainsKey("Formatting") Then Return Raw
                Return GetValue()
            End Get
            Set(ByVal value As Object)
                Raw = value
                If Handlers.ContainsKey("Formatting") Then
                    Dim e As New FormattingEventArgs(Form, Me, value)
                    Fire("Formatting", e)
                    SetValue(e.Text)
                Else
                    SetValue(value)
                End If
                If Bound IsNot Nothing AndAlso Not Updating AndAlso Tables(Bound(0)).Current IsNot Nothing Then Tables(Bound(0)).Current(Bound(1)) = value
                Typed = False
            End Set
        End Property

        Protected Overridable Function GetValue() As Object
            If TypeOf Base Is W.CheckBox OrElse TypeOf Base Is W.RadioButton Then Return Checked
            Return Base.Text
        End Function

        Protected Overridable Sub SetValue(ByVal value As Object)
            Base.Text = CStr(value)
        End Sub

        Public Property Enabled As Boolean
            Get
                Return Base.Enabled
            End Get
            Set(ByVal value As Boolean)
                Base.Enabled = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Base.Visible
            End Get
            Set(ByVal value As Boolean)
                Base.Visible = value
            End Set
        End Property

        Public Property [ReadOnly] As BooleanEnum
            Get
                Return If(CType(Base, Object).ReadOnly, BooleanEnum.True, BooleanEnum.False)
            End Get
            Set(ByVal value As BooleanEnum)
                CType(Base, Object).ReadOnly = (value = BooleanEnum.True)
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return CType(Base, Object).Checked
            End Get
            Set(ByVal value As Boolean)
                CType(Base, Object).Checked = value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return Base.Font
            End Get
            Set(ByVal value As Font)
                Base.Font = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Base.ForeColor
            End Get
            Set(ByVal value As Color)
                Base.ForeColor = value
            End Set
        End Property
    End Class

    Public Class Button
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Public Sub PerformClick()
            Fire("Click", New ControlEventArgs(Form, Me))
        End Sub
    End Class

    Public Class TextBox
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Public Sub SelectAll()
            CType(Base, W.TextBox).SelectAll()
        End Sub
    End Class

    Public Class ComboBox
        Inherits Control
        Private Items As List(Of DataRow)

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Private ReadOnly Property Box As W.ComboBox
            Get
                Return Base
            End Get
        End Property

        Friend Overrides Sub Setup(ByVal el As XmlElement)
            If el.HasAttribute("ListFrom") Then
                Dim src As String() = el.GetAttribute("ListFrom").Split("."c)
                Items = DataTables(src(0)).Select("")
                For Each r As DataRow In Items
                    Box.Items.Add(CStr(r(src(1))))
                Next
            End If
            MyBase.Setup(el)
        End Sub

        Public Property ComboList As String
            Get
                Return String.Join("|", Box.Items.Cast(Of Object))
            End Get
            Set(ByVal value As String)
                Box.Items.Clear()
                Box.Items.AddRange(value.Split("|"c))
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return Box.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                Box.SelectedIndex = value
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                If Items IsNot Nothing AndAlso Box.SelectedIndex >= 0 Then Return Items(Box.SelectedIndex)
                Return Box.SelectedItem
            End Get
        End Property

        Protected Overrides Sub SetValue(ByVal value As Object)
            Dim i As Integer = Box.FindStringExact(CStr(value))
            If i >= 0 Then Box.SelectedIndex = i Else Box.Text = CStr(value)
        End Sub
    End Class

    Public Class NumericComboBox
        Inherits ComboBox

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Protected Overrides Function GetValue() As Object
            If Base.Text = "" Then Return Nothing
            Return Val(Base.Text)
        End Function
    End Class

    Public Class DateTimePicker
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Protected Overrides Function GetValue() As Object
            Dim p As W.DateTimePicker = Base
            If Not p.Checked Then Return Nothing
            Return p.Value.Date
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            Dim p As W.DateTimePicker = Base
            If value IsNot Nothing Then p.Value = CDate(value)
            p.Checked = value IsNot Nothing
        End Sub
    End Class

    Public Class TabControl
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return CType(Base, W.TabControl).SelectedIndex
            End Get
            Set(ByVal value As Integer)
                CType(Base, W.TabControl).SelectedIndex = value
            End Set
        End Property
    End Class

    Public Class TreeNode
        Inherits CustomTreeNodeProperty
        Friend ReadOnly Base As W.TreeNode

        Friend Sub New(ByVal base As W.TreeNode)
            Me.Base = base
            base.Tag = Me
        End Sub

        Public Overrides Property Name As String
            Get
                Return Base.Name
            End Get
            Set(ByVal value As String)
                Base.Name = value
            End Set
        End Property

        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(Base.Nodes)
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return Base.Level
            End Get
        End Property

        Public Sub Delete()
            Base.Remove()
        End Sub
    End Class

    Public Class TreeNodeCollection
        Private ReadOnly Base As W.TreeNodeCollection

        Friend Sub New(ByVal base As W.TreeNodeCollection)
            Me.Base = base
        End Sub

        Public Function Add(ByVal name As String, ByVal text As String, Optional ByVal image As String = "") As TreeNode
            Return New TreeNode(Base.Add(name, text, image))
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As TreeNode
            Get
                Return Base(index).Tag
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Base.Count
            End Get
        End Property

        Public Sub Clear()
            Base.Clear()
        End Sub
    End Class

    Public Class TreeView
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
            AddHandler Tree.AfterSelect, Sub(s, e) Fire("AfterSelectNode", New TreeViewEventArgs(form, Me, e.Node.Tag))
        End Sub

        Private ReadOnly Property Tree As W.TreeView
            Get
                Return Base
            End Get
        End Property

        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(Tree.Nodes)
            End Get
        End Property

        Public Property SelectedNode As TreeNode
            Get
                Return If(Tree.SelectedNode Is Nothing, Nothing, Tree.SelectedNode.Tag)
            End Get
            Set(ByVal value As TreeNode)
                Tree.SelectedNode = value.Base
            End Set
        End Property

        Public Sub ExpandAll()
            Tree.ExpandAll()
        End Sub

        Public Sub StopRedraw()
            Tree.BeginUpdate()
        End Sub

        Public Sub ResumeRedraw()
            Tree.EndUpdate()
        End Sub
    End Class

    Public Class ListViewGroup
        Friend ReadOnly Base As New W.ListViewGroup

        Public Property Name As String
            Get
                Return Base.Name
            End Get
            Set(ByVal value As String)
                Base.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Base.Header
            End Get
            Set(ByVal value As String)
                Base.Header = value
            End Set
        End Property
    End Class

    Public Class ListViewRow
        Friend ReadOnly Base As New W.ListViewItem
        Public Property Tag As Object

        Friend Sub New()
            Base.Tag = Me
        End Sub

        Public Property Name As String
            Get
                Return Base.Name
            End Get
            Set(ByVal value As String)
                Base.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Base.Text
            End Get
            Set(ByVal value As String)
                Base.Text = value
            End Set
        End Property

        Public Property ImageKey As String
            Get
                Return Base.ImageKey
            End Get
            Set(ByVal value As String)
                Base.ImageKey = value
            End Set
        End Property

        Public Property Group As String
            Get
                Return If(Base.Group Is Nothing, Nothing, Base.Group.Name)
            End Get
            Set(ByVal value As String)
                Base.Group = Base.ListView.Groups(value)
            End Set
        End Property
    End Class

    Public Class ListViewGroups
        Private ReadOnly View As W.ListView

        Friend Sub New(ByVal view As W.ListView)
            Me.View = view
        End Sub

        Public Sub Clear()
            View.Groups.Clear()
        End Sub

        Public Function Add() As ListViewGroup
            Dim g As New ListViewGroup
            View.Groups.Add(g.Base)
            Return g
        End Function
    End Class

    Public Class ListViewRows
        Inherits List(Of ListViewRow)
        Private ReadOnly View As W.ListView

        Friend Sub New(ByVal view As W.ListView)
            MyBase.New(view.Items.Cast(Of W.ListViewItem).Select(Function(i) CType(i.Tag, ListViewRow)))
            Me.View = view
        End Sub

        Public Overloads Sub Clear()
            View.Items.Clear()
        End Sub

        Public Overloads Function Add() As ListViewRow
            Dim r As New ListViewRow
            View.Items.Add(r.Base)
            Return r
        End Function
    End Class

    Public Class ListViewImages
        Private ReadOnly View As W.ListView

        Friend Sub New(ByVal view As W.ListView)
            Me.View = view
        End Sub

        Public Sub Clear()
            View.LargeImageList = New ImageList With {.ImageSize = LargeSize}
        End Sub

        Public Property LargeSize As Size
            Get
                Return If(View.LargeImageList Is Nothing, New Size(32, 32), View.LargeImageList.ImageSize)
            End Get
            Set(ByVal value As Size)
                View.LargeImageList = New ImageList With {.ImageSize = value}
            End Set
        End Property

        ' Missing art is a placeholder: a key without a file gets a blank image.
        Public Sub AddLargeImage(ByVal key As String, ByVal file As String)
            Dim p As String = Path.Combine(ProjectFolder, "Images", file)
            View.LargeImageList.Images.Add(key, If(IO.File.Exists(p), Image.FromFile(p), New Bitmap(LargeSize.Width, LargeSize.Height)))
        End Sub
    End Class

    Public Class ListView
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
            View.MultiSelect = False
        End Sub

        Private ReadOnly Property View As W.ListView
            Get
                Return Base
            End Get
        End Property

        Public ReadOnly Property Groups As ListViewGroups
            Get
                Return New ListViewGroups(View)
            End Get
        End Property

        Public ReadOnly Property Rows As ListViewRows
            Get
                Return New ListViewRows(View)
            End Get
        End Property

        Public ReadOnly Property Images As ListViewImages
            Get
                Return New ListViewImages(View)
            End Get
        End Property

        Public ReadOnly Property Current As ListViewRow
            Get
                If View.SelectedItems.Count = 0 Then Return Nothing
                Return View.SelectedItems(0).Tag
            End Get
        End Property
    End Class

    Public Class DropDownBox
        Inherits Control
        Public Property DropFormName As String
        Private Dropped As Form

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub

        Friend Overrides Sub Setup(ByVal el As XmlElement)
            DropFormName = el.GetAttribute("DropForm")
            MyBase.Setup(el)
        End Sub

        Public ReadOnly Property DroppedDown As Boolean
            Get
                Return Dropped IsNot Nothing AndAlso Dropped.DropDownBox Is Me
            End Get
        End Property

        Public Sub OpenDropDown()
            Dropped = Forms(DropFormName)
            Dropped.OpenDropDown(Me)
        End Sub

        Public Sub CloseDropdown()
            If DroppedDown Then Dropped.Close()
        End Sub
    End Class

    Public Class Menu
        Inherits Control

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
            AddHandler CType(base, MenuStrip).ItemClicked, Sub(s, e) Fire("ItemClick", New StripItemEventArgs(form, Me, e.ClickedItem))
        End Sub

        Friend Overrides Sub Setup(ByVal el As XmlElement)
            For Each i As XmlElement In el.SelectNodes("Item")
                CType(Base, MenuStrip).Items.Add(i.GetAttribute("Name")).Name = i.GetAttribute("Name")
            Next
            Base.Name = el.GetAttribute("Name")
        End Sub
    End Class

    ' The chart keeps its type, data source and series; drawing it is left to a renderer that is not rebuilt.
    Public Class Chart
        Inherits Control
        Public Property ChartType As ChartTypeEnum
        Public Property DataSource As String
        Public Property LegendVisible As Boolean
        Public Property InVerted As Boolean
        Public Property VisualEffect As Boolean
        Public ReadOnly AxisX As New ChartAxis
        Public ReadOnly AxisY As New ChartAxis
        Public ReadOnly SeriesList As New ChartSeriesList

        Public Sub New(ByVal form As Form, ByVal base As W.Control)
            MyBase.New(form, base)
        End Sub
    End Class

    Public Class ChartAxis
        ''' <summary>
        ''' Empty body in this stub: the axis keeps no value labels, so the call does nothing,
        ''' whereas the chart control this class imitates removes the value labels set on that axis.
        ''' </summary>
        Public Sub ClearValueLabel()
        End Sub
    End Class

    Public Class ChartSeriesList
        Inherits List(Of ChartSeries)

        Public Overloads Function Add() As ChartSeries
            Dim s As New ChartSeries
            MyBase.Add(s)
            Return s
        End Function
    End Class

    Public Class ChartSeries
        Public ReadOnly X As New ChartData
        Public ReadOnly Y As New ChartData
        Public Property Text As String
        Public Property Offset As Integer
        Public Property DataLabelText As String

        Public Property Length As Integer
            Get
                Return Y.Values.Count
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve Y.Values(value - 1)
            End Set
        End Property
    End Class

    Public Class ChartData
        Public Property DataField As String
        Friend Values As Object() = {}

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Values(index)
            End Get
            Set(ByVal value As Object)
                Values(index) = value
            End Set
        End Property
    End Class
End Namespace
