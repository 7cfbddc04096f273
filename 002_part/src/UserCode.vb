' Generates Excel, Word, PowerPoint and PDF reports from the rows of a spreadsheet loaded into a
' form grid, and keeps the stored report models those runs use. A model is a
' Sys_TemplateParameters row plus its Sys_CellPosition rows. Each position names a place in the
' template (a cell address, bookmark, shape or form field) and holds a text in which [column]
' markers are replaced by the current data row's values. The loader imports a sheet into a
' TempTables_ table that has a tick column. The generators then walk the ticked rows, fill one
' copy of the template per row through ReportValues and FillFields, and save each copy where
' ReportFile says. Shared state lives in Vars (template path, data-source path, tick column name,
' current model identifier), and Option Compare Text makes string =, <> and Select Case ignore
' case, while String.Contains, StartsWith and Regex stay case-sensitive.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports Foxtable

''' <summary>
''' Methods are called by name through Functions.Execute, so each public one takes its inputs as
''' positional entries of an Object array and returns an untyped value; the Private helpers near the
''' end can only be reached from inside this module.
''' </summary>
Public Module UserCode


    Function AIItYr0GVKi53Iczb(ByVal Args() As Object)

        Return Nothing
    End Function


    ''' <summary>
    ''' Args(0) is the toolbar event, whose form must hold tblData, tblCellPosition, ListBox1 and
    ''' ProgressBar1, and Args(1) is the model's Sys_TemplateParameters row. The template type is
    ''' tested inside the loop, once per ticked row.
    ''' </summary>
    Function AUK4mAVEFXmuj3Ygp(ByVal Args() As Object)

        Dim e As Foxtable.StripItemEventArgs = Args(0)
        '窗体中的控件
        Dim rowDetailData As Foxtable.DataRow = Args(1)

        Dim _Identify As Integer
        Dim LMName As String
        Dim TemplateName As String
        Dim TemplateFileName As String
        Dim LMType As String
        Dim ReportNameRole As String
        Dim Model As String
        Dim PictureModel As String
        Dim DataSource As String
        Dim DataSourceFile As String
        Dim DataSourceTable As String
        Dim DataSourceServer As String
        Dim DataSourceUser As String
        Dim DataSourcePassword As String


        Dim tblData As Foxtable.WinForm.Table
        Dim tblCellPosition As Foxtable.WinForm.Table

        Dim lbStatus As Foxtable.WinForm.ListBox
        Dim iMax As Integer
        Dim pgbStatus As Foxtable.WinForm.ProgressBar

        Dim posRow As Integer
        Dim rowPosition As Integer = 1

        Dim rowMain As Foxtable.Row

        ' Stored paths may be relative to the project and start with .\, so getAppPath mode 1
        ' turns them into full paths before the template name is tested.
        _Identify = rowDetailData("_Identify")
        LMName = rowDetailData("LMName")
        TemplateName = rowDetailData("TemplateName")
        TemplateFileName = rowDetailData("TemplateFileName")
        TemplateFileName = Functions.Execute("getAppPath", TemplateFileName, 1)
        LMType = rowDetailData("LMType")

        ReportNameRole = rowDetailData("ReportNameRole")

        Model = rowDetailData("Model")

        PictureModel = rowDetailData("PictureModel")

        DataSource = rowDetailData("DataSource")
        DataSource = Functions.Execute("getAppPath", DataSource, 1)
        DataSourceFile = rowDetailData("DataSource")
        DataSourceFile = Functions.Execute("getAppPath", DataSourceFile, 1)
        DataSourceTable = rowDetailData("DataSourceTable")
        DataSourceServer = rowDetailData("DataSourceServer")
        DataSourceUser = rowDetailData("DataSourceUser")
        DataSourcePassword = rowDetailData("DataSourcePassword")


        tblData = e.Form.Controls("tblData")
        tblCellPosition = e.Form.Controls("tblCellPosition")

        lbStatus = e.Form.Controls("ListBox1")

        pgbStatus = e.Form.Controls("ProgressBar1")
        pgbStatus.Visible = True
        ' Counts the ticked rows only, e.g. 5 ticked out of 8 gives a progress maximum of 5, and
        ' posRow then moves up once per ticked row.
        iMax = tblData.Table.Compute("Count(" & Vars("Var_CheckText_Cn") & ")", Vars("Var_CheckText_Cn") & " = 1")
        pgbStatus.Minimum = 0
        pgbStatus.Value = 0
        posRow = 0
        pgbStatus.Maximum = iMax

        lbStatus.Items.Add("提取『流马』信息完成,准备生成报表...")

        ' The tick column is locked while reports are made, so the set of ticked rows cannot
        ' change in the middle of the loop; it is unlocked after the loop.
        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = False
        For Each rowMain In tblData.Table.Rows

            If rowMain(Vars("Var_CheckText_Cn")) Then
                ' Selects the row being processed in the grid, so the highlighted row matches the
                ' latest status message.
                tblData.Table.Position = rowMain.Index
                lbStatus.Items.Add("正在生成 " & rowMain(1) & " 报表...")

                ' The bar is set before the report is made, so it shows how many reports are
                ' already finished; after the loop it is forced to iMax.
                pgbStatus.Value = posRow

                If TemplateFileName.Contains(".xlsx") OrElse TemplateFileName.Contains(".xls") OrElse TemplateFileName.Contains(".xlsm") Then

                    Functions.Execute("createRpt_xls", e, rowMain, tblCellPosition)

                ElseIf TemplateFileName.Contains(".docx") OrElse TemplateFileName.Contains(".doc") OrElse TemplateFileName.Contains(".docm") Then

                    Functions.Execute("createRpt_doc", e, rowMain)
                    ' createRpt_doc builds a document for every ticked row itself, through
                    ' TickedRows, so one call covers all of them and the loop stops here.
                    Exit For

                ElseIf TemplateFileName.Contains(".pptx") OrElse TemplateFileName.Contains(".ppt") OrElse TemplateFileName.Contains(".pptm") Then

                    Functions.Execute("createRpt_ppt", e, rowMain)

                Else

                    lbStatus.Items.Add("无法处理的模板文件模型,目前只支持excel,word,powerpoint三种格式.")
                    Return False

                End If

                posRow = posRow + 1
            End If

        Next

        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = True


        lbStatus.Items.Add("已全部完成。完成时间：" & Now)
        ' Selecting the last item brings the newest message into view in the list box.
        lbStatus.SelectedIndex = lbStatus.Items.Count - 1

        pgbStatus.Value = iMax


        Return True

    End Function

    ''' <summary>
    ''' Same setup as AUK4mAVEFXmuj3Ygp, but the template type is tested once before any loop. Excel
    ''' templates get one createRpt_xls call per ticked row, Word templates get one createRpt_doc
    ''' call for all ticked rows, and any other type, PowerPoint included, ends with False.
    ''' </summary>
    Function Azw69696Ea5hidZq4(ByVal Args() As Object)
        Dim e As Foxtable.StripItemEventArgs = Args(0)
        '窗体中的控件
        Dim rowDetailData As Foxtable.DataRow = Args(1)

        Dim _Identify As Integer
        Dim LMName As String
        Dim TemplateName As String
        Dim TemplateFileName As String
        Dim LMType As String
        Dim ReportNameRole As String
        Dim Model As String
        Dim PictureModel As String
        Dim DataSource As String
        Dim DataSourceFile As String
        Dim DataSourceTable As String
        Dim DataSourceServer As String
        Dim DataSourceUser As String
        Dim DataSourcePassword As String


        Dim tblData As Foxtable.WinForm.Table
        Dim tblCellPosition As Foxtable.WinForm.Table

        Dim lbStatus As Foxtable.WinForm.ListBox
        Dim iMax As Integer
        Dim pgbStatus As Foxtable.WinForm.ProgressBar

        Dim posRow As Integer
        Dim rowPosition As Integer = 1

        Dim rowMain As Foxtable.Row

        _Identify = rowDetailData("_Identify")
        LMName = rowDetailData("LMName")
        TemplateName = rowDetailData("TemplateName")
        TemplateFileName = rowDetailData("TemplateFileName")
        TemplateFileName = Functions.Execute("getAppPath", TemplateFileName, 1)
        LMType = rowDetailData("LMType")

        ReportNameRole = rowDetailData("ReportNameRole")

        Model = rowDetailData("Model")

        PictureModel = rowDetailData("PictureModel")

        DataSource = rowDetailData("DataSource")
        DataSource = Functions.Execute("getAppPath", DataSource, 1)
        DataSourceFile = rowDetailData("DataSource")
        DataSourceFile = Functions.Execute("getAppPath", DataSourceFile, 1)
        DataSourceTable = rowDetailData("DataSourceTable")
        DataSourceServer = rowDetailData("DataSourceServer")
        DataSourceUser = rowDetailData("DataSourceUser")
        DataSourcePassword = rowDetailData("DataSourcePassword")


        tblData = e.Form.Controls("tblData")
        tblCellPosition = e.Form.Controls("tblCellPosition")

        lbStatus = e.Form.Controls("ListBox1")

        pgbStatus = e.Form.Controls("ProgressBar1")
        pgbStatus.Visible = True
        iMax = tblData.Table.Compute("Count(" & Vars("Var_CheckText_Cn") & ")", Vars("Var_CheckText_Cn") & " = 1")
        pgbStatus.Minimum = 0
        pgbStatus.Value = 0
        posRow = 0
        pgbStatus.Maximum = iMax

        lbStatus.Items.Add("提取『流马』信息完成,准备生成报表...")

        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = False
        If TemplateFileName.Contains(".xlsx") OrElse TemplateFileName.Contains(".xls") OrElse TemplateFileName.Contains(".xlsm") Then
            For Each rowMain In tblData.Table.Rows

                If rowMain(Vars("Var_CheckText_Cn")) Then
                    tblData.Table.Position = rowMain.Index
                    lbStatus.Items.Add("正在生成 " & rowMain(1) & " 报表...")

                    pgbStatus.Value = posRow

                    ' Each call fills and saves one workbook for this row, using the positions in
                    ' tblCellPosition.
                    Functions.Execute("createRpt_xls", e, rowMain, tblCellPosition)

                    posRow = posRow + 1
                End If

            Next
        ElseIf TemplateFileName.Contains(".docx") OrElse TemplateFileName.Contains(".doc") OrElse TemplateFileName.Contains(".docm") Then
            Functions.Execute("createRpt_doc", e)
        Else

            lbStatus.Items.Add("无法处理的模板文件模型,目前只支持excel,word格式.")
            Return False
        End If

        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = True


        lbStatus.Items.Add("已全部完成。完成时间：" & Now)
        lbStatus.SelectedIndex = lbStatus.Items.Count - 1

        pgbStatus.Value = iMax


        Return True

    End Function

#Region "获取excel表格"
    ''' <summary>
    ''' 获取excel表格
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AjXkmUBlTmoDa4B3x(ByVal Args() As Object)

        Try

            ' Args(0) is either a reference of the form [Book.xlsx]SheetName or a plain workbook
            ' path. The result is the first row of that sheet joined with |, or Nothing when any
            ' step fails.
            Dim path As String = Args(0)
            Dim bookName, strTemp As String

            Dim sheetName As String = "Sheet1"

            If path.Contains(".xls") Then

                If path.Contains(".xlsx]") Then
                    ' Regex.Split treats the separator as a pattern. For [Report.xlsx]Data it
                    ' gives [Report and Data, so once the [ is removed bookName is Report.xlsx and
                    ' the sheet is Data.
                    Dim arr As String() = Regex.Split(path, ".xlsx]")
                    bookName = arr(0) & ".xlsx"
                    bookName = bookName.Replace("[", "")
                    ' Split always returns at least one element. With no closing "]" there is only
                    ' one, and the default sheet is used.
                    If arr.Length > 1 Then
                        sheetName = arr(1)
                    End If


                Else
                    Dim arr As String() = Regex.Split(path, ".xls]")
                    bookName = arr(0) & ".xls"
                    bookName = bookName.Replace("[", "")
                    If arr.Length > 1 Then
                        sheetName = arr(1)
                    Else
                        ' A path with no bracketed sheet, such as Report.xls, is used whole as the
                        ' workbook name, and the sheet stays Sheet1.
                        bookName = path.Replace("[", "")
                    End If

                End If

            End If


            Dim book As New Foxtable.XLS.Book(bookName)


            Dim sheet As Foxtable.XLS.Sheet
            sheet = book.Sheets(sheetName)

            For i As Integer = 0 To sheet.Cols.Count - 1
                ' Every header cell is prefixed with |, so the headers Name and Qty build
                ' |Name|Qty.
                strTemp = strTemp & "|" & sheet(0, i).Value
            Next

            ' Dropping the first character removes the leading |, giving Name|Qty. A sheet with no
            ' columns leaves strTemp empty, so Right gets a length of -1 and raises, and the Catch
            ' returns Nothing.
            strTemp = Right(strTemp, Len(strTemp) - 1)

            Return strTemp

        Catch ex As Exception
            Return Nothing
        End Try


    End Function

#End Region

#Region "设置窗体样式"
    ''' <summary>
    ''' 设置窗体样式
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function A5ED6Sd5am8GwoJYT(ByVal Args() As Object)


        ' Applies one look to every control on the form given in Args(0). The listed control kinds
        ' get visual style value 6 through their underlying control, and buttons also get a
        ' 10-point font.
        Dim _Form As Foxtable.WinForm.Form = Args(0)
        _Form.TootlTipTitle = ""
        ' One Font instance is created and shared by every button on the form.
        Dim Font As New Font("微软雅黑", 10)

        For Each _Control As Object In _Form.Controls

            If TypeOf _Control Is Foxtable.WinForm.TextBox _
                OrElse TypeOf _Control Is Foxtable.WinForm.ComboBox _
                OrElse TypeOf _Control Is Foxtable.WinForm.Button _
                OrElse TypeOf _Control Is Foxtable.WinForm.DateTimePicker _
                OrElse TypeOf _Control Is Foxtable.WinForm.TabControl _
                OrElse TypeOf _Control Is Foxtable.WinForm.CheckedComboBox _
                OrElse TypeOf _Control Is Foxtable.WinForm.TopicBar Then
                ' basecontrol is reached by late binding on Object, so the property names are
                ' resolved only at run time.
                _Control.basecontrol.visualstyle = 6
            End If

            If TypeOf _Control Is Foxtable.WinForm.Button Then
                _Control.basecontrol.font = Font
            End If


        Next

    End Function

#End Region

    Function AxZwI70f7i9RoMia1(ByVal Args() As Object)

        Dim _Form As Foxtable.WinForm.Form = Args(0)

        Dim fontName As String = "微软雅黑"

        ' The toolbar is styled first and the status bar second inside one Try. On a form without
        ' tbToolBar the first failure skips the rest, so stStatusBar stays unstyled. Errors are
        ' swallowed, and the function returns Nothing either way.
        Try
            Dim vStripControl As Object

            vStripControl = _Form.Strips("tbToolBar").BaseControl
            vStripControl.RenderMode = ToolStripRenderMode.Professional
            vStripControl.Height = 60

            vStripControl = _Form.Strips("stStatusBar").BaseControl
            vStripControl.RenderMode = ToolStripRenderMode.ManagerRenderMode
            ' AutoSize is turned off first, so the fixed 20-pixel height is kept instead of being
            ' recomputed from the contents.
            vStripControl.AutoSize = False
            vStripControl.Height = 20
            vStripControl.font = New Font(fontName, 9.5)


        Catch ex As Exception

        End Try

    End Function

    Function AOeAhcWWC3rgFzvKz(ByVal Args() As Object)
        Return 0
    End Function

    Function AVwJonihDszEzZkb2(ByVal Args() As Object)

        Try

            ' Only an empty book is constructed and nothing is saved. True means construction
            ' worked, and False means it raised.
            Dim book As New Foxtable.XLS.Book()

            Return True

        Catch ex As Exception

            Return False
        End Try


    End Function

#Region "清空数据库临时表"
    ''' <summary>
    ''' 清空数据库临时表
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AOTJ12BsEmGNoXkfd(ByVal Args() As Object)
        ' Collects the deleted table names joined with |, newest first; its length only decides
        ' whether the project is compacted.
        Dim vTablesDelete As String = ""
        Dim vAdoxBuilder As New Foxtable.ADOXBuilder()
        '打开连接    
        vAdoxBuilder.Open()
        For Each vDataTable As Foxtable.DataTable In DataTables
            ' Removes every table whose name contains TempTables_, the prefix A6hrKW0LedHHHgJGV
            ' gives each imported sheet. String.Contains is case-sensitive here.
            If vDataTable.Name.Contains("TempTables_") Then
                vTablesDelete = vDataTable.Name + "|" + vTablesDelete
                vAdoxBuilder.DeleteTable(vDataTable.Name) '删除表    
            End If
        Next
        '关闭连接    
        vAdoxBuilder.Close()

        ' Compacting runs only when at least one table was deleted, so a call with nothing to
        ' clean skips it.
        If vTablesDelete.Length > 0 Then
            '压缩数据库    
            Foxtable.Syscmd.Project.Compact(False)

        End If
    End Function
#End Region

#Region "检测报表生成"
    ''' <summary>
    ''' 检测报表生成
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AVYJy9rTFi8bDQ48n(ByVal Args() As Object)
        ' Checks a model before generation. Both files named in Vars must exist, and the
        ' data-source workbook must hold a sheet named Vars("LM_DataSourceTableName"). For Excel
        ' templates each cell position is listed. The result is False when a file is missing, and
        ' otherwise it is the outcome of the sheet search.
        Dim e As Foxtable.StripItemEventArgs = Args(0)
        Dim retVal As Boolean = True


        Dim tblCellPosition As Foxtable.WinForm.Table

        Dim lbStatus As Foxtable.WinForm.ListBox
        Dim iMax As Integer
        Dim pgbStatus As Foxtable.WinForm.ProgressBar

        Dim posRow As Integer


        tblCellPosition = e.Form.Controls("tblCellPosition")

        lbStatus = e.Form.Controls("ListBox1")

        pgbStatus = e.Form.Controls("ProgressBar1")
        pgbStatus.Visible = True
        ' The progress maximum is the number of position rows with a non-null LMIdentify; the bar
        ' is only ever set to 0 and then to iMax.
        iMax = tblCellPosition.Table.Compute("Count(LMIdentify)")
        pgbStatus.Minimum = 0
        pgbStatus.Value = 0
        posRow = 0
        pgbStatus.Maximum = iMax

        lbStatus.Items.Add("开始时间：" & Now)

        lbStatus.Items.Add("检测模型是否有错误...")

        ' A missing file ends the check here: the check fails.
        If FileSys.FileExists(Vars("LM_DataSourceFile")) = False Then
            lbStatus.Items.Add("【数据来源】不存在,无法继续...")
            lbStatus.Items.Add("模型检测失败,①请检查数据源文件是否存在;②请检查模板文件是否存在;③请核对定位表单元格对应值是否正确(可以通过禁用一部分进行调试).")
            Return False
        End If
        If FileSys.FileExists(Vars("LM_TemplateFileName")) = False Then
            lbStatus.Items.Add("【模板文件】不存在,无法继续...")
            lbStatus.Items.Add("模型检测失败,①请检查数据源文件是否存在;②请检查模板文件是否存在;③请核对定位表单元格对应值是否正确(可以通过禁用一部分进行调试).")
            Return False
        End If


        Dim xlsApp As New Microsoft.Office.Interop.Excel.ApplicationClass

        lbStatus.Items.Add("正在检测数据源： " & Vars("LM_DataSourceFile") & "...")
        ' Opens the data-source workbook in an Excel instance started through COM interop, so its
        ' sheet names can be read.
        Dim xlsWorkBk As Microsoft.Office.Interop.Excel.Workbook = xlsApp.Workbooks.Open(Vars("LM_DataSourceFile"))

        Dim xlsItem As Microsoft.Office.Interop.Excel.Worksheet



        ' Because of Option Compare Text the name test ignores case. retVal ends up reflecting
        ' this search: True only when a sheet of that name is found.
        For Each xlsItem In xlsWorkBk.Worksheets
            lbStatus.Items.Add("正在检测表： " & xlsItem.Name & "...")
            If xlsItem.Name = Vars("LM_DataSourceTableName") Then
                lbStatus.Items.Add("表单正确： " & xlsItem.Name & "...")
                retVal = True

                Exit For
            Else
                retVal = False
            End If

        Next


        ' The type comes from the real file extension, lowercased, so Report.XLSX and Report.xlsx
        ' both land in the Excel case.
        Dim dbFile As New Foxtable.FileInfo(Vars("LM_TemplateFileName"))
        Dim fileExtension As String = dbFile.Extension.ToLower


        Dim rowMain As Foxtable.Row

        Select Case fileExtension

            Case ".xlsx", ".xls", ".xlsm"

                lbStatus.Items.Add("正在检测模板定位： " & Vars("LM_TemplateFileName") & "...")

                xlsWorkBk = xlsApp.Workbooks.Open(Vars("LM_TemplateFileName"))

                ' The positions are only listed in the status box; no template cell is read or
                ' compared.
                For Each rowMain In tblCellPosition.Table.Rows
                    lbStatus.Items.Add("正在检测定位：" & rowMain("CellPosition"))
                Next

                xlsWorkBk.Close()

                xlsApp.Quit()

                lbStatus.Items.Add("检测已全部完成。完成时间：" & Now)
                lbStatus.SelectedIndex = lbStatus.Items.Count - 1


            Case ".docx", ".doc", ".docm"

            Case ".pptx", ".ppt", ".pptm"


        End Select


        pgbStatus.Value = iMax

        Return retVal
    End Function

#End Region

#Region "生成报表"
    ''' <summary>
    ''' 生成报表
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AE3U6KAXVvJRJrSVX(ByVal Args() As Object)
        ' Main generation entry. Args(0) is the toolbar event. The template type comes from
        ' Vars("LM_TemplateFileName"), which must already hold a full path because ReportFile and
        ' the generators open it directly.
        Dim e As Foxtable.StripItemEventArgs = Args(0)


        Dim rowDetailData As Foxtable.DataRow = Args(1)

        Dim tblData As Foxtable.WinForm.Table
        Dim tblCellPosition As Foxtable.WinForm.Table

        Dim lbStatus As Foxtable.WinForm.ListBox
        Dim iMax As Integer
        Dim pgbStatus As Foxtable.WinForm.ProgressBar

        Dim posRow As Integer
        Dim rowPosition As Integer = 1

        Dim rowMain As Foxtable.Row


        tblData = e.Form.Controls("tblData")
        tblCellPosition = e.Form.Controls("tblCellPosition")

        lbStatus = e.Form.Controls("ListBox1")

        pgbStatus = e.Form.Controls("ProgressBar1")
        pgbStatus.Visible = True
        iMax = tblData.Table.Compute("Count(" & Vars("Var_CheckText_Cn") & ")", Vars("Var_CheckText_Cn") & " = 1")
        pgbStatus.Minimum = 0
        pgbStatus.Value = 0
        posRow = 0
        pgbStatus.Maximum = iMax

        lbStatus.Items.Add("The parameters are ready to be generated...")

        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = False

        Dim dbFile As New Foxtable.FileInfo(Vars("LM_TemplateFileName"))
        Dim fileExtension As String = dbFile.Extension.ToLower

        Select Case fileExtension

            ' Excel is the only generator that handles one row per call. The Word, PowerPoint and
            ' PDF generators walk the ticked rows themselves, so each of them is called once.
            Case ".xlsx", ".xls", ".xlsm"

                For Each rowMain In tblData.Table.Rows

                    If rowMain(Vars("Var_CheckText_Cn")) Then
                        tblData.Table.Position = rowMain.Index
                        lbStatus.Items.Add("Report is being generated " & rowMain(1))

                        pgbStatus.Value = posRow

                        Functions.Execute("createRpt_xls", e, rowMain, tblCellPosition)

                        posRow = posRow + 1
                    End If

                Next

            Case ".docx", ".doc", ".docm"

                Functions.Execute("createRpt_doc", e)


            Case ".pptx", ".ppt", ".pptm"

                Functions.Execute("createRpt_ppt", e, tblData)


            Case ".pdf"

                Functions.Execute("createRpt_pdf", e)

            Case Else

                lbStatus.Items.Add("The template file model that cannot be processed currently only supports several formats such as excel, word, powerpoint, pdf, etc.")
                ' The tick column is unlocked before this early return too, so an unsupported
                ' template still leaves the grid editable.
                tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = True
                Return False

        End Select

        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = True

        lbStatus.Items.Add("Done. " & Now)
        lbStatus.SelectedIndex = lbStatus.Items.Count - 1

        pgbStatus.Value = iMax

        Return True

    End Function

#End Region

    Function AReX8f4KNsqyKqavV(ByVal Args() As Object)

    End Function

#Region "删除流程模型"
    ''' <summary>
    ''' 删除流程模型
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AWD1YtEWUSXExFdcF(ByVal Args() As Object)


        ' Args(0) is a model identifier placed into both filters as a number. The model row and
        ' all of its cell position rows are removed together, so no positions stay behind for a
        ' deleted model.
        Dim tb As Foxtable.DataTable = DataTables("Sys_TemplateParameters")
        tb.DeleteFor("_Identify = " & Args(0))
        tb = Nothing

        Dim tbCellPosition As Foxtable.DataTable = DataTables("Sys_CellPosition")
        tbCellPosition.DeleteFor("LMIdentify = " & Args(0))
        tbCellPosition = Nothing

    End Function
#End Region

    Function A8fAzOkCiFUxDelcP(ByVal Args() As Object)

        Try

            ' Args(0) is the workbook path and Args(1) the sheet name. The result is the sheet's
            ' first row joined with |, e.g. Name|Qty, or Nothing on any failure.
            Dim excelFileName As String = Args(0)
            Dim sheetName As String = Args(1)
            ' getAppPath mode 1 only rewrites values that start with .\, so an ordinary sheet name
            ' comes back unchanged.
            sheetName = Functions.Execute("getAppPath", sheetName, 1)

            Dim strTemp As String


            Dim book As New Foxtable.XLS.Book(excelFileName)

            Dim sheet As Foxtable.XLS.Sheet

            sheet = book.Sheets(sheetName)

            For i As Integer = 0 To sheet.Cols.Count - 1
                strTemp = strTemp & "|" & sheet(0, i).Value
            Next

            strTemp = Right(strTemp, Len(strTemp) - 1)

            Return strTemp

        Catch ex As Exception
            Return Nothing
        End Try


    End Function

#Region "设置表格列标题"
    ''' <summary>
    ''' 设置表格列标题: 按当前语言取列标题
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AEGQCRF74cTo2fuCa(ByVal Args() As Object)
        ' Args(0) is a grid table whose column captions come from one sys_Paramters row holding a
        ' |-separated list in pa_value.
        Dim tb As Foxtable.Table = Args(0)

        Dim pa_Name As String = "En"

        Dim vDataRow As Foxtable.DataRow

        ' Looks up the current language by its value to get a code. When no row matches, the
        ' default En is kept.
        vDataRow = DataTables("sys_Paramters").Find("pa_type = 'Language_Value' And pa_value = '" & Vars("Current_Lang") & "'")

        If Not Nothing Is vDataRow Then
            pa_Name = vDataRow("pa_code")
        End If

        ' The caption row's pa_type is ColsCaption_Sys_TemplateParameters_ followed by that code.
        ' With no such row the captions are left as they are.
        vDataRow = DataTables("sys_Paramters").Find("pa_type = 'ColsCaption_Sys_TemplateParameters_" & pa_Name & "'")

        Dim arrCaption() As String
        Dim strCaptionValue As String

        '开始modify转换表列标题值
        If Not Nothing Is vDataRow Then

            strCaptionValue = vDataRow("pa_value")

            arrCaption = strCaptionValue.Split("|")

            For Each _Col As Foxtable.Col In tb.Cols
                ' Captions are applied by column index. For example, A|B|C on a five-column table
                ' renames columns 0 to 2, and the loop exits at column 3, leaving columns 3 and 4
                ' as they were.
                If _Col.Index > UBound(arrCaption) Then
                    Exit For
                End If
                _Col.Caption = arrCaption(_Col.Index)
            Next

        End If

    End Function
#End Region

#Region "带出流马信息到excel"

    ''' <summary>
    ''' 带出流马信息到excel
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AtHzMttgLkigLRlxd(ByVal Args() As Object)
        ' Args(0) is the model identifier. The workbook written here, with sheets LMInfo and
        ' LMDetail keyed by column captions, is the layout AJq08n6X1nVyV5Opz reads back.
        Dim _Identify As Integer = Args(0)

        Dim sfd As New SaveFileDialog()
        sfd.Filter = "Excel File|*.xls"

        ' Nothing is written when the dialog is cancelled.
        If sfd.ShowDialog() = DialogResult.OK Then
            '数据行备份
            Dim row As Foxtable.DataRow = DataTables("Sys_TemplateParameters").Find("_Identify = " & _Identify)

            Dim book As New Foxtable.XLS.Book

            Dim sheet As Foxtable.XLS.Sheet = book.Sheets(0)

            sheet.Name = "LMInfo"  '表-序号-值

            Dim position As Integer = 0

            If row.DataTable.DataRows.Count > 0 Then

                Dim colLm As Foxtable.DataCol

                For Each colLm In row.DataTable.DataCols
                    ' Row 0 holds each column caption and row 1 the model's value for that column,
                    ' one column per field.
                    sheet(0, position).Value = colLm.Caption
                    sheet(1, position).Value = row(colLm.Name)
                    position = position + 1
                Next

            End If


            sheet = book.Sheets.Add() '默认添加在最后
            sheet.Name = "LMDetail"

            Dim arrRowTempDt As List(Of Foxtable.DataRow) = DataTables("Sys_CellPosition").Select("[LMIdentify] = " & _Identify)

            If arrRowTempDt.Count > 0 Then

                position = 0
                Dim rowDtDetail As Foxtable.DataRow = arrRowTempDt(0) '获取模型明细数据行

                Dim colDt As Foxtable.DataCol
                For Each colDt In rowDtDetail.DataTable.DataCols
                    ' Columns captioned ID are skipped in the header and the data rows alike, so
                    ' header positions and value positions stay aligned.
                    If colDt.Caption = "ID" Then
                    Else
                        sheet(0, position).Value = colDt.Caption
                        position = position + 1
                    End If

                Next



                ' Position data starts on row 1, just below the caption row.
                Dim posRow As Integer = 1

                For Each rowDtDetail In arrRowTempDt

                    position = 0

                    For Each colDt In rowDtDetail.DataTable.DataCols
                        If colDt.Caption = "ID" Then
                        Else
                            sheet(posRow, position).Value = rowDtDetail(colDt.Name)
                            position = position + 1
                        End If
                    Next
                    posRow = posRow + 1
                Next
            End If

            book.Save(sfd.FileName)


            ' The saved workbook is then started as a process.
            Dim p As New Foxtable.Process
            p.File = sfd.FileName
            p.Start()
        End If

    End Function

#End Region


    Function AJq08n6X1nVyV5Opz(ByVal Args() As Object)

        ' Imports a model from a workbook laid out as AtHzMttgLkigLRlxd writes it. Returns True
        ' after importing, False when either sheet is missing, and Nothing when the dialog is
        ' cancelled.
        Dim ofd As New OpenFileDialog()

        ofd.Filter = "Excel File|*.xls"

        If ofd.ShowDialog = DialogResult.OK Then

            Dim bookInput As Foxtable.XLS.Book
            Dim stInput As Foxtable.XLS.Sheet


            bookInput = New Foxtable.XLS.Book(ofd.FileName)

            Dim isLmExist As Boolean = False
            Dim isLmDetail As Boolean = False

            ' Both sheet names are tested by containment, and both must be present before any row
            ' is added.
            For Each st As Foxtable.XLS.Sheet In bookInput.Sheets
                If st.Name.Contains("LMInfo") Then
                    isLmExist = True
                End If

                If st.Name.Contains("LMDetail") Then
                    isLmDetail = True
                End If
            Next

            If isLmExist And isLmDetail Then

                Dim row As Foxtable.DataRow
                Dim dt As Foxtable.DataTable = DataTables("Sys_TemplateParameters")
                row = dt.AddNew(1)

                stInput = bookInput.Sheets("LMInfo")


                For r As Integer = 0 To stInput.Cols.Count - 1
                    For Each col As Foxtable.DataCol In row.DataTable.DataCols
                        ' A sheet column is copied only when its header matches a table column
                        ' caption; headers that match no caption are ignored.
                        If stInput(0, r).Value = col.Caption Then
                            row(col.Name) = stInput(1, r).Value
                        End If
                    Next
                Next
                row.Save()


                ' The new model's identifier is read after Save, and every detail row below is
                ' linked to it through LMIdentify.
                Dim _Identify As Integer = row("_Identify")

                stInput = bookInput.Sheets("LMDetail")
                dt = DataTables("Sys_CellPosition")

                ' Row 0 of LMDetail is the caption row, so data rows start at 1, and each sheet
                ' row becomes one saved Sys_CellPosition row.
                For r As Integer = 1 To stInput.Rows.Count - 1
                    row = dt.AddNew(1)
                    row("LMIdentify") = _Identify


                    For i As Integer = 0 To stInput.Cols.Count - 1
                        For Each col As Foxtable.DataCol In row.DataTable.DataCols
                            If stInput(0, i).Value = col.Caption Then
                                If col.Caption = Vars("Var_CheckText_En") Then
                                    ' The column whose caption equals Vars("Var_CheckText_En")
                                    ' stores 1 for the text TRUE and 0 for anything else. Because
                                    ' of Option Compare Text, true and True also give 1.
                                    row(col.Name) = IIf(stInput(r, i).Value.trim = "TRUE", 1, 0)
                                Else
                                    row(col.Name) = stInput(r, i).Value
                                End If


                                ' After the first matching table column, the search moves on to
                                ' the next sheet column.
                                Exit For
                            End If
                        Next
                    Next
                    row.Save()
                Next


                Return True

            Else
                Return False
            End If


        End If

    End Function


#Region "获取模型树"
    ''' <summary>
    ''' 获取模型树
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AHGQd13xagrnaE17T(ByVal Args() As Object)
        ' Args(0) is an event whose form holds TreeView1. The tree is cleared and rebuilt from
        ' Sys_TemplateParameters on every call.
        Dim e As Object = Args(0)

        Dim Dt As Foxtable.DataTable = DataTables("Sys_TemplateParameters")
        If Dt.HasChanges Then Dt.Save()

        Dim strvalue As String = Dt.GetComboListString("LMType")

        Dim arrvalue() As String = strvalue.Split("|")

        Dim strLm As String

        Dim node As Foxtable.WinForm.TreeNode

        Dim controlTv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")

        Dim value As String

        controlTv.Nodes.Clear()


        For Each value In arrvalue

            ' Empty entries from the split are skipped, so an empty type list adds no type nodes.
            If value.Length > 0 Then

                ' Each type becomes a top node keyed LMType- plus the type, e.g. LMType-Sales,
                ' with one child per model of that type keyed LMName- plus the model name.
                node = controlTv.Nodes.Add("LMType-" & value, value, "Documents.ico")
                strLm = Dt.GetComboListString("LMName", "LMType = '" & value & "'")
                Dim arr() As String = strLm.Split("|")
                Dim vLm As String
                For Each vLm In arr
                    node.Nodes.Add("LMName-" & vLm, vLm, "horse16.ico")
                Next

            End If

        Next

        ' Models with no type are added at the top level, after all the type nodes.
        strLm = Dt.GetComboListString("LMName", "LMType  is null")

        If strLm <> "" Then


            Dim arr() As String = strLm.Split("|")
            Dim vLm As String
            For Each vLm In arr
                controlTv.Nodes.Add("LMName-" & vLm, vLm, "horse16.ico")
            Next
        End If

    End Function
#End Region

#Region "加载Excel数据"
    ''' <summary>
    ''' 加载Excel数据
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function A6hrKW0LedHHHgJGV(ByVal Args() As Object)
        ' Args(1) is the workbook path and Args(2) the sheet to import. Each load makes a separate
        ' table named TempTables_ plus 12 random characters, which AOTJ12BsEmGNoXkfd later deletes
        ' by that prefix.
        Dim im As Foxtable.Importer
        Dim e As Foxtable.StripItemEventArgs = Args(0) '工具栏事件
        Dim _fileName As String = Args(1) '文件全名
        Dim _sheetName As String = Args(2) 'sheet页名

        Dim tblData As Foxtable.WinForm.Table = e.Form.Controls("tblData")
        Dim lbStatus As Foxtable.WinForm.ListBox = e.Form.Controls("ListBox1")
        '临时表Excel数据表
        Dim tempTable As String = "TempTables_" & Foxtable.Rand.NextString(12)

        Dim rowMain As Foxtable.Row
        Dim colMain As Foxtable.Col

        im = New Foxtable.Importer
        lbStatus.Items.Add("Data Loading...")
        lbStatus.SelectedIndex = lbStatus.Items.Count - 1

        '源文件完整路径
        im.SourcePath = _fileName
        '源数据表.     
        im.SourceTableName = _sheetName

        '目标数据表    
        im.NewTableName = tempTable
        '数据源格式    
        im.Format = "Excel"
        '执行导入    
        im.Import()

        '添加勾选列
        DataTables(tempTable).DataCols.Add(Vars("Var_CheckText_Cn"), GetType(Boolean))

        '将临时表作为源文件
        tblData.Table.DataSource = DataTables(tempTable)


        ' The tick column is added after the imported columns, so it is moved to position 0 and
        ' narrowed to 40.
        tblData.Table.Cols(Vars("Var_CheckText_Cn")).Move(0)
        tblData.Table.Cols(Vars("Var_CheckText_Cn")).Width = 40


        ' Every row starts ticked, so a fresh load makes reports for all rows unless some are
        ' unticked.
        For Each rowMain In tblData.Table.Rows
            rowMain(Vars("Var_CheckText_Cn")) = True
        Next

        ' This loop locks every column, the tick column included, which is why that column is
        ' unlocked again afterwards; the tick is the only value left editable.
        For Each colMain In tblData.Table.Cols
            colMain.AllowEdit = False
        Next
        tblData.Table.Cols(Vars("Var_CheckText_Cn")).AllowEdit = True

    End Function
#End Region


#Region "路径转换"
    ''' <summary>
    ''' 路径转换: 模式0 把项目目录下的完整路径转为相对路径(以.\开头), 模式1 把这样的相对路径转回完整路径; 其它值原样返回.
    ''' </summary>
    ''' <param name="Args">路径, 模式(0或1)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function getAppPath(ByVal Args() As Object)
        ' Appending an empty string turns a Nothing path into an empty string, which then comes
        ' back unchanged.
        Dim path As String = Args(0) & ""
        ' Mode 0 strips ProjectPath and puts .\ in front; mode 1 swaps the leading .\ for
        ' ProjectPath. So .\tpl\a.xlsx becomes ProjectPath followed by tpl\a.xlsx. StartsWith is
        ' case-sensitive, so a path that differs only in case is returned as it is.
        If Args(1) = 0 AndAlso path.StartsWith(ProjectPath) Then
            Return ".\" & path.Substring(ProjectPath.Length)
        ElseIf Args(1) = 1 AndAlso path.StartsWith(".\") Then
            Return ProjectPath & path.Substring(2)
        End If
        Return path
    End Function
#End Region

#Region "生成报表文件"
    ''' <summary>
    ''' 生成Excel报表: 把启用的定位值写入模板的单元格(如B3), 按命名规则保存到报表目录
    ''' </summary>
    ''' <param name="Args">工具栏事件, 数据行, 定位表</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function createRpt_xls(ByVal Args() As Object)
        ' Args(1) is one data row and Args(2) the cell position grid. Only the first sheet of the
        ' template is filled, and the book is saved under ReportFile.
        Dim rowMain As Foxtable.Row = Args(1)
        Dim tblCellPosition As Foxtable.WinForm.Table = Args(2)
        Dim book As New Foxtable.XLS.Book(Vars("LM_TemplateFileName"))
        Dim sheet As Foxtable.XLS.Sheet = book.Sheets(0)
        For Each kv As KeyValuePair(Of String, String) In ReportValues(tblCellPosition, rowMain)
            ' "B3" is column B (letters, A = 1) and row 3.
            Dim cell As Match = Regex.Match(kv.Key, "^([A-Za-z]+)(\d+)$")
            Dim col As Integer = 0
            For Each c As Char In cell.Groups(1).Value.ToUpper()
                ' Letters are read in base 26 with A = 1: AB gives 1*26+2 = 28, and together with
                ' row 12 the value lands at zero-based row 11, column 27.
                col = col * 26 + Asc(c) - 64
            Next
            sheet(CInt(cell.Groups(2).Value) - 1, col - 1).Value = kv.Value
        Next
        book.Save(ReportFile(rowMain))
        Return True
    End Function

    ''' <summary>
    ''' 生成Word报表: 每个勾选的数据行一份, 定位为书签名
    ''' </summary>
    Function createRpt_doc(ByVal Args() As Object)
        Dim e As Foxtable.StripItemEventArgs = Args(0)
        ' One Word instance serves all rows, and the template is reopened for each ticked row, so
        ' every report starts from the unfilled template.
        Dim wordApp As New Microsoft.Office.Interop.Word.Application
        For Each rowMain As Foxtable.Row In TickedRows(e)
            Dim doc As Microsoft.Office.Interop.Word.Document = wordApp.Documents.Open(Vars("LM_TemplateFileName"))
            For Each kv As KeyValuePair(Of String, String) In ReportValues(e.Form.Controls("tblCellPosition"), rowMain)
                ' Each position is a bookmark name, and setting its range text puts the filled
                ' value there.
                doc.Bookmarks(kv.Key).Range.Text = kv.Value
            Next
            doc.SaveAs2(ReportFile(rowMain))
            doc.Close()
        Next
        wordApp.Quit()
        Return True
    End Function

    ''' <summary>
    ''' 生成PowerPoint报表: 每个勾选的数据行一份, 定位为形状名
    ''' </summary>
    Function createRpt_ppt(ByVal Args() As Object)
        Dim e As Foxtable.StripItemEventArgs = Args(0)
        Dim pptApp As New Microsoft.Office.Interop.PowerPoint.Application
        For Each rowMain As Foxtable.Row In TickedRows(e)
            Dim ppt As Microsoft.Office.Interop.PowerPoint.Presentation = pptApp.Presentations.Open(Vars("LM_TemplateFileName"))
            ' Every position is applied on every slide, each one found by shape name.
            For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In ppt.Slides
                For Each kv As KeyValuePair(Of String, String) In ReportValues(e.Form.Controls("tblCellPosition"), rowMain)
                    slide.Shapes(kv.Key).TextFrame.TextRange.Text = kv.Value
                Next
            Next
            ppt.SaveAs(ReportFile(rowMain))
            ppt.Close()
        Next
        pptApp.Quit()
        Return True
    End Function

    ''' <summary>
    ''' 生成PDF报表: 每个勾选的数据行一份, 定位为表单域名
    ''' </summary>
    Function createRpt_pdf(ByVal Args() As Object)
        Dim e As Foxtable.StripItemEventArgs = Args(0)
        '表单域的外观需要字体, 没有设定时用PDFsharp自带的字体
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
        End If
        For Each rowMain As Foxtable.Row In TickedRows(e)
            ' The template is opened in Modify mode for each ticked row and saved to the report
            ' path, so each report starts from the template as stored.
            Dim pdf As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Vars("LM_TemplateFileName").Replace("\", "/"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            For Each kv As KeyValuePair(Of String, String) In ReportValues(e.Form.Controls("tblCellPosition"), rowMain)
                pdf.AcroForm.Fields(kv.Key).Value = New PdfSharp.Pdf.PdfString(kv.Value)
            Next
            ' NeedAppearances asks the viewer to redraw the field appearances, so the new values
            ' show even though only the field values were set.
            pdf.AcroForm.Elements.SetBoolean("/NeedAppearances", True)
            pdf.Save(ReportFile(rowMain).Replace("\", "/"))
        Next
        Return True
    End Function

    '勾选的数据行
    Private Function TickedRows(ByVal e As Foxtable.StripItemEventArgs) As List(Of Foxtable.Row)
        Dim tblData As Foxtable.WinForm.Table = e.Form.Controls("tblData")
        ' Returns the rows whose tick column is True, in grid order.
        Return tblData.Table.Rows.Where(Function(r) r(Vars("Var_CheckText_Cn"))).ToList()
    End Function

    '启用的定位及其值: [字段]换成数据行的值, 其它文字原样
    Private Function ReportValues(ByVal tblCellPosition As Foxtable.WinForm.Table, ByVal rowMain As Foxtable.Row) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        ' Only rows with Enabled set contribute. Positions are the keys, so when two enabled rows
        ' share a position, the later row's value wins.
        For Each rowPosition As Foxtable.Row In tblCellPosition.Table.Rows
            If rowPosition("Enabled") Then
                values(rowPosition("CellPosition")) = FillFields(rowPosition("CellValue"), rowMain)
            End If
        Next
        Return values
    End Function

    Private Function FillFields(ByVal text As String, ByVal rowMain As Foxtable.Row) As String
        ' Replaces each [name] that contains no brackets with that column of the row, and a null
        ' value gives an empty string. For example, [Name]-[Qty] with Pump and 3 gives Pump-3.
        Return Regex.Replace(text, "\[([^\[\]]+)\]", Function(m) rowMain(m.Groups(1).Value) & "")
    End Function

    '报表文件: 报表目录 + 命名规则(默认: 第一个数据列的值 + data) + 模板扩展名
    Private Function ReportFile(ByVal rowMain As Foxtable.Row) As String
        ' The model row comes from Vars("LM_Current_Identify"), not from the data row, so that
        ' variable must point at the model being generated.
        Dim rowModel As Foxtable.DataRow = DataTables("Sys_TemplateParameters").Find("_Identify = " & Vars("LM_Current_Identify"))
        Dim rptName As String = rowModel("ReportNameRole")
        If rptName = "" Then
            ' With no naming rule, the name is the value at column index 1 plus data, e.g. North
            ' gives Northdata. A rule such as [Region]_report is filled the same way as a position
            ' value.
            rptName = rowMain(1) & "data"
        Else
            rptName = FillFields(rptName, rowMain)
        End If
        Dim rptPath As String = Functions.Execute("getAppPath", rowModel("RptPath"), 1)
        ' CreateDirectory does nothing when the folder already exists, so it can run before every
        ' save.
        System.IO.Directory.CreateDirectory(rptPath.Replace("\", "/"))
        ' Folder and name are joined without a separator, so the stored RptPath must end with a
        ' backslash. The extension is copied from the template, giving for example Northdata.xlsx.
        Return rptPath & rptName & System.IO.Path.GetExtension(Vars("LM_TemplateFileName"))
    End Function
#End Region

#Region "获取工具栏"
    ''' <summary>
    ''' 获取工具栏
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AKlhzFL5gYP7nAr5f(ByVal Args() As Object)
        ' Args(0) is a tree view that is cleared and given three fixed PDF tool entries, keyed
        ' tvnPDFs2PDF, tvnPDF2PDFs and tvnPDF2JPG, each with the image named beside it.
        Dim treView As Foxtable.WinForm.TreeView = Args(0)
        treView.Nodes.Clear()

        treView.Nodes.Add("tvnPDFs2PDF", "多个pdf合并成一个pdf", "file_extension_pdf.png")
        treView.Nodes.Add("tvnPDF2PDFs", "一个pdf拆分成多个pdf", "file_extension_pdfs.png")
        treView.Nodes.Add("tvnPDF2JPG", "pdf按页生成jpg图片", "file_extension_jpg.png")

    End Function
#End Region
End Module
