' Test helpers: a fresh copy of the project opened as the start does, and answers to modal windows.
Imports System.IO
Imports System.Reflection
Imports Foxtable
Imports Xunit

Public Module Helpers
    Public Messages As New List(Of String)
    Public Dir As String
    Private ReadOnly answered As New HashSet(Of System.Windows.Forms.Form)

    ''' <summary>Opens the host on a fresh copy of the project, as the start does.</summary>
    Public Sub OpenProject(Optional folder As String = Nothing)
        For Each f In Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
            f.Dispose()
        Next
        If folder Is Nothing Then
            folder = Path.Combine(Path.GetTempPath(), "lm" & Guid.NewGuid().ToString("N"))
            Dim source = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "../../../../project"))
            For Each f In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
                Dim target = folder & f.Substring(source.Length)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.Copy(f, target)
            Next
        End If
        Dir = folder
        Messages.Clear()
        Host.Open(folder, Start.Parts)
    End Sub

    ''' <summary>Opens LiumaMain as the start does and returns it.</summary>
    Public Function StartMain() As WinForm.Form
        Dim main = Forms("LiumaMain")
        main.Open()
        Return main
    End Function

    ''' <summary>The editor on the sample model (changed as given), opened from the tree as the user does.</summary>
    Public Function OpenSample(Optional column As String = Nothing, Optional value As String = Nothing) As WinForm.Form
        OpenProject()
        If column IsNot Nothing Then DataTables("Sys_TemplateParameters").Find("_Identify = 1")(column) = value
        StartMain()
        Return OpenModel(0)
    End Function

    ''' <summary>The editor on a model of the first type, opened from the tree as the user does.</summary>
    Public Function OpenModel(index As Integer) As WinForm.Form
        Dim tree As System.Windows.Forms.TreeView = Forms("LiumaMain").Controls("TreeView1").Base
        tree.SelectedNode = tree.Nodes(0).Nodes(index)
        Raise(tree, "NodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(tree.SelectedNode, MouseButtons.Left, 2, 0, 0))
        Return Forms("LiumaEdit")
    End Function

    ''' <summary>Clicks 报表 in the editor and runs the action on the report window (modal) before it is
    ''' closed; the test fails unless the action ran to its end.</summary>
    Public Sub OnReports(edit As WinForm.Form, action As Action(Of WinForm.Form))
        Dim done = False
        Answering(Sub() ClickItem(edit, "tbToolBar", "mnuReport"),
                  New Action(Of System.Windows.Forms.Form)(Sub(f)
                                                               Answering(Sub() action(Forms("CreateReports")))
                                                               done = True
                                                               f.Close()
                                                           End Sub))
        Assert.True(done, String.Join(vbLf, Messages))
    End Sub

    ''' <summary>Runs an action; message boxes that open are closed and their texts kept in Messages;
    ''' every other modal window gets the next answer: a path for a file or folder dialog (Nothing
    ''' cancels), or an action on the window. A window once answered is left to that answer, also by
    ''' a call nested in it (a message box that an action raises needs one).</summary>
    Public Sub Answering(action As Action, ParamArray answers() As Object)
        Dim queue As New Queue(Of Object)(answers)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim f = Application.OpenForms.Cast(Of System.Windows.Forms.Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso Not answered.Contains(x))
                If f Is Nothing Then Return
                answered.Add(f)
                Dim all = BindingFlags.NonPublic Or BindingFlags.Instance
                Dim text = f.GetType().GetField("msgbox_text", all)
                If text IsNot Nothing Then
                    Messages.Add(text.GetValue(f))
                    f.Close()
                    Return
                End If
                ' A window with no answer left is closed, and an answer that fails is kept as a message,
                ' so that a test fails instead of waiting.
                If queue.Count = 0 Then
                    f.Close()
                    Return
                End If
                Dim answer = queue.Dequeue()
                Dim owner = f.GetType().GetField("owner", all)?.GetValue(f)
                If TypeOf answer Is Action(Of System.Windows.Forms.Form) Then
                    Try
                        CType(answer, Action(Of System.Windows.Forms.Form))(f)
                    Catch ex As Exception
                        Messages.Add("error: " & ex.Message)
                        f.Close()
                    End Try
                ElseIf answer Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                ElseIf TypeOf owner Is FileDialog Then
                    GetType(FileDialog).GetField("fileNameComboBox", all).GetValue(owner).Text = answer
                    GetType(FileDialog).GetField("openSaveButton", all).GetValue(owner).PerformClick()
                Else
                    owner.SelectedPath = answer
                    f.DialogResult = DialogResult.OK
                End If
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Raises a control's event as the user would (OnClick, OnDoubleClick, ...).</summary>
    Public Sub Raise(control As Object, eventName As String, Optional args As EventArgs = Nothing)
        Dim target = If(TypeOf control Is WinForm.Control, control.Base, control)
        target.GetType().GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {If(args, EventArgs.Empty)})
    End Sub

    Public Sub Click(form As WinForm.Form, name As String)
        Raise(form.Controls(name), "Click")
    End Sub

    Public Sub ClickItem(form As WinForm.Form, strip As String, item As String)
        form.Strips(strip).Items(item).PerformClick()
    End Sub

    ''' <summary>What an action prints (the host's reports).</summary>
    Public Function Printed(action As Action) As String
        Dim was = Console.Out
        Dim out As New StringWriter
        Console.SetOut(out)
        Try
            action()
        Finally
            Console.SetOut(was)
        End Try
        Return out.ToString()
    End Function

    Public Function Param(type As String) As String
        Return DataTables("sys_Paramters").Find("pa_type = '" & type & "'")("pa_value")
    End Function
End Module
