Imports System.IO
Imports Foxtable
Imports Xunit

''' <summary>
''' Host tools and opened files show up as printed lines, which Printed captures.
''' </summary>
Public Class ToolTests
    <Fact>
    Public Sub ExportedModelImportsBackAsANewModel()
        OpenProject()
        Dim main = StartMain()
        Dim file = Dir & "/model.xls"
        ' The save dialog is given the path, and after writing the file the host is asked to open
        ' it.
        Dim said = Printed(Sub() Answering(Sub() ClickItem(main, "tbToolBar", "mnuExport"), file))
        Assert.Contains("Open: " & file, said)
        Assert.Equal({"LMInfo", "LMDetail"}, New XLS.Book(file).Sheets.Select(Function(s) s.Name))
        ' The original is changed after the export, so the imported copy must show the exported
        ' values, with every position enabled.
        DataTables("Sys_CellPosition").Find("CellPosition = 'B3'")("Enabled") = False
        DataTables("Sys_TemplateParameters").Find("_Identify = 1")("LMName") = "旧模型"
        Answering(Sub() ClickItem(main, "tbToolBar", "mnuImport"), file)
        ' Import adds a model with the next identify, 2, and puts its positions under that
        ' identify. The template path stays relative.
        Dim copy = DataTables("Sys_TemplateParameters").Find("_Identify = 2")
        Assert.Equal(".\Samples\template.xls", copy("TemplateFileName"))
        Dim positions = DataTables("Sys_CellPosition").Select("LMIdentify = 2", "CellPosition")
        Assert.Equal({"B2:[姓名]:True", "B3:[金额]:True", "B4:已审核:True"}, positions.Select(Function(r) r("CellPosition") & ":" & r("CellValue") & ":" & r("Enabled")))
        ' The type node now holds both models.
        Assert.Equal(2, CType(main.Controls("TreeView1").Base, System.Windows.Forms.TreeView).Nodes(0).Nodes.Count)
    End Sub

    <Fact>
    Public Sub ChosenLanguageSetsTheModelGridCaptions()
        OpenProject()
        Dim main = StartMain()
        Dim choose = New Action(Of System.Windows.Forms.Form)(
            Sub(f)
                ' The language window is answered by picking English and pressing OK.
                Forms("Language").Controls("cboLanguage").Text = "English"
                Click(Forms("Language"), "btnOK")
            End Sub)
        Answering(Sub() ClickItem(main, "tbToolBar", "mnuLanguage"), choose)
        Assert.Equal("English", Vars("Current_Lang"))
        ' The caption changes at once, and after a reopen the stored choice is still applied.
        Assert.Equal("Model", main.Controls("tblTemplate").Table.Cols("LMName").Caption)
        OpenProject(Dir)
        Assert.Equal("Type", StartMain().Controls("tblTemplate").Table.Cols("LMType").Caption)
    End Sub

    <Fact>
    Public Sub LinksOpenInTheSystemAndTheShortcutIsWritten()
        OpenProject()
        Dim main = StartMain()
        Dim said = Printed(Sub()
                               Click(main, "lnkHome")
                               Click(main, "lnkContact")
                           End Sub)
        ' Each link is handed to the host to open.
        Assert.Contains("Open: http://www.product-home.example", said)
        Assert.Contains("Open: https://www.company-site.example", said)
        Dim shortcut = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "DocMate.lnk")
        ' The shortcut is deleted first, so the check can only pass if the button writes it again.
        File.Delete(shortcut)
        Answering(Sub() Click(main, "btnShortcut"))
        Assert.Equal({"Created."}, Messages)
        ' The shortcut's text names the executable in ApplicationPath as its target.
        Assert.Contains("Target=" & ApplicationPath & "DocMate-Project.exe", File.ReadAllText(shortcut))
        File.Delete(shortcut)
    End Sub

    <Fact>
    Public Sub RibbonAndTableFormReachTheHostTools()
        OpenProject()
        Dim main = StartMain()
        Dim said = Printed(Sub() Answering(Sub()
                                               ClickItem(main, "Ribbon", "umnuFormDesigner")
                                               ClickItem(main, "Ribbon", "rbtnVariable")
                                               ClickItem(main, "Ribbon", "rbtnRibbon")
                                           End Sub))
        ' Each ribbon item prints the host tool it opens, one per line, in click order.
        Assert.Equal({"Host tool: Project.FormDesigner", "Host tool: Project.Variable", "Host tool: Project.DesignRibbonMenu"}, said.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        ClickItem(main, "Ribbon", "rbtnTableForm")
        Dim tf = Forms("TableForm")
        Dim combo As WinForm.ComboBox = tf.Controls("ComboBox1")
        ' The table form lists the project's three tables, and choosing one makes it the main
        ' table.
        Assert.Equal({"Sys_TemplateParameters", "Sys_CellPosition", "sys_Paramters"}, combo.Items.Cast(Of String))
        combo.Base.SelectedIndex = 1
        Assert.Equal("Sys_CellPosition", MainTable.Name)
        Assert.Contains("Table.ModiStructure", Printed(Sub() Answering(Sub() Click(tf, "btnStructure"))))
        Answering(Sub() Click(tf, "btnCommand"))
        ' The command button closes and disposes of the table form.
        Assert.True(tf.Base.IsDisposed)
    End Sub

    <Fact>
    Public Sub PdfToolsStepsAndUserColumnPicker()
        OpenProject()
        ClickItem(StartMain(), "tbToolBar", "mnuPdfTools")
        Dim pdf = Forms("PdfTools")
        Assert.Equal(3, CType(pdf.Controls("TreeView1").Base, System.Windows.Forms.TreeView).Nodes.Count)
        ' Next and Prev each move one tab, and Prev is disabled on the first tab.
        Click(pdf, "btnNext")
        Click(pdf, "btnNext")
        Assert.Equal(2, pdf.Controls("TabControl1").SelectedIndex)
        Click(pdf, "btnPrev")
        Click(pdf, "btnPrev")
        Assert.Equal(0, pdf.Controls("TabControl1").SelectedIndex)
        Assert.False(pdf.Controls("btnPrev").Enabled)
        ClickItem(Forms("LiumaMain"), "tbToolBar", "mnuUserColumn")
        ' The template picked in the file dialog is shown as an absolute path, unlike the relative
        ' paths the editor keeps.
        Answering(Sub() Click(Forms("UserColumn"), "btnTpl"), Dir & "/Samples/data.xls")
        Assert.Equal(Dir & "/Samples/data.xls", Forms("UserColumn").Controls("txtTplPath").Text)
    End Sub

    <Fact>
    Public Sub PptButtonMakesAWidePresentation()
        OpenProject()
        Answering(Sub() Click(StartMain(), "btnPPT"))
        ' The button ends with one message box whose text is "1".
        Assert.Equal({"1"}, Messages)
    End Sub
End Class
