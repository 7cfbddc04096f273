Imports System.IO
Imports Foxtable
Imports Xunit

''' <summary>
''' Covers the main window's tree, toolbar and remembered layout. Reopening with OpenProject(Dir)
''' reloads the same copy from disk, so a value seen after the reopen was saved there.
''' </summary>
Public Class MainWindowTests
    ''' <summary>
    ''' Writes each top node as its name followed by its children's names in parentheses, so the
    ''' whole tree compares as one array.
    ''' </summary>
    Private Shared Function Nodes(main As WinForm.Form) As String()
        Dim tree As System.Windows.Forms.TreeView = main.Controls("TreeView1").Base
        Return tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name & "(" & String.Join(",", n.Nodes.Cast(Of TreeNode).Select(Function(c) c.Name)) & ")").ToArray()
    End Function

    <Fact>
    Public Sub TreeShowsTypesWithModelsAndUntypedModelsAtRoot()
        OpenProject()
        Dim main = StartMain()
        Assert.Equal({"LMType-示例(LMName-示例模型)"}, Nodes(main))
        Dim row = DataTables("Sys_TemplateParameters").AddNew()
        row("LMName") = "无类型"
        ' An empty type puts the model at the root, after the type nodes, as a node with no
        ' children.
        row("LMType") = ""
        Click(main, "btnRefresh")
        Assert.Equal({"LMType-示例(LMName-示例模型)", "LMName-无类型()"}, Nodes(main))
    End Sub

    <Fact>
    Public Sub OpeningAModelNodeShowsItInTheEditor()
        Dim edit = OpenSample()
        Assert.Equal("1", edit.Controls("txtIdentify").Text)
        Assert.Equal("示例模型", edit.Controls("txtLMName").Text)
        Assert.Equal(3, edit.Controls("tblPosition").Table.Rows.Count)
    End Sub

    <Fact>
    Public Sub NewModelIsSavedAndDeletedWithItsPositions()
        OpenProject()
        Dim main = StartMain()
        ClickItem(main, "tbToolBar", "mnuNew")
        Dim edit = Forms("LiumaEdit")
        ' A new model shows identify 0 until it is saved.
        Assert.Equal("0", edit.Controls("txtIdentify").Text)
        edit.Controls("txtLMName").Text = "新模型"
        Click(edit, "btnTableAdd")
        ClickItem(edit, "tbToolBar", "mnuSaveLiuma")
        ' Saving gives the model the identify of its new row and writes the added position under
        ' that identify.
        Dim id = Tables("Sys_TemplateParameters").Current("_Identify")
        Assert.Equal(CStr(id), edit.Controls("txtIdentify").Text)
        Assert.Equal(1, DataTables("Sys_CellPosition").Select("LMIdentify = " & id).Count)
        Assert.Equal("保存完毕.", edit.Strips("stStatusBar").Items("lblInfo1").Text)
        ClickItem(main, "tbToolBar", "mnuDelete")
        ' Reopening from the same folder shows that the model and its positions were removed from
        ' the saved data, not only from memory.
        OpenProject(Dir)
        Assert.Null(DataTables("Sys_TemplateParameters").Find("_Identify = " & id))
        Assert.Empty(DataTables("Sys_CellPosition").Select("LMIdentify = " & id))
    End Sub

    <Fact>
    Public Sub DeletingAModelWhoseNameIsInEditLeavesTheOthersAsTheyWere()
        OpenProject()
        DataTables("Sys_TemplateParameters").AddNew()("LMName") = "其它"
        Dim main = StartMain()
        Dim g As DataGridView = main.Controls("tblTemplate").Base
        g.CurrentCell = g.Rows(0).Cells("LMName")
        ' A name edit is left in progress on the first row while that model is deleted. Afterwards
        ' only the other model remains, with its own name.
        g.BeginEdit(True)
        g.EditingControl.Text = "XX"
        ClickItem(main, "tbToolBar", "mnuDelete")
        g.CurrentCell = g.Rows(0).Cells("LMName")
        Assert.Equal({"其它"}, DataTables("Sys_TemplateParameters").DataRows.Select(Function(r) r("LMName")))
    End Sub

    <Fact>
    Public Sub SplitterDistancesAreRememberedAcrossStarts()
        OpenProject()
        Dim main = StartMain()
        main.Controls("splitLeft").SplitterDistance = 300
        main.Controls("splitCenter").SplitterDistance = 350
        ' The distance is stored in the parameters table as soon as it changes.
        Assert.Equal("300", Param("SplitterDistance_main_left"))
        main.Close()
        OpenProject(Dir)
        ' After a reopen, the stored value is applied to the splitter.
        Assert.Equal(350, StartMain().Controls("splitCenter").SplitterDistance)
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowClearsTemporaryTables()
        OpenProject()
        Dim main = StartMain()
        Dim import As New Importer With {.SourcePath = Dir & "/Samples/data.xls", .SourceTableName = "Sheet1", .NewTableName = "TempTables_x", .Format = "Excel"}
        import.Import()
        main.Close()
        Assert.DoesNotContain(DataTables, Function(t) t.Name.StartsWith("TempTables_"))
        ' Closing removes both the temporary table and its file in the Data folder.
        Assert.False(File.Exists(Dir & "/Data/TempTables_x.xml"))
    End Sub

    <Fact>
    Public Sub DevelopmentPageAndCurrentIdentify()
        OpenProject()
        Dim main = StartMain()
        ' Double-clicking the version label reveals the development button, which opens the fourth
        ' tab.
        Raise(main.Controls("lblVersion"), "DoubleClick")
        Assert.True(main.Controls("btnDevOpen").Visible)
        Click(main, "btnDevOpen")
        Assert.Equal(3, main.Controls("TabControl1").SelectedIndex)
        Answering(Sub() Click(main, "btnIdentify"))
        ' The identify button shows the current model's identify in a message box, which is 1 for
        ' the sample.
        Assert.Equal({"1"}, Messages)
    End Sub
End Class
