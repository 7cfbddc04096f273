Imports System.IO
Imports Foxtable
Imports Xunit

''' <summary>
''' Each test starts from a fresh copy of the project through OpenProject or OpenSample, so tables
''' edited by one test never reach another. Windows are driven by raising their events, and modal
''' windows are answered through Answering.
''' </summary>
Public Class EditorTests
    ''' <summary>
    ''' Reads the first label of the editor's status strip, where help texts and the save result
    ''' appear.
    ''' </summary>
    Private Shared Function Status(form As WinForm.Form) As String
        Return form.Strips("stStatusBar").Items("lblInfo1").Text
    End Function

    <Fact>
    Public Sub AppPathIsRelativeInsideTheProjectOnly()
        OpenProject()
        ' Mode 0 makes a path under ProjectPath relative by swapping that prefix for ".\". The
        ' rest of the path keeps its own separators, so the forward slash survives. Mode 1 swaps
        ' ".\" back for ProjectPath.
        Assert.Equal(".\Samples/data.xls", Functions.Execute("getAppPath", ProjectPath & "Samples/data.xls", 0))
        Assert.Equal(ProjectPath & "Samples\data.xls", Functions.Execute("getAppPath", ".\Samples\data.xls", 1))
        ' Two inputs come back unchanged: a path outside the project in mode 0, and a name with no
        ' ".\" prefix, such as a sheet name, in mode 1.
        Assert.Equal("/elsewhere/a.xls", Functions.Execute("getAppPath", "/elsewhere/a.xls", 0))
        Assert.Equal("Sheet1", Functions.Execute("getAppPath", "Sheet1", 1))
    End Sub

    <Fact>
    Public Sub ReportNeedsASavedModel()
        Dim edit = OpenSample()
        ' OnReports fails unless the report window opened, so this first proves that the saved
        ' sample reaches its three position rows. The window also leaves the model name in the
        ' variable.
        OnReports(edit, Sub(reports) Assert.Equal(3, reports.Controls("tblCellPosition").Table.Rows.Count))
        Assert.Equal("示例模型", Vars("LM_Current_LMName"))
        ' An identify of "0" marks the model as unsaved. The report click then stops at a single
        ' message box, which Answering closes and keeps.
        edit.Controls("txtIdentify").Text = "0"
        Answering(Sub() ClickItem(edit, "tbToolBar", "mnuReport"))
        Assert.Equal({"未保存,无法输出报表."}, Messages)
    End Sub

    <Fact>
    Public Sub PositionRowsAreAddedCopiedAndDeleted()
        Dim edit = OpenSample()
        Dim tbl As Foxtable.Table = edit.Controls("tblPosition").Table
        ' A new position row takes the model's identify, which is 1 for the sample.
        Click(edit, "btnTableAdd")
        Assert.Equal(1, tbl.Current("LMIdentify"))
        ' The count dialog is answered by typing 2 and accepting, so the rows go 3 + 1 + 2 = 6.
        Answering(Sub() Click(edit, "btnTableAddMore"),
                  New Action(Of System.Windows.Forms.Form)(Sub(f)
                                                               f.Controls.OfType(Of System.Windows.Forms.TextBox).First().Text = "2"
                                                               f.AcceptButton.PerformClick()
                                                           End Sub))
        ' Insert makes 7 rows and leaves the current row at index 5. Copy then makes 8, and delete
        ' brings it back to 7.
        Click(edit, "btnTableInsert")
        Assert.Equal(5, tbl.Current.Index)
        Click(edit, "btnTableCopy")
        Assert.Equal(8, tbl.Rows.Count)
        Click(edit, "btnTableDel")
        Assert.Equal(7, tbl.Rows.Count)
        ' With the filter showing no rows, copy and delete each stop at their own "no records"
        ' message box instead of acting.
        tbl.Filter = "LMIdentify = 99"
        Answering(Sub()
                      Click(edit, "btnTableCopy")
                      Click(edit, "btnTableDel")
                  End Sub)
        Assert.Equal({"没有记录.", "没有记录."}, Messages)
    End Sub

    <Fact>
    Public Sub FieldListComesFromTheDataSourceAndFollowsTheRowKind()
        Dim edit = OpenSample()
        Dim tbl As Foxtable.Table = edit.Controls("tblPosition").Table
        ' Field names are read from the columns of the data source sheet and joined by "|".
        Click(edit, "btnLoadDataFields")
        Assert.Equal("姓名|金额|部门", tbl.Cols("FieldName").ComboList)
        ' The list is set again whenever the current row moves. The third sample row gets an empty
        ' list, and the first row gets the sheet's fields back.
        tbl.Position = 2
        Assert.Equal("", tbl.Cols("FieldName").ComboList)
        tbl.Position = 0
        Assert.Equal("姓名|金额|部门", tbl.Cols("FieldName").ComboList)
    End Sub

    <Fact>
    Public Sub HelpTextsShowInTheStatusBar()
        Dim edit = OpenSample()
        Dim grid As DataGridView = edit.Controls("tblPosition").Base
        ' Raise calls the protected OnX method of the base control directly, so each help text
        ' appears as it would after a user action.
        grid.CurrentCell = grid.Rows(0).Cells("CellPosition")
        Assert.StartsWith("模板中的位置", Status(edit))
        Raise(edit.Controls("Model"), "SelectedIndexChanged")
        Assert.Equal("每一条勾选的数据生成一个报表文件.", Status(edit))
        Raise(edit.Controls("PictureModel"), "SelectedIndexChanged")
        Assert.Equal("不输出图片.", Status(edit))
        Raise(edit.Controls("ReportNameRole"), "Enter")
        Assert.StartsWith("输出的报表文件规则", Status(edit))
    End Sub

    <Fact>
    Public Sub AClosedEditorLeavesItsTableToTheOpenOne()
        ' The first editor is closed before a second one opens on the same model. A handler left
        ' on the closed form would raise an error box, which Answering would catch in Messages.
        OpenSample().Close()
        Dim edit As WinForm.Form = Nothing
        Answering(Sub()
                      edit = OpenModel(0)
                      Dim grid As DataGridView = edit.Controls("tblPosition").Base
                      grid.CurrentCell = grid.Rows(1).Cells("CellPosition")
                  End Sub)
        Assert.Empty(Messages)
        ' The grid of the new editor still writes its help text to the new status bar.
        Assert.StartsWith("模板中的位置", Status(edit))
    End Sub

    <Fact>
    Public Sub ChosenPathsAreStoredRelativeAndFoldersEndWithBackslash()
        Dim edit = OpenSample()
        Dim current = Tables("Sys_TemplateParameters").Current
        edit.Controls("txtPicPath").Text = "pics"
        ' Validated appends a backslash to a folder name that lacks one.
        Raise(edit.Controls("txtPicPath"), "Validated")
        Assert.Equal("pics\", current("PicPath"))
        ' The file dialog is given an absolute path, and the text box keeps it relative to the
        ' project.
        Answering(Sub() Click(edit, "btnTemplate"), Dir & "/Samples/data.xls")
        Assert.Equal(".\Samples/data.xls", edit.Controls("txtTemplateFileName").Text)
        ' The folder chosen in the dialog is stored as given, with a backslash appended; it is not
        ' made relative.
        Answering(Sub() Click(edit, "btnRptPath"), Dir & "/Samples")
        Assert.Equal(Dir & "/Samples\", current("RptPath"))
    End Sub

    <Fact>
    Public Sub OpeningTheTemplateHandsItToTheSystemOrSaysItIsMissing()
        Dim edit = OpenSample()
        ' Printed captures the console, where the host reports what it would open. The relative
        ' data source is shown resolved against ProjectPath, with backslashes.
        Assert.Contains("Open: " & ProjectPath & "Samples\data.xls", Printed(Sub() Click(edit, "lblFileTipDataSource")))
        edit.Controls("txtTemplateFileName").Text = ".\nothing.xls"
        ' A template that does not exist yields one message box instead of an open request.
        Answering(Sub() Click(edit, "lblFileTipTemplate"))
        Assert.Equal({"文件无法打开或文件不存在."}, Messages)
    End Sub

    <Fact>
    Public Sub DataSourceDialogFromTheGridSetsTheValueOnlyOnOK()
        OpenProject()
        Dim grid As DataGridView = StartMain().Controls("tblTemplate").Base
        Dim current = Tables("Sys_TemplateParameters").Current
        current("DataSourceTable") = "Old"
        ' Answering catches exceptions from an answer and keeps them as messages, so asserts
        ' inside the answer would not fail the test. The values are therefore copied out and
        ' asserted after Answering returns.
        Dim sheets As String = "", preview, temps As Integer
        Dim pick = New Action(Of System.Windows.Forms.Form)(
            Sub(f)
                Dim ds = Forms("DataSource")
                ds.Controls("TextBox1").Text = Dir & "/Samples/data.xls"
                ' Validated on the path box lists the file's sheets. Choosing one fills the
                ' preview and creates one temporary table with the TempTables_ prefix.
                Raise(ds.Controls("TextBox1"), "Validated")
                Dim combo As WinForm.ComboBox = ds.Controls("ComboBox1")
                sheets = String.Join("|", combo.Items.Cast(Of Object))
                combo.Base.SelectedIndex = 0
                Raise(combo, "SelectedIndexChanged")
                preview = ds.Controls("Table1").Table.Rows.Count
                temps = DataTables.Count(Function(t) t.Name.StartsWith("TempTables_"))
                Click(ds, "btnOK")
            End Sub)
        ' A double click on the DataSource column of row 0 opens the dialog modally.
        Dim cell = New DataGridViewCellEventArgs(grid.Columns("DataSource").Index, 0)
        Answering(Sub() Raise(grid, "CellDoubleClick", cell), pick)
        Assert.Equal("Sheet1", sheets)
        Assert.Equal(3, preview)
        Assert.Equal(1, temps)
        ' OK writes the absolute path and the sheet; the grid does not make the path relative as
        ' the editor does.
        Assert.Equal({Dir & "/Samples/data.xls", "Sheet1"}, {current("DataSource"), current("DataSourceTable")})
        ' Closing the dialog without OK leaves the stored values unchanged.
        Answering(Sub() Raise(grid, "CellDoubleClick", cell), New Action(Of System.Windows.Forms.Form)(Sub(f) f.Close()))
        Assert.Equal(Dir & "/Samples/data.xls", current("DataSource"))
        Dim account = New Action(Of System.Windows.Forms.Form)(
            Sub(f)
                Dim ds = Forms("DataSource")
                Dim panel = ds.Controls("pnlAccessUsrPwd").Base
                panel.Visible = True
                panel.Controls("TextBox1").Text = "user"
                panel.Controls("txtPwd").Text = "pw"
                ' With the account panel shown, its OK button stores the source as the user and
                ' password in brackets, followed by the sheet name.
                ds.Controls("ComboBox1").Text = "Sheet1"
                panel.Controls("btnAccessOK").PerformClick()
            End Sub)
        Answering(Sub() Raise(grid, "CellDoubleClick", cell), account)
        Assert.Equal("[user:pw]Sheet1", current("DataSource"))
    End Sub

    <Fact>
    Public Sub DataFileChosenInTheDialogListsSheetsAndReloadsTheFieldList()
        ' The sample's sheet is first set to a name the file lacks, and the field list is emptied,
        ' so both values checked later can only come from the dialog.
        Dim edit = OpenSample("DataSourceTable", "Old")
        edit.Controls("tblPosition").Table.Cols("FieldName").ComboList = ""
        Dim sheets As String = ""
        Dim browse = New Action(Of System.Windows.Forms.Form)(
            Sub(f)
                ' The browse button's file dialog is answered by a nested Answering, since this
                ' open window has already been handed to the outer answer.
                Answering(Sub() Click(Forms("DataSource"), "btnBrowse"), Dir & "/Samples/data.xls")
                Dim combo As WinForm.ComboBox = Forms("DataSource").Controls("ComboBox1")
                sheets = String.Join("|", combo.Items.Cast(Of Object))
                combo.Base.SelectedIndex = 0
                ' The dialog is closed without OK, yet the editor still receives the relative path
                ' and the chosen sheet and reloads the field list.
                f.Close()
            End Sub)
        Answering(Sub() Click(edit, "btnDataSource"), browse)
        Assert.Equal("Sheet1", sheets)
        Assert.Equal({".\Samples/data.xls", "Sheet1"}, {edit.Controls("txtDataSource").Text, edit.Controls("txtDataSourceTable").Text})
        Assert.Equal("姓名|金额|部门", edit.Controls("tblPosition").Table.Cols("FieldName").ComboList)
    End Sub

    <Fact>
    Public Sub CsvAndAccessFilesShowTheirOwnControls()
        Dim edit = OpenSample()
        ' Only the extension of the browsed file decides which controls are shown; each of these
        ' files holds a single character.
        File.WriteAllText(Dir & "/a.csv", "x")
        File.WriteAllText(Dir & "/a.mdb", "x")
        Dim csv, access As Boolean
        Dim browse = New Action(Of System.Windows.Forms.Form)(
            Sub(f)
                Dim ds = Forms("DataSource")
                ' A .csv file shows the CSV check box, and a .mdb file shows the account panel.
                Answering(Sub() Click(ds, "btnBrowse"), Dir & "/a.csv")
                csv = ds.Controls("chkCsv").Visible
                Answering(Sub() Click(ds, "btnBrowse"), Dir & "/a.mdb")
                access = ds.Controls("pnlAccessUsrPwd").Visible
                ' The close runs under Answering, so any message box raised while closing is
                ' caught as well.
                Answering(AddressOf f.Close)
            End Sub)
        Answering(Sub() Click(edit, "btnDataSource"), browse)
        Assert.True(csv)
        Assert.True(access)
        ' Messages is shared across nested calls, so the connection failure raised for the .mdb
        ' file is found here.
        Assert.Contains("数据源无法连通! 尝试填入用户和密码,重试看看.", Messages)
    End Sub
End Class
