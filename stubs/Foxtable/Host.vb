' Stand-in for the desktop database host (namespace Foxtable): only the members the project calls.
' It opens a project folder (Data\*.xml tables, Forms.txt, Project.txt, Images\), loads the parts
' and hands events to their UserCode by method name, as the real host does.
Imports System.Reflection
Imports System.IO

Namespace Foxtable

    Public Module Host
        Public ProjectPath, ApplicationPath As String
        Public ReadOnly Property DataTables As New DataTableList
        Public ReadOnly Property Tables As New TableList
        Public ReadOnly Property Forms As New FormList
        Public ReadOnly Property Vars As New VarList
        Public ReadOnly Property Functions As New FunctionList
        Public ReadOnly Property Connections As New ConnectionList
        Public ReadOnly Property QAT As New System.Windows.Forms.ToolStrip
        Public Property TableCaptionVisible As Boolean
        Public Property MainTable As Table
        Public ReadOnly Property CurrentTable As Table
            Get
                ' This stub always returns MainTable, whereas in Foxtable CurrentTable follows the
                ' table the user has selected in the main window.
                Return MainTable
            End Get
        End Property
        Friend Parts As New List(Of Type)
        Friend TableParts As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Friend FunctionNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Opens the project folder and loads the named part assemblies.</summary>
        Public Sub Open(folder As String, ParamArray partNames() As String)
            ProjectPath = Path.GetFullPath(folder).TrimEnd("/"c) & "/"
            ApplicationPath = AppDomain.CurrentDomain.BaseDirectory
            For Each d In {DataTables.Items, Tables.Items, Forms.Items, Vars.Items, FunctionNames, TableParts}
                d.Clear()
            Next
            Parts.Clear()
            For Each p In partNames
                Parts.Add(Assembly.Load(p).GetType("UserCode"))
            Next
            For Each f In Directory.GetFiles(ProjectPath & "Data", "*.xml")
                DataTables.Load(Path.GetFileNameWithoutExtension(f))
            Next
            ' Project.txt: "Var name=value", "Function name=method", "Events table=part", "Table name".
            For Each line In File.ReadAllLines(ProjectPath & "Project.txt")
                Dim kv = line.Split(New Char() {" "c}, 2)
                If kv.Length < 2 OrElse line.StartsWith("#") Then Continue For
                Dim pair = kv(1).Split(New Char() {"="c}, 2)
                Select Case kv(0)
                    Case "Var" : Vars(pair(0)) = pair(1)
                    Case "Function" : FunctionNames(pair(0)) = pair(1)
                    Case "Events" : TableParts(pair(0)) = Assembly.Load(pair(1)).GetType("UserCode")
                    Case "Table" : Tables.Items(pair(0)) = New Table(DataTables(pair(0)))
                End Select
            Next
            MainTable = Tables.Items.Values.FirstOrDefault()
        End Sub

        ''' <summary>Runs an event handler of the parts by name; the argument is made to the handler's parameter type.
        ''' An error that the handler does not catch is shown, and the program goes on.</summary>
        Friend Sub Run(part As Type, name As String, makeArgs As Func(Of Type, Object))
            For Each t In If(part Is Nothing, Parts, New List(Of Type) From {part})
                Dim m = t.GetMethod(name, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)
                If m Is Nothing Then Continue For
                Try
                    Invoke(m, makeArgs(m.GetParameters()(0).ParameterType))
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Foxtable")
                End Try
                Return
            Next
        End Sub

        ''' <summary>Calls a part's method with its one argument; an error inside it is thrown as it is.</summary>
        Friend Function Invoke(m As MethodInfo, arg As Object) As Object
            Try
                Return m.Invoke(Nothing, {arg})
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        ''' <summary>Reports what the host did where a window would tell the user.</summary>
        Public Sub Report(text As String)
            Console.WriteLine(text)
        End Sub

        Public Function GetImage(name As String) As Image
            Return Image.FromFile(ProjectPath & "Images/" & name)
        End Function

        ''' <summary>The host's input box: true when the user confirms; the value is changed in place.</summary>
        Public Function InputValue(ByRef value As Integer, title As String, prompt As String) As Boolean
            Using f As New System.Windows.Forms.Form With {.Text = title, .Width = 300, .Height = 130}
                Dim box As New System.Windows.Forms.TextBox With {.Text = value, .Top = 30, .Left = 10, .Width = 260}
                Dim ok As New System.Windows.Forms.Button With {.Text = "OK", .Top = 60, .Left = 10, .DialogResult = DialogResult.OK}
                f.Controls.AddRange({New System.Windows.Forms.Label With {.Text = prompt, .Left = 10, .Width = 260}, box, ok})
                f.AcceptButton = ok
                If f.ShowDialog() <> DialogResult.OK OrElse Not Integer.TryParse(box.Text, value) Then Return False
                Return True
            End Using
        End Function
    End Module

    Public Class VarList
        Friend Items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Default Public Property Item(name As String) As Object
            Get
                Return If(Items.ContainsKey(name), Items(name), Nothing)
            End Get
            Set(value As Object)
                Items(name) = value
            End Set
        End Property
        Public Property Var(name As String) As Object
            Get
                Return Item(name)
            End Get
            Set(value As Object)
                Item(name) = value
            End Set
        End Property
    End Class

    Public Class FunctionList
        ''' <summary>Runs a project function (part 002) by the name its callers use.</summary>
        Public Function Execute(name As String, ParamArray args() As Object) As Object
            Dim method = If(FunctionNames.ContainsKey(name), FunctionNames(name), name)
            For Each t In Parts
                Dim m = t.GetMethod(method, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase, Nothing, {GetType(Object())}, Nothing)
                If m IsNot Nothing Then Return Invoke(m, args)
            Next
            Throw New MissingMethodException("Function " & name)
        End Function
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
    End Class
    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public Property Sender As Object
    End Class
    Public Class StripItemEventArgs
        Inherits FormEventArgs
        Public Property StripItem As System.Windows.Forms.ToolStripItem
    End Class
    Public Class RibbonEventArgs
        Inherits ControlEventArgs
    End Class
    Public Class RibbonButtonEventArgs
        Inherits ControlEventArgs
    End Class
    Public Class TableEventArgs
        Inherits EventArgs
        Public Property Table As Table
    End Class
    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public Property Col As Col
        Public Property Row As Row
        Public Property Cancel As Boolean
    End Class
    Public Class CellRangeChangeEventArgs
        Inherits TableEventArgs
    End Class
    Public Class RowColPositionEventArgs
        Inherits TableEventArgs
    End Class
    Public Class DataColEventArgs
        Inherits EventArgs
        Public Property DataCol As DataCol
        Public Property DataRow As DataRow
        Public Property NewValue As Object
    End Class
    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        Friend Paint As DataGridViewCellPaintingEventArgs
        Public Property Text As String
        Public ReadOnly Property Graphics As Graphics
            Get
                Return Paint.Graphics
            End Get
        End Property
        Public ReadOnly Property X As Integer
            Get
                Return Paint.CellBounds.X
            End Get
        End Property
        Public ReadOnly Property Y As Integer
            Get
                Return Paint.CellBounds.Y
            End Get
        End Property
        Public Sub StartDraw()
            Paint.PaintBackground(Paint.CellBounds, True)
            Paint.Handled = True
        End Sub
        Public Sub EndDraw()
            TextRenderer.DrawText(Paint.Graphics, Text, Paint.CellStyle.Font, Paint.CellBounds, Paint.CellStyle.ForeColor)
        End Sub
    End Class

    ''' <summary>The host's designer tools are not rebuilt: each only says which tool was asked for.</summary>
    Public Class Syscmd
        Public Shared ReadOnly Property Project As New Tool("Project")
        Public Shared ReadOnly Property Table As New Tool("Table")
        Public Shared ReadOnly Property Column As New Tool("Column")
        Public Class Tool
            Private ReadOnly Area As String
            Public Sub New(area As String)
                Me.Area = area
            End Sub
            Private Sub Ask(tool As String)
                Report("Host tool: " & Area & "." & tool)
                MessageBox.Show("The host's own tool " & Area & "." & tool & " is not part of this stand-in.", "Foxtable")
            End Sub
            Public Sub FormDesigner()
                Ask("FormDesigner")
            End Sub
            Public Sub FunctionManager()
                Ask("FunctionManager")
            End Sub
            Public Sub CommandWindow()
                Ask("CommandWindow")
            End Sub
            Public Sub ModifyProperty()
                Ask("ModifyProperty")
            End Sub
            Public Sub OpenSystemMenu()
                Ask("OpenSystemMenu")
            End Sub
            Public Sub Variable()
                Ask("Variable")
            End Sub
            Public Sub DesignRibbonMenu()
                Ask("DesignRibbonMenu")
            End Sub
            Public Sub ModiStructure()
                Ask("ModiStructure")
            End Sub
            Public Sub AddDataTable()
                Ask("AddDataTable")
            End Sub
            Public Sub Rename()
                Ask("Rename")
            End Sub
            ''' <summary>The tables are plain files; there is nothing to compact.</summary>
            Public Sub Compact(ask As Boolean)
            End Sub
        End Class
    End Class

    ''' <summary>Hands a file or address to the system's opener (xdg-open) and says what it opened.</summary>
    Public Class Process
        Public Property File As String
        Public Sub Start()
            Report("Open: " & File)
            ' When /usr/bin/xdg-open is absent, Start only reports the file and opens nothing,
            ' with no error, unlike Foxtable's Process, which opens the file with its associated
            ' program.
            If IO.File.Exists("/usr/bin/xdg-open") Then System.Diagnostics.Process.Start("xdg-open", """" & File & """")
        End Sub
    End Class

    Public Class FileInfo
        Public ReadOnly Property Extension As String
        Public Sub New(fileName As String)
            Extension = Path.GetExtension(fileName.Replace("\", "/"))
        End Sub
    End Class

    Public Module FileSys
        Public Function FileExists(fileName As String) As Boolean
            Return File.Exists((fileName & "").Replace("\", "/"))
        End Function
    End Module

    Public Module Rand
        Private ReadOnly Random As New Random()
        Public Function NextString(length As Integer) As String
            Return New String(Enumerable.Range(0, length).Select(Function(i) "abcdefghijklmnopqrstuvwxyz0123456789"(Random.Next(36))).ToArray())
        End Function
    End Module

    ''' <summary>Drops tables of the project's data folder.</summary>
    Public Class ADOXBuilder
        Public Sub Open()
        End Sub
        Public Sub Close()
        End Sub
        Public Sub DeleteTable(name As String)
            DataTables.Items.Remove(name)
            File.Delete(ProjectPath & "Data/" & name & ".xml")
        End Sub
    End Class

    ''' <summary>Imports a sheet of an Excel file as a new table (first row: column names; _Identify numbers the rows).</summary>
    Public Class Importer
        Public Property SourcePath As String
        Public Property SourceTableName As String
        Public Property NewTableName As String
        Public Property Format As String
        Public Sub Import()
            ' Format is never read: the source is always opened as an Excel book, whereas
            ' Foxtable's Importer picks the kind of source by Format.
            Dim sheet = New XLS.Book(SourcePath).Sheets(SourceTableName)
            Dim t As New System.Data.DataTable(NewTableName)
            t.Columns.Add("_Identify", GetType(Integer)).AutoIncrement = True
            t.Columns("_Identify").AutoIncrementSeed = 1
            For c = 0 To sheet.Cols.Count - 1
                t.Columns.Add(sheet(0, c).Value)
            Next
            For r = 1 To sheet.Rows.Count - 1
                Dim row = t.NewRow()
                For c = 0 To sheet.Cols.Count - 1
                    row(c + 1) = sheet(r, c).Value
                Next
                t.Rows.Add(row)
            Next
            t.WriteXml(ProjectPath & "Data/" & NewTableName & ".xml", System.Data.XmlWriteMode.WriteSchema)
            DataTables.Load(NewTableName)
        End Sub
    End Class

    ''' <summary>Named connections; for .mdb/.accdb files the table names come from Debian's mdbtools (mdb-tables).</summary>
    Public Class ConnectionList
        Private ReadOnly Items As New Dictionary(Of String, Connection)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As Connection
            Get
                Return Items(name)
            End Get
        End Property
        Public Function Contains(name As String) As Boolean
            Return Items.ContainsKey(name)
        End Function
        Public Sub Delete(name As String)
            Items.Remove(name)
        End Sub
        Public Sub Add(name As String, connectionString As String)
            Items(name) = New Connection With {.File = Text.RegularExpressions.Regex.Match(connectionString, "Data Source=([^;]*)").Groups(1).Value}
        End Sub
        Public Function TryConnect(name As String) As Boolean
            Try
                Return Items(name).GetTableNames() IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class Connection
        Public Property File As String
        Public Function GetTableNames() As List(Of String)
            Dim p = System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("mdb-tables", "-1 """ & File & """") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Dim names = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
            p.WaitForExit()
            Return If(p.ExitCode = 0, names, Nothing)
        End Function
    End Class

End Namespace
