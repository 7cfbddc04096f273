Imports System.IO
Imports Foxtable
Imports Xunit

''' <summary>
''' Each test opens the sample editor and runs inside OnReports, which fails the test unless the
''' action ran to its end.
''' </summary>
Public Class ReportTests
    ''' <summary>Runs the action on the report window of the sample model (changed as given), data loaded.</summary>
    Private Shared Sub WithData(action As Action(Of WinForm.Form), Optional column As String = Nothing, Optional value As String = Nothing)
        OnReports(OpenSample(column, value), Sub(reports)
                                                 ClickItem(reports, "tbToolBar", "mnuLoadData")
                                                 action(reports)
                                             End Sub)
    End Sub

    ''' <summary>
    ''' Calls a project function directly with the report window and the sample model row. It
    ''' returns whether reports were written.
    ''' </summary>
    Private Shared Function Generate(reports As WinForm.Form) As Boolean
        Return Functions.Execute("AE3U6KAXVvJRJrSVX", New StripItemEventArgs With {.Form = reports}, DataTables("Sys_TemplateParameters").Find("_Identify = 1"))
    End Function

    ''' <summary>
    ''' Joins the lines of the list box, which is the window's progress log, with line feeds.
    ''' </summary>
    Private Shared Function Status(reports As WinForm.Form) As String
        Dim list As WinForm.ListBox = reports.Controls("ListBox1")
        Return String.Join(vbLf, list.Items.Cast(Of Object))
    End Function

    <Fact>
    Public Sub DataIsLoadedTickedAndTicksCanBeFlipped()
        WithData(Sub(reports)
                     Dim tbl As Foxtable.Table = reports.Controls("tblData").Table
                     ' Loading puts a Boolean 选择 column before the sheet's three columns and ticks
                     ' every row.
                     Assert.Equal({"选择", "姓名", "金额", "部门"}, tbl.Cols.Select(Function(c) c.Name))
                     Assert.All(tbl.Rows, Sub(r) Assert.True(r("选择")))
                     Assert.Equal(3, CType(reports.Controls("tblData").Base, DataGridView).Rows.Count)
                     ' Invert clears the tick on every row, and the all box sets them again.
                     Click(reports, "btnInvert")
                     Assert.All(tbl.Rows, Sub(r) Assert.False(r("选择")))
                     reports.Controls("chkAll").Checked = True
                     Assert.All(tbl.Rows, Sub(r) Assert.True(r("选择")))
                 End Sub)
    End Sub

    <Fact>
    Public Sub CheckPassesAndFailsOnAMissingFile()
        WithData(Sub(reports)
                     Dim e As New StripItemEventArgs With {.Form = reports}
                     ' Called with only the window, this check passes on the sample and logs each
                     ' position it checks.
                     Assert.True(Functions.Execute("AVYJy9rTFi8bDQ48n", e))
                     Assert.Contains("正在检测定位：B4", Status(reports))
                     ' The check reads its paths from these variables, so a missing template, and
                     ' then a missing data file, each makes it fail.
                     Vars("LM_TemplateFileName") = Dir & "/none.docx"
                     Assert.False(Functions.Execute("AVYJy9rTFi8bDQ48n", e))
                     Vars("LM_DataSourceFile") = Dir & "/none.xls"
                     Assert.False(Functions.Execute("AVYJy9rTFi8bDQ48n", e))
                     Assert.EndsWith("(可以通过禁用一部分进行调试).", Status(reports))
                 End Sub)
    End Sub

    <Fact>
    Public Sub AnErrorInEventCodeIsShownAndTheWindowGoesOn()
        WithData(Sub(reports)
                     ' The error from the unknown sheet becomes a single message box, caught while
                     ' loading, and the window still runs the check afterwards.
                     Assert.Equal({"No sheet NoSheet"}, Messages)
                     ClickItem(reports, "tbToolBar", "mnuCheck")
                     Assert.Contains("正在检测数据源", Status(reports))
                 End Sub, "DataSourceTable", "NoSheet")
    End Sub

    <Fact>
    Public Sub ExcelReportsForTickedRowsWithEnabledPositionsNamedByTheRule()
        WithData(Sub(reports)
                     ' The second data row is unticked and position B3 is disabled, which leaves
                     ' two of the three rows to be written.
                     reports.Controls("tblData").Table.Rows(1)("选择") = False
                     DataTables("Sys_CellPosition").Find("CellPosition = 'B3'")("Enabled") = False
                     ClickItem(reports, "tbToolBar", "mnuGenerate")
                     Assert.StartsWith("Done.", Status(reports).Split(vbLf).Last())
                 End Sub, "ReportNameRole", "[部门]-[姓名]")
        Assert.Equal({"研发-王五.xls", "销售-张三.xls"}, Directory.GetFiles(Dir & "/Reports").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim sheet = New XLS.Book(Dir & "/Reports/销售-张三.xls").Sheets(0)
        ' Cells are zero-based. (1,1) is B2 and holds the name; (2,1) is B3 and is empty because
        ' it is disabled; (3,1) is B4 and holds its fixed text.
        Assert.Equal({"张三", "", "已审核"}, {sheet(1, 1).Value, sheet(2, 1).Value, sheet(3, 1).Value})
    End Sub

    <Fact>
    Public Sub EachModelsReportsComeFromItsOwnTemplateIntoItsOwnFolder()
        OpenSample()
        Dim model = DataTables("Sys_TemplateParameters").AddNew()
        ' A second model of the same type gets its own template and report folder. Its template is
        ' the sample's template with A1 set to "B".
        For Each pair In {"LMName=示例模型B", "LMType=示例", "TemplateFileName=.\Samples\b.xls", "DataSource=.\Samples\data.xls", "DataSourceTable=Sheet1", "RptPath=.\B\"}
            model(pair.Split("="c)(0)) = pair.Split("="c)(1)
        Next
        Dim book As New XLS.Book(Dir & "/Samples/template.xls")
        book.Sheets(0)(0, 0).Value = "B"
        book.Save(Dir & "/Samples/b.xls")
        Click(Forms("LiumaMain"), "btnRefresh")
        ' Indexes 0 and 1 are the two models under the type node after the refresh.
        For Each index In {0, 1}
            OnReports(OpenModel(index), Sub(reports)
                                            ClickItem(reports, "tbToolBar", "mnuLoadData")
                                            ClickItem(reports, "tbToolBar", "mnuGenerate")
                                        End Sub)
        Next
        ' Model B's report lands in its own folder and carries the "B" from its own template.
        Assert.Equal("B", New XLS.Book(Dir & "/B/张三data.xls").Sheets(0)(0, 0).Value)
    End Sub

    <Fact>
    Public Sub ReportNameDefaultsToTheFirstColumnAndData()
        ' With an empty rule, each file is named after the row's first column value followed by
        ' "data", and every ticked row writes one file.
        WithData(Sub(reports) Assert.True(Generate(reports)), "ReportNameRole", "")
        Assert.True(File.Exists(Dir & "/Reports/李四data.xls"))
    End Sub

    <Fact>
    Public Sub WordAndPowerPointReportsAreWrittenFromTheirTemplates()
        ' Each extension uses a fresh project copy, so Reports holds exactly one file per data
        ' row, three in all.
        For Each ext In {".docx", ".pptx"}
            WithData(Sub(reports)
                         File.WriteAllText(Dir & "/Samples/t" & ext, ext)
                         Assert.True(Generate(reports))
                     End Sub, "TemplateFileName", ".\Samples\t" & ext)
            ' The template here is plain text, and the written report holds the same text.
            Assert.Equal(ext, File.ReadAllText(Dir & "/Reports/张三data" & ext))
            Assert.Equal(3, Directory.GetFiles(Dir & "/Reports").Length)
        Next
    End Sub

    <Fact>
    Public Sub PdfFormFieldsAreFilled()
        WithData(Sub(reports)
                     ' Builds a PDF whose AcroForm has one text field named B2, the same name as a
                     ' position.
                     Dim pdf As New PdfSharp.Pdf.PdfDocument()
                     pdf.AddPage()
                     Dim field As New PdfSharp.Pdf.PdfDictionary(pdf)
                     field.Elements.SetName("/FT", "/Tx")
                     field.Elements.SetString("/T", "B2")
                     pdf.Internals.AddObject(field)
                     Dim form As New PdfSharp.Pdf.PdfDictionary(pdf)
                     form.Elements("/Fields") = New PdfSharp.Pdf.PdfArray(pdf, field.Reference)
                     pdf.Internals.AddObject(form)
                     pdf.Internals.Catalog.Elements("/AcroForm") = form.Reference
                     pdf.Save(Dir & "/Samples/t.pdf")
                     ' Only the B2 position stays, so the field receives the row's name.
                     DataTables("Sys_CellPosition").DeleteFor("CellPosition <> 'B2'")
                     Assert.True(Generate(reports))
                 End Sub, "TemplateFileName", ".\Samples\t.pdf")
        Dim filled = PdfSharp.Pdf.IO.PdfReader.Open(Dir & "/Reports/王五data.pdf", PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
        Assert.Equal("王五", CType(filled.AcroForm.Fields("B2"), PdfSharp.Pdf.AcroForms.PdfTextField).Text)
    End Sub

    <Fact>
    Public Sub OtherTemplateTypesAreRefused()
        WithData(Sub(reports)
                     ' A template with any other extension is refused, and the reason is the last
                     ' log line.
                     Assert.False(Generate(reports))
                     Assert.StartsWith("The template file model that cannot be processed", Status(reports).Split(vbLf).Last())
                 End Sub, "TemplateFileName", ".\Samples\t.txt")
    End Sub

    <Fact>
    Public Sub FieldNamesOfABookSheetAndXlsAvailable()
        OpenProject()
        ' The argument is the file in brackets followed by the sheet name; a sheet the file lacks
        ' gives Nothing.
        Assert.Equal("姓名|金额|部门", Functions.Execute("AjXkmUBlTmoDa4B3x", "[" & Dir & "/Samples/data.xls]Sheet1"))
        Assert.Null(Functions.Execute("AjXkmUBlTmoDa4B3x", "[" & Dir & "/Samples/data.xls]NoSheet"))
        Assert.True(Functions.Execute("AVwJonihDszEzZkb2"))
    End Sub
End Class
