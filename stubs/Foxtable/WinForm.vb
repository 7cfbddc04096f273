' Stand-in for the host's forms: each form is built from the project's Forms.txt as a real Windows
' Forms window; its controls are wrapped as the host's controls, and each event runs the handlers
' that the definition names (by method name, in the parts).
'   Form <name> [text=..] [size=w,h] [modal] [on.<Event>=Handler[,Handler]]
'   <Type> <name> [in=parent[.page]] [at=x,y,w,h | dock=Fill|Top|Left|Right|Bottom] [text=..]
'          [bind=Table.Column | bind=Table] [list=pa_type] [items=name:text[:Handler],..] [hidden] [on.<Event>=..]
Imports System.Reflection
Imports WF = System.Windows.Forms

Namespace Foxtable

    Public Class FormList
        Friend Items As New Dictionary(Of String, WinForm.Form)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As WinForm.Form
            Get
                If Not Items.ContainsKey(name) OrElse Items(name).Base.IsDisposed Then Items(name) = Build(name)
                Return Items(name)
            End Get
        End Property

        Private Shared Function Build(name As String) As WinForm.Form
            Dim form As WinForm.Form = Nothing
            For Each line In IO.File.ReadAllLines(ProjectPath & "Forms.txt")
                Dim words = line.Split(" "c)
                If words.Length < 2 OrElse line.StartsWith("#") Then Continue For
                Dim o = words.Skip(2).Select(Function(w) w.Split({"="c}, 2)).ToDictionary(Function(p) p(0), Function(p) If(p.Length > 1, p(1), ""))
                Dim opt = Function(key As String) If(o.ContainsKey(key), o(key), Nothing)
                If words(0) = "Form" Then
                    If form IsNot Nothing Then Exit For
                    If words(1) <> name Then Continue For
                    Dim size = (If(opt("size"), "800,600")).Split(","c)
                    form = New WinForm.Form With {.Name = name, .Modal = o.ContainsKey("modal"),
                        .Base = New WF.Form With {.Name = name, .Text = opt("text"), .Width = size(0), .Height = size(1), .StartPosition = FormStartPosition.CenterScreen}}
                    form.Base.Tag = form
                    Bind(form, form.Base, form, o)
                    Continue For
                End If
                If form Is Nothing Then Continue For
                Dim ctl = Make(form, words(0), words(1), o, opt)
                Dim parent As WF.Control = form.Base
                If o.ContainsKey("in") Then
                    Dim p = opt("in").Split("."c)
                    parent = ControlList.Find(form.Base, p(0))
                    If TypeOf parent Is WF.TabControl Then parent = CType(parent, WF.TabControl).TabPages(p(1))
                    If TypeOf parent Is WF.SplitContainer Then parent = If(p(1) = "1", CType(parent, WF.SplitContainer).Panel1, CType(parent, WF.SplitContainer).Panel2)
                End If
                parent.Controls.Add(ctl.Base)
                ctl.Base.BringToFront()
                Bind(form, ctl.Base, ctl, o)
            Next
            If form Is Nothing Then Throw New ArgumentException("No form " & name)
            Return form
        End Function

        Private Shared Function Make(form As WinForm.Form, type As String, name As String, o As Dictionary(Of String, String), opt As Func(Of String, String)) As Object
            Dim ctl As Object = Activator.CreateInstance(GetType(FormList).Assembly.GetType("Foxtable.WinForm." & type))
            ctl.Base = ctl.CreateBase()
            ctl.Base.Name = name
            ctl.Base.Tag = ctl
            ctl.Form = form
            If o.ContainsKey("text") Then ctl.Base.Text = opt("text")
            If o.ContainsKey("at") Then
                Dim r = opt("at").Split(","c).Select(Function(v) CInt(v)).ToArray()
                ctl.Base.Bounds = New Rectangle(r(0), r(1), r(2), r(3))
            End If
            If o.ContainsKey("dock") Then ctl.Base.Dock = [Enum].Parse(GetType(DockStyle), opt("dock"))
            If o.ContainsKey("hidden") Then ctl.Base.Visible = False
            If o.ContainsKey("items") Then
                For Each entry In opt("items").Split(","c)
                    Dim p = entry.Split(":"c)
                    If TypeOf ctl.Base Is WF.ToolStrip Then
                        Dim button As ToolStripItem = If(TypeOf ctl.Base Is WF.StatusStrip, New ToolStripStatusLabel(p(1)), New ToolStripButton(p(1)))
                        button.Name = p(0)
                        CType(ctl.Base, WF.ToolStrip).Items.Add(button)
                        If p.Length > 2 Then Bind(form, button, button, New Dictionary(Of String, String) From {{"on.Click", p(2)}})
                    Else
                        CType(ctl.Base, WF.TabControl).TabPages.Add(p(0), p(1))
                    End If
                Next
            End If
            If o.ContainsKey("list") Then ctl.Base.Items.AddRange(DataTables("sys_Paramters").Select("pa_type = '" & opt("list") & "'").Select(Function(r) r("pa_value")).ToArray())
            If o.ContainsKey("bind") Then
                Dim b = opt("bind").Split("."c)
                If b.Length = 1 Then
                    ctl.Table = Tables(b(0))
                Else
                    ctl.Base.DataBindings.Add("Text", Tables(b(0)).Source, b(1), True, DataSourceUpdateMode.OnPropertyChanged, "")
                    AddHandler CType(ctl.Base, WF.Control).Disposed, Sub(s, e) CType(s, WF.Control).DataBindings.Clear()
                End If
            End If
            If TypeOf ctl Is WinForm.Table Then ctl.Attach()
            Return ctl
        End Function

        ''' <summary>Joins each on.Event=Handler of a definition to the control's event.</summary>
        Private Shared Sub Bind(form As WinForm.Form, target As Object, sender As Object, o As Dictionary(Of String, String))
            For Each pair In o.Where(Function(p) p.Key.StartsWith("on."))
                If pair.Key = "on.ItemClicked" Then
                    ' An item's own Click is what a click and PerformClick both raise.
                    For Each item As ToolStripItem In CType(target, WF.ToolStrip).Items
                        Bind(form, item, sender, New Dictionary(Of String, String) From {{"on.Click", pair.Value}})
                    Next
                    Continue For
                End If
                Dim ev = target.GetType().GetEvent(pair.Key.Substring(3))
                Dim handler As New Handler With {.Form = form, .Sender = sender, .Names = pair.Value.Split(","c)}
                ev.AddEventHandler(target, [Delegate].CreateDelegate(ev.EventHandlerType, handler, GetType(Handler).GetMethod("Fire")))
            Next
        End Sub
    End Class

    Friend Class Handler
        Public Form As WinForm.Form, Sender As Object, Names As String()
        Public Sub Fire(s As Object, args As EventArgs)
            If Form.Base.Disposing OrElse Form.Base.IsDisposed Then Return
            ' A control inside a panel looks up names in its panel first.
            Dim scope As WF.Control = If(TypeOf Sender Is WinForm.Control, CType(Sender, WinForm.Control).Base.Parent, Nothing)
            Dim view = If(TypeOf scope Is WF.Panel AndAlso Not TypeOf scope Is WF.TabPage AndAlso Not TypeOf scope Is SplitterPanel,
                New WinForm.Form With {.Name = Form.Name, .Base = Form.Base, .Modal = Form.Modal, .Scope = scope}, Form)
            For Each name In Names
                Run(Nothing, name, Function(t)
                                       Dim e As FormEventArgs = Activator.CreateInstance(t)
                                       e.Form = view
                                       If TypeOf e Is ControlEventArgs Then CType(e, ControlEventArgs).Sender = Sender
                                       If TypeOf e Is StripItemEventArgs Then CType(e, StripItemEventArgs).StripItem = s
                                       Return e
                                   End Function)
            Next
        End Sub
    End Class

    Public Class ControlList
        Implements IEnumerable
        Friend Form As WinForm.Form
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                For Each root In {Form.Scope, Form.Base}.Where(Function(r) r IsNot Nothing)
                    Dim found = Find(root, name)
                    If found IsNot Nothing Then Return found.Tag
                Next
                Throw New ArgumentException("No control " & name & " on " & Form.Name)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return All(Form.Base).Select(Function(c) c.Tag).Where(Function(t) TypeOf t Is WinForm.Control).GetEnumerator()
        End Function
        ''' <summary>The control of that name nearest to the root (breadth first).</summary>
        Friend Shared Function Find(root As WF.Control, name As String) As WF.Control
            Dim level = root.Controls.Cast(Of WF.Control).ToList()
            Do While level.Count > 0
                Dim hit = level.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
                If hit IsNot Nothing Then Return hit
                level = level.SelectMany(Function(c) c.Controls.Cast(Of WF.Control)).ToList()
            Loop
            Return Nothing
        End Function
        Private Shared Function All(c As WF.Control) As IEnumerable(Of WF.Control)
            Return c.Controls.Cast(Of WF.Control).SelectMany(Function(x) {x}.Concat(All(x)))
        End Function
    End Class

End Namespace

Namespace Foxtable.WinForm

    Public Class Form
        Public Property Name As String
        Public Base As WF.Form
        Friend Modal As Boolean
        Friend Scope As WF.Control
        Public Property TootlTipTitle As String

        ''' <summary>A control by name (in the scope first), or all controls when enumerated.</summary>
        Public ReadOnly Property Controls As ControlList
            Get
                Return New ControlList With {.Form = Me}
            End Get
        End Property

        Public Function Strips(name As String) As WinForm.Strip
            Return Controls(name)
        End Function

        Public Property Text As String
            Get
                Return Base.Text
            End Get
            Set(value As String)
                Base.Text = value
            End Set
        End Property

        ''' <summary>Shows the window; a modal form waits until it is closed, and is then done with.</summary>
        Public Sub Open(Optional x As Integer = 0, Optional y As Integer = 0)
            ' x and y are not used in this stub, so the window always opens centred on the screen
            ' (the StartPosition that Build sets), whereas the host's Open places the window at
            ' the position they give.
            If Not Modal Then
                Base.Show()
                Base.Activate()
                Return
            End If
            Base.ShowDialog()
            Base.Dispose()
        End Sub

        Public Sub Close()
            Base.Close()
        End Sub
    End Class

    ''' <summary>A host control around a real Windows Forms control (BaseControl).</summary>
    Public Class Control
        Public Base As Object
        Public Property Form As Form
        Public Overridable Function CreateBase() As Object
            Return Activator.CreateInstance(GetType(WF.Control).Assembly.GetType("System.Windows.Forms." & [GetType]().Name))
        End Function
        Public ReadOnly Property BaseControl As Object
            Get
                Return Base
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Base.Name
            End Get
        End Property
        Public Property Text As String
            Get
                Return Base.Text
            End Get
            Set(value As String)
                Base.Text = value
            End Set
        End Property
        Public Property Value As Object
            Get
                Return Base.Text
            End Get
            Set(value As Object)
                Base.Text = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Base.Visible
            End Get
            Set(value As Boolean)
                Base.Visible = value
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return Base.Enabled
            End Get
            Set(value As Boolean)
                Base.Enabled = value
            End Set
        End Property
        Public Sub [Select]()
            Base.Select()
        End Sub
    End Class

    Public Class TextBox
        Inherits Control
        Public Overrides Function CreateBase() As Object
            Return New StyledTextBox
        End Function
    End Class

    Public Class ComboBox
        Inherits Control
        Public Overrides Function CreateBase() As Object
            Return New StyledComboBox
        End Function
        Public ReadOnly Property Items As WF.ComboBox.ObjectCollection
            Get
                Return Base.Items
            End Get
        End Property
        ''' <summary>The list offered, joined by "|".</summary>
        Public WriteOnly Property ComboList As String
            Set(value As String)
                Items.Clear()
                Items.AddRange(value.Split("|"c))
            End Set
        End Property
    End Class

    Public Class Button
        Inherits Control
        Public Overrides Function CreateBase() As Object
            Return New StyledButton
        End Function
        Public Sub PerformClick()
            Base.PerformClick()
        End Sub
    End Class

    Public Class TabControl
        Inherits Control
        Public Overrides Function CreateBase() As Object
            Return New StyledTabControl
        End Function
        Public Property SelectedIndex As Integer
            Get
                Return Base.SelectedIndex
            End Get
            Set(value As Integer)
                Base.SelectedIndex = value
            End Set
        End Property
        Public WriteOnly Property ShowTabs As Boolean
            Set(value As Boolean)
                Base.Appearance = If(value, TabAppearance.Normal, TabAppearance.FlatButtons)
                Base.ItemSize = If(value, New Size(60, 20), New Size(0, 1))
                Base.SizeMode = TabSizeMode.Fixed
            End Set
        End Property
    End Class

    Public Class Label
        Inherits Control
    End Class
    Public Class Panel
        Inherits Control
    End Class
    Public Class DateTimePicker
        Inherits Control
    End Class
    Public Class CheckedComboBox
        Inherits Control
    End Class
    Public Class TopicBar
        Inherits Control
    End Class

    Public Class CheckBox
        Inherits Control
        Public Property Checked As Boolean
            Get
                Return Base.Checked
            End Get
            Set(value As Boolean)
                Base.Checked = value
            End Set
        End Property
    End Class

    Public Class SplitContainer
        Inherits Control
        Public Property SplitterDistance As Integer
            Get
                Return Base.SplitterDistance
            End Get
            Set(value As Integer)
                Base.SplitterDistance = value
            End Set
        End Property
    End Class

    Public Class ListBox
        Inherits Control
        Public ReadOnly Property Items As WF.ListBox.ObjectCollection
            Get
                Return Base.Items
            End Get
        End Property
        Public Property SelectedIndex As Integer
            Get
                Return Base.SelectedIndex
            End Get
            Set(value As Integer)
                Base.SelectedIndex = value
            End Set
        End Property
        Public ReadOnly Property SelectedValue As Object
            Get
                Return Base.SelectedItem
            End Get
        End Property
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property Minimum As Integer
            Get
                Return Base.Minimum
            End Get
            Set(value As Integer)
                Base.Minimum = value
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return Base.Maximum
            End Get
            Set(value As Integer)
                Base.Maximum = value
            End Set
        End Property
        Public Shadows Property Value As Integer
            Get
                Return Base.Value
            End Get
            Set(value As Integer)
                Base.Value = value
            End Set
        End Property
    End Class

    Public Class TreeView
        Inherits Control
        Public ReadOnly Property Nodes As New TreeNodes With {.View = Me}
        Public ReadOnly Property SelectedNode As WF.TreeNode
            Get
                Return Base.SelectedNode
            End Get
        End Property
    End Class

    Public Class TreeNode
        Inherits WF.TreeNode
    End Class

    Public Class TreeNodes
        Friend View As TreeView
        Public Sub Clear()
            View.Base.Nodes.Clear()
        End Sub
        Public Function Add(key As String, text As String, image As String) As TreeNode
            Dim node As New TreeNode With {.Name = key, .Text = text, .ImageKey = image}
            View.Base.Nodes.Add(node)
            Return node
        End Function
    End Class

    ''' <summary>A tool bar or status bar; Items(name) are its Windows Forms items.</summary>
    Public Class Strip
        Inherits Control
        Public Function Items(name As String) As ToolStripItem
            Return Base.Items(name)
        End Function
    End Class
    Public Class ToolStrip
        Inherits Strip
    End Class
    Public Class StatusStrip
        Inherits Strip
    End Class

    ''' <summary>A grid showing a host Table; its events reach the table's part.</summary>
    Public Class Table
        Inherits Control
        Public Property Table As New Foxtable.Table
        Public Overrides Function CreateBase() As Object
            Return New DataGridView With {.AllowUserToAddRows = False}
        End Function
        Public Sub Attach()
            Dim g As DataGridView = Base
            Table.Grids.Add(g)
            g.DataSource = Table.Source
            ' A grid closed with its form leaves its table.
            AddHandler g.Disposed,
                Sub()
                    Table.Grids.Remove(g)
                    g.DataSource = Nothing
                End Sub
            AddHandler g.DataBindingComplete, Sub() Table.ApplyCols()
            AddHandler g.CurrentCellChanged,
                Sub()
                    If g.CurrentCell IsNot Nothing Then Table.Raise("AfterSelChange", New CellRangeChangeEventArgs)
                End Sub
            AddHandler g.ColumnWidthChanged,
                Sub(s, e)
                    If e.Column.Tag IsNot Nothing Then Return
                    Table.Cols(e.Column.DataPropertyName)._Width = e.Column.Width
                    Table.Raise("AfterResizeColumn", New RowColPositionEventArgs)
                End Sub
            AddHandler g.CellDoubleClick,
                Sub(s, e)
                    If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
                    Dim args As New RowColEventArgs With {.Col = Table.Cols(g.Columns(e.ColumnIndex).DataPropertyName), .Row = Table.Current}
                    Table.Raise("CellButtonClick", args)
                    ' Cancel: the cell is not edited (the click before the double-click began an edit).
                    If args.Cancel Then g.CancelEdit()
                End Sub
            AddHandler g.CellPainting,
                Sub(s, e)
                    If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
                    Table.Raise("DrawCell", New DrawCellEventArgs With {.Paint = e, .Text = e.FormattedValue & "", .Col = Table.Cols(g.Columns(e.ColumnIndex).DataPropertyName), .Row = Table.Rows(e.RowIndex)})
                End Sub
            AddHandler g.EditingControlShowing,
                Sub(s, e)
                    Dim box = TryCast(e.Control, WF.TextBox)
                    If box Is Nothing Then Return
                    Dim list As New AutoCompleteStringCollection
                    list.AddRange((Table.Cols(g.CurrentCell.OwningColumn.DataPropertyName).ComboList & "").Split("|"c))
                    box.AutoCompleteCustomSource = list
                    box.AutoCompleteSource = AutoCompleteSource.CustomSource
                    box.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                End Sub
        End Sub
    End Class

    ''' <summary>Windows Forms controls with the host's VisualStyle setting.</summary>
    Public Class StyledTextBox
        Inherits WF.TextBox
        Public Property VisualStyle As Integer
    End Class
    Public Class StyledComboBox
        Inherits WF.ComboBox
        Public Property VisualStyle As Integer
    End Class
    Public Class StyledButton
        Inherits WF.Button
        Public Property VisualStyle As Integer
    End Class
    Public Class StyledTabControl
        Inherits WF.TabControl
        Public Property VisualStyle As Integer
    End Class

End Namespace
