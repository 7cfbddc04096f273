' Event handlers for a Foxtable project's forms, joined by shared state rather than direct calls.
' The main form lists template models in a tree and a grid, the edit form holds a model's template
' file, data source and cell positions, the report form reads that model back, and small forms
' cover language, data source picking, PDF tools and design commands. State passes through Vars
' entries such as LM_Current_Identify, LM_Current_LMName, Current_Lang and
' Var_CellButton_DataSource_Value, and through sys_Paramters rows for language, splitter
' distances, column widths and remark text. Paths go through getAppPath with flag 0 before being
' stored and flag 1 before use. Option Compare Text makes =, InStr and Select Case string tests
' here case-insensitive, but not the .NET EndsWith checks on file names.
Option Compare Text
Imports Foxtable

Public Module UserCode

	'设计函数
	Public Sub A6lobXPNchxzl3gja(ByVal e As Foxtable.ControlEventArgs)
		' Makes the table whose name is the sender's text the main table, for example a name
		' picked from the list that A8WgJwaBjrhMOp8AK fills.
		Foxtable.MainTable = Tables(e.Sender.Text)
	End Sub
	'设计窗体的OnLoad事件代码
	Public Sub ArraXYQVBAOzCGucy(ByVal e As Foxtable.ControlEventArgs)
		' Hides QAT and the table captions when the design form loads.
		QAT.Visible = False
		TableCaptionVisible = False
	End Sub
	'创建快捷方式
	Public Sub AwnjfZzoiQKSLXYOW(ByVal e As Foxtable.ControlEventArgs)
	'http://www.foxtable.com/webhelp/scr/1371.htm
		Dim lnkFileName As String = "DocMate.lnk"
		' The shortcut goes on the current user's desktop under a fixed file name, so running this
		' again writes to the same .lnk path.
		Dim shortcutDirPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)     '获取桌面的CommonDesktop:所有人的桌面;Desktop:我的桌面
		' WScript.Shell is late-bound COM; CreateShortcut only builds the shortcut object in
		' memory, and nothing is written until lnk.Save().
		Dim shell = CreateObject("WScript.Shell")
		Dim shortcutPath = shortcutDirPath + "\" + lnkFileName
		Dim lnk = shell.CreateShortcut(shortcutPath)
		' The installed executable is preferred when it exists in ApplicationPath; otherwise the
		' shortcut targets the development executable.
		If FileSys.FileExists(ApplicationPath & "DocMate.exe") Then '安装中
			lnk.TargetPath = ApplicationPath & "DocMate.exe"
		Else
			lnk.TargetPath = ApplicationPath & "DocMate-Project.exe" '开发中
		End If
		' The icon comes from ProjectPath, while the target and working directory come from
		' ApplicationPath.
		lnk.IconLocation = ProjectPath & "Images\horse64.ico,0"  'Icon的文件名，和编号，如果文件只有一个Icon，那么编号为0
		lnk.WorkingDirectory = ApplicationPath       '工作目录
		lnk.Save()
		' Drops the COM references once the shortcut file is saved.
		lnk = Nothing
		shell = Nothing
		MessageBox.Show("Created.", "DocMate")
	End Sub
	'修改表属性
	Public Sub AC0Q9223G2pAW9T62(ByVal e As Foxtable.ControlEventArgs)
		' Opens Foxtable's table property dialog for the current table.
		Foxtable.SysCmd.Table.ModifyProperty()
	End Sub
	'关闭按钮
	Public Sub AK7d0OjRoXZqReJCM(ByVal e As Foxtable.ControlEventArgs)
		e.Form.Close()
	End Sub
	'调出命令窗口
	Public Sub AxIdhdNbDqpJzmk0b(ByVal e As Foxtable.ControlEventArgs)
		' Opens the command window, then closes the form that holds the button.
		SysCmd.Project.CommandWindow()
		e.Form.Close()
	End Sub
	'选择模块时响应，显示相关信息
	Public Sub ABzPqAdu6ZvQAWelB(ByVal e As Foxtable.ControlEventArgs)
		Dim strRemark As String = ""
		' Single quotes are doubled so the value cannot break out of the quoted filter expression.
		' The "& ''" turns a null value into an empty string. With no matching 'Model' row (the
		' selection cleared) the remark stays empty.
		Dim mdr As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = 'Model' And pa_value = '" & Replace(e.Sender.Value & "", "'", "''") & "'")
		If Not mdr Is Nothing Then
			strRemark = mdr("pa_remark")
		End If
		' lblInfo1 in the status bar is shared with the template remark, the file-name rule text
		' and the save message, so each overwrites the last.
		e.Form.Strips("stStatusBar").Items("lblInfo1").Text = strRemark
	End Sub
	'刷新页面，加载TemplateParameters表
	Public Sub AvpOfaD0EjHEjizcS(ByVal e As Foxtable.ControlEventArgs)
		' Rebuilds the model tree first, then reloads Sys_TemplateParameters from its data source.
		Functions.Execute("LiumaTree", e)
		With DataTables("Sys_TemplateParameters")
			.Load()
		End With
	End Sub
	'选择语言后，保存选择信息,并关闭窗体
	Public Sub Ap2kJpIfgqjs5rQVT(ByVal e As Foxtable.ControlEventArgs)
		Dim cboLanguage As Foxtable.WinForm.ComboBox = e.Form.Controls("cboLanguage")
		Dim langRows As List(Of Foxtable.DataRow)
		Dim lang As String = cboLanguage.Text
		'保存当前选择的语言
		langRows = DataTables("sys_Paramters").Select("pa_type = 'Language_Value'")
		' Gives pa_step 1 to each Language_Value row whose value matches the combo text
		' (case-insensitive here) and 0 to all others, so LiumaMain_Load finds the choice on the
		' next start; if no row matches, all become 0 and the stored choice is lost.
		For Each r As Foxtable.DataRow In langRows
			If r("pa_value") = lang Then
				'存在该语言,将step标定为1
				r("pa_step") = 1
			Else
				r("pa_step") = 0
			End If
		Next
		' Sets Current_Lang at once for this session as well as in the saved rows.
		Vars.Var("Current_Lang") = lang
		' The table save must run before closing so the pa_step flags persist.
		DataTables("sys_Paramters").Save()
		e.Form.Close()
	End Sub
	'修改表结构
	Public Sub Awfw4wsjKxcajkisE(ByVal e As Foxtable.ControlEventArgs)
		Foxtable.SysCmd.Table.ModiStructure()
	End Sub
	'选择工作报告保存路径
	Public Sub AIc91Zkx8ESkDeqis(ByVal e As Foxtable.ControlEventArgs)
		Dim dlg As New System.Windows.Forms.FolderBrowserDialog
		If dlg.ShowDialog() = DialogResult.OK Then
			' A trailing backslash is added so file names can be appended straight to the stored
			' path.
			e.Form.Controls("txtRptPath").text = dlg.SelectedPath & "\"
		End If
	End Sub
	'加载ComboBox1表名
	Public Sub A8WgJwaBjrhMOp8AK(ByVal e As Foxtable.FormEventArgs)
		Dim comtb As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
		' Rebuilds the list each load so it reflects every table in the project, then preselects
		' the current table.
		comtb.Items.Clear()
		For Each tb As Foxtable.Table In Foxtable.Tables
			comtb.Items.Add(tb.Name)
		Next
		comtb.Text = CurrentTable.Name
	End Sub
	'初始化窗体，加载Tree
	Public Sub AoYHWwJGSBrG7IU5P(ByVal e As Foxtable.FormEventArgs)
		' PdfTree fills TreeView1 before the shared style functions run on the form.
		Functions.Execute("PdfTree", e.Form.Controls("TreeView1"))
		Functions.Execute("SetControlStyle", e.Form)
		Functions.Execute("SetFormStripsStyle", e.Form)
		'隐藏tab
		Dim mtabControl As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
		' With tab headers hidden, pages change only through the Prev and Next handlers.
		mtabControl.ShowTabs() = False
	End Sub
	'关闭窗体
	Public Sub AIqbGVoLqmWGYmt2h(ByVal e As Foxtable.ControlEventArgs)
		e.Form.Close()
	End Sub
	'上一步
	Public Sub Aze8R3Rhe9P44UxK9(ByVal e As Foxtable.ControlEventArgs)
		Dim mtabControl As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
		Dim prevbtn As Foxtable.WinForm.Button = e.Form.Controls("btnPrev")
		Dim nextbtn As Foxtable.WinForm.Button = e.Form.Controls("btnNext")
		' Steps back one page: 2 goes to 1, 1 goes to 0, and at page 0 nothing changes.
		Select Case mtabControl.SelectedIndex
			Case 1
				mtabControl.SelectedIndex = 0
				' Arriving at tab 0 disables btnPrev because there is no earlier step.
				prevbtn.Enabled = False
			Case 2
				mtabControl.SelectedIndex = 1
		End Select
	End Sub
	'选择数据源
	Public Sub AfjT43Y9nc8j90rm6(ByVal e As Foxtable.ControlEventArgs)
		' Cleared first so a value left from an earlier pick cannot be mistaken for this one; the
		' DataSource dialog's handlers write the new value before they close it.
		Vars.Var("Var_CellButton_DataSource_Value") = ""
		Forms("DataSource").Open()
		'窗体关闭责无Var_CellButton_DataSource_Value的值设置，所以手工设值
		If Vars.Var("Var_CellButton_DataSource_Value") = "" Then
		End If
		Dim mbtn As Foxtable.WinForm.Button = e.Form.Controls("btnLoadDataFields")
		' Clicking btnLoadDataFields runs its click handler so the field list follows the new data
		' source.
		mbtn.PerformClick()
	End Sub
	'选择字段
	Public Sub ARueReUNCT277Lq3Q(ByVal e As Foxtable.ControlEventArgs)
		Try
			' Flips the check column named by Var_CheckText_Cn in every row; any error, such as
			' the variable naming no column, ends the loop silently and rows already flipped stay
			' flipped.
			Dim tblData As Foxtable.WinForm.Table = e.Form.Controls("tblData")
			For Each tblRow As Row In tblData.Table.Rows
				tblRow.Item(Vars.Var("Var_CheckText_Cn")) = Not tblRow.Item(Vars.Var("Var_CheckText_Cn"))
			Next
		Catch ex As Exception

		End Try

	End Sub
	'初始化UserColumn窗体
	Public Sub AUlCIMFVWlHnAOK7t(ByVal e As Foxtable.FormEventArgs)
		' Same styling and hidden tabs as the PDF tools form, without the tree.
		Functions.Execute("SetControlStyle", e.Form)
		'隐藏tab
		Dim mtabControl As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
		mtabControl.ShowTabs() = False
	End Sub
	'添加数据表
	Public Sub AUa8G6vdGCAMb0SsJ(ByVal e As Foxtable.ControlEventArgs)
		' Opens Foxtable's add-data-table command.
		Foxtable.SysCmd.Table.AddDataTable()
	End Sub
	'主页超文本
	Public Sub A3JPXGe1eC5lwrtsH(ByVal e As Foxtable.ControlEventArgs)
		Dim url As String = "http://www.product-home.example"
		' Starting a Process on a web address opens it with the system's default handler.
		Dim p As New Foxtable.Process
		p.File = url
		p.Start()
	End Sub
	'修改从属模板关联
	Public Sub A3Kd1I4TNioiR2XJM(ByVal e As Foxtable.ControlEventArgs)
		' The text is converted to Integer; 0 marks a new, unsaved model, in which case the
		' current template row's _Identify is taken and shown instead.
		Dim intIdentify As Integer = e.Form.Controls("txtIdentify").text
		If intIdentify = 0 Then
			intIdentify = Tables("Sys_TemplateParameters").Current("_Identify")
			e.Form.Controls("txtIdentify").text = intIdentify
		End If
		' Writes that identifier into LMIdentify of each row the position grid shows; for a new
		' model whose rows were filtered on LMIdentify = 0, a template _Identify of 42 turns each
		' of them to 42.
		Dim tbPos As Foxtable.Table = e.Form.Controls("tblPosition").Table
		Dim tbPosRow As Foxtable.Row
		' Redraw is suspended so the grid repaints once instead of once per row.
		tbPos.StopRedraw()
		For Each tbPosRow In tbPos.Rows
			tbPosRow("LMIdentify") = intIdentify
		Next
		tbPos.ResumeRedraw()
	End Sub
	'检查数据源地址的最后一个字符是"\"
	Public Sub APtaTsOhC2jWCM1Qy(ByVal e As Foxtable.ControlEventArgs)
		Dim txtPath As String = e.Sender.Value
		' Ensures a trailing backslash, e.g. D:\data becomes D:\data\, while D:\data\ is left
		' alone.
		If txtPath.EndsWith("\") = False Then
			e.Sender.Value = e.Sender.Value & "\"
		End If
	End Sub
	'保存面板分离位置
	Public Sub AxvvuCFmUHHMm6DSR(ByVal e As Foxtable.ControlEventArgs)
		'保存中间第二格面板的左右位置
		Dim mdr As Foxtable.DataRow = Foxtable.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_center'")
		If Not mdr Is Nothing Then
			mdr("pa_value") = e.Sender.SplitterDistance
			mdr.Save()
		End If
	End Sub
	'设置部分字段 模块同步 为true
	Public Sub A4gteQKjhIgC5P4tO(ByVal e As Foxtable.ControlEventArgs)
		Try
			Dim tblData As Foxtable.WinForm.Table = e.Form.Controls("tblData")
			For Each tblRow As Row In tblData.Table.Rows
				' Sets the check column of every row to the checkbox state; errors are swallowed
				' as in the toggle handler.
				tblRow.Item(Vars.Var("Var_CheckText_Cn")) = e.Sender.Checked
			Next
		Catch ex As Exception

		End Try
	End Sub
	'选择模板时响应，显示相关信息
	Public Sub AN3VyPouk9FllCPiA(ByVal e As Foxtable.ControlEventArgs)
		Dim strRemark As String = ""
		' Same quoting as the model lookup, and an empty remark when no 'PictureModel' row matches.
		Dim mdr As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = 'PictureModel' And pa_value = '" & Replace(e.Sender.Value & "", "'", "''") & "'")
		If Not mdr Is Nothing Then
			strRemark = mdr("pa_remark")
		End If
		e.Form.Strips("stStatusBar").Items("lblInfo1").Text = strRemark
	End Sub
	'重命名按钮
	Public Sub AWHtch3ZalUA8obyc(ByVal e As Foxtable.ControlEventArgs)
		' Opens Foxtable's rename command for the current table.
		Foxtable.SysCmd.Table.Rename()
	End Sub

	'加载数据源字段列表
	Public Sub AJTeJBnKIE06e2pMF(ByVal e As Foxtable.ControlEventArgs)
		Dim dataSource As String = e.Form.Controls("txtDataSource").text
		Dim dataSourceTable As String = e.Form.Controls("txtDataSourceTable").text
		' Both text values are resolved with flag 1 before the field lookup, matching how stored
		' paths are read elsewhere.
		dataSource = Functions.Execute("getAppPath", dataSource, 1)
		dataSourceTable = Functions.Execute("getAppPath", dataSourceTable, 1)
		Dim tblPosition As Foxtable.WinForm.Table = e.Form.Controls("tblPosition")
		' The field names returned become the FieldName column's drop-down list, so each position
		' row picks from that data source's fields.
		tblPosition.Table.Cols("FieldName").ComboList = Functions.Execute("getDataSourceFields", dataSource, dataSourceTable)
	End Sub
	Public Sub ALTwbsFI3lfSOqqhF(ByVal e As Foxtable.ControlEventArgs)
		Dim dlg As New System.Windows.Forms.OpenFileDialog
		' The dialog offers Excel files; the Access and text branches below run when the chosen
		' name has those extensions instead.
		dlg.Filter = "数据文件(暂时只支持Excel)|*.xls;*.xlsx"
		Dim comboSheet As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
		If dlg.ShowDialog() = DialogResult.OK Then
			Dim filename = dlg.FileName
			Dim datafile = dlg.FileName
			' Only the stored DataSource value goes through getAppPath with flag 0; the workbook
			' below is opened with the full path from the dialog.
			datafile = Functions.Execute("getAppPath", datafile, 0)
			Tables("Sys_TemplateParameters").Current("DataSource") = datafile
			If filename.EndsWith(".xls") Or filename.EndsWith(".xlsx") Then

				Dim book = New Foxtable.XLS.Book(filename)
				Dim strSheets As String
				For Each s As Foxtable.XLS.Sheet In book.Sheets
					' Each sheet name is put in front, so sheets A, B, C give C|B|A|, and the next
					' step drops the final pipe to give C|B|A.
					strSheets = s.Name & "|" & strSheets
				Next
				strSheets = Left(strSheets, Len(strSheets) - 1)
				comboSheet.ComboList() = strSheets

			ElseIf filename.EndsWith(".mdb") Or filename.EndsWith(".accdb") Then
				'控制显示账户和密码
				Dim pnlAccessUsrPwd As Foxtable.WinForm.Panel = e.Form.Controls("pnlAccessUsrPwd")
				' An Access file may need an account and password, so that panel is shown.
				pnlAccessUsrPwd.Visible = True
				Dim strConnText As String
				Dim strConnName = "AccessConnTest"
				If filename.EndsWith(".mdb") Then
					' .mdb files use the Jet 4.0 provider and .accdb files use ACE 12.0.
					strConnText = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filename & ";Persist Security Info=False"
				Else
					strConnText = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filename & ";Persist Security Info=False"
				End If
				MessageBox.Show(strConnText)
				' The fixed connection name is removed before adding so each pick replaces the
				' previous test connection instead of colliding with it.
				If Connections.Contains(strConnName) Then
					Connections.Delete(strConnName)
				End If
				Connections.Add(strConnName, strConnText)

				' Table names are read only after the connection succeeds; on failure the user is
				' asked to fill in account and password and retry.
				If Connections.TryConnect(strConnName) = False Then
					MessageBox.Show("数据源无法连通! 尝试填入用户和密码,重试看看.")
				Else
					Dim tbls As List(Of String) = Connections(strConnName).GetTableNames()
					MessageBox.Show(tbls.Count)
					Dim strTables As String

					For Each ta As String In tbls
						strTables = ta & "|" & strTables
					Next
					MessageBox.Show(strTables)
					' Same reversed, pipe-terminated build as the sheet list. With no tables the
					' list stays empty.
					strTables = Left(strTables, Math.Max(Len(strTables) - 1, 0))
					comboSheet.ComboList() = strTables
				End If
			ElseIf filename.EndsWith(".txt") Or filename.EndsWith(".csv") Then
				''单独处理csv文件
				Dim chkCsv As Foxtable.WinForm.CheckBox = e.Form.Controls("chkCsv")
				' Text and CSV sources show the chkCsv option instead of a sheet list.
				chkCsv.Visible = True
			End If
		End If
	End Sub
	'选择输出图片的路径
	Public Sub AbQUr1V6TlIHaKa4k(ByVal e As Foxtable.ControlEventArgs)
		Dim dlg As New System.Windows.Forms.FolderBrowserDialog
		If dlg.ShowDialog() = DialogResult.OK Then
			' Same trailing backslash rule as the report path.
			e.Form.Controls("txtPicPath").text = dlg.SelectedPath & "\"
		End If
	End Sub
	'暂时先跳转开发页面
	Public Sub A6Bib9tjE23G0Knkn(ByVal e As Foxtable.ControlEventArgs)
		' Switches the main form's TabControl1 to its fourth page (index 3).
		Dim tabMain As Foxtable.WinForm.TabControl = Forms("LiumaMain").Controls("TabControl1")
		tabMain.SelectedIndex = 3
	End Sub
	Public Sub Afc1OMAFyVpkTRCHL(ByVal e As Foxtable.ControlEventArgs)
		Dim btn As Foxtable.WinForm.Button = e.Form.Controls("btnDevOpen")
		' Reveals btnDevOpen on the current form.
		btn.Visible = True
	End Sub
	'选择模板
	Public Sub AcFMdNlPONGdKzpvG(ByVal e As Foxtable.ControlEventArgs)
		Dim dlg As New System.Windows.Forms.OpenFileDialog
		dlg.Filter = "Excel文件|*.xls;*.xlsx;*.xlsm|Word文件|*.doc;*.docx;*.docm|PowerPoint文件|*.ppt;*.pptx;*.pptm"
		If dlg.ShowDialog() = DialogResult.OK Then
			Dim filename = dlg.FileName
			' The chosen template path is stored with flag 0 in TemplateFileName of the current
			' template row.
			filename = Functions.Execute("getAppPath", filename, 0)
			Tables("Sys_TemplateParameters").Current("TemplateFileName") = filename
		End If
	End Sub
	'弹出对话框时选择
	Public Sub AdbnQGSJ1jEo8iOPn(ByVal e As Foxtable.ControlEventArgs)
		' Hands the typed value back through the variable that AfjT43Y9nc8j90rm6 cleared before
		' opening this form.
		Vars.Var("Var_CellButton_DataSource_Value") = e.Form.Controls("TextBox1").text
		e.Form.Close()
	End Sub
	Public Sub ATnz5iJS6LkKErpEb(ByVal e As Foxtable.FormEventArgs)
		Functions.Execute("SetControlStyle", e.Form)
	End Sub

	Public Sub AbsPVgb1nTTbzE36P(ByVal e As Foxtable.FormEventArgs)

	End Sub
	'向表格添加新行的操作
	Public Sub AljPcGTAxoBUXbTQM(ByVal e As Foxtable.ControlEventArgs)
		' Dispatches every btnTable button through one handler by the sender's name; other senders
		' do nothing.
		If InStr(e.Sender.name, "btnTable") > 0 Then
			Dim mTable As Foxtable.WinForm.Table = e.Form.Controls("tblPosition")
			Dim mRow As Row
			Dim resultAddMore As Integer
			Select Case e.Sender.name
				Case "btnTableAdd"
					mRow = mTable.Table.AddNew()
					' A single new row takes the model identifier from txtIdentify, so it passes
					' the grid's LMIdentify filter.
					mRow("LMIdentify") = e.Form.Controls("txtIdentify").text
				Case "btnTableAddMore"
					resultAddMore = 5
					' InputValue starts at 5; only when it returns True is that many rows added.
					Dim result As Boolean = InputValue(resultAddMore, "增加行", "请输入要增加的行数:")
					If result = True Then
						mTable.Table.AddNew(resultAddMore)
					End If
				Case "btnTableInsert"
					mTable.Table.InsertNew()
				Case "btnTableCopy"
					' Position -1 means the grid has no current row, so copy and delete are
					' refused with a message.
					If mTable.Table.Position = -1 Then
						MessageBox.Show("没有记录.")
					Else
						mTable.Table.Current.Clone()
					End If
				Case "btnTableDel"
					If mTable.Table.Position = -1 Then
						MessageBox.Show("没有记录.")
					Else
						mTable.Table.Current.Delete()
					End If
			End Select
		End If

	End Sub
	'打开模板或数据源文件
	Public Sub ApRGOkGkzojG0MEC4(ByVal e As Foxtable.ControlEventArgs)
		' The clicked label decides which text box holds the path; the path is resolved with flag
		' 1 and opened with its associated program only if the file exists.
		Dim lblName As String = e.Sender.Name
		Select Case lblName
			Case "lblFileTipTemplate"
				Dim filename = CType(e.Form.Controls("txtTemplateFileName").text, String)
				filename = Functions.Execute("getAppPath", filename, 1)
				If FileSys.FileExists(filename) = True Then
					Dim p As New Foxtable.Process
					p.File = filename
					p.Start()
				Else
					MessageBox.Show("文件无法打开或文件不存在.")
				End If
			Case "lblFileTipDataSource"
				Dim filename = CType(e.Form.Controls("txtDataSource").text, String)
				filename = Functions.Execute("getAppPath", filename, 1)
				If FileSys.FileExists(filename) = True Then
					Dim p As New Foxtable.Process
					p.File = filename
					p.Start()
				Else
					MessageBox.Show("文件无法打开或文件不存在.")
				End If
		End Select

	End Sub
	Public Sub At4bhV7wqMnPeZAW4(ByVal e As Foxtable.ControlEventArgs)
	End Sub
	Public Sub AN7nFF1ERKLDxMxSv(ByVal e As Foxtable.ControlEventArgs)

	End Sub
	'新建 保存 报表
	Public Sub A5a1Kb6NT8YM9OZQU(ByVal e As Foxtable.StripItemEventArgs)
		'声明焦点btn
		Dim btnFocus As Foxtable.WinForm.Button = e.Form.Controls("btnFocused")
		' Moving focus to btnFocused commits the value being edited before anything below reads or
		' saves it.
		btnFocus.Select() '使该btn继承焦点,从而触发validate事件
		'现实中录入错误时,立刻点击保存按钮,因为tbldata中未选择的校对错误点没有选择焦点(焦点在校对错误选择的checkbox上),导致后续的保存按钮事件从中取值失败.
		'考虑到后面Validate事件不一定有代码,为了保险,再加入datatable.save的动作
		Dim tbData As Foxtable.Table = Tables("Sys_TemplateParameters")
		Dim tbPositionData As Foxtable.Table = e.Form.Controls("tblPosition").Table
		Select Case e.StripItem.Name
			' Resets the identifier to 0, adds a template row and filters positions to LMIdentify
			' = 0, so only rows not yet tied to a saved model show.
			Case "mnuCreateLiuma" '新建
				'初始化mloader的模版标识
				Vars.Var("LM_Current_Identify") = 0
				tbData.AddNew()
				e.Form.Controls("txtIdentify").Text = 0
				tbPositionData.Filter = "LMIdentify = 0"
				e.Form.Text = "新建..."
			Case "mnuSaveLiuma" '保存
				' The template row is saved before btnSycKey is clicked and the position rows
				' after it, so whatever that click writes into the positions reaches the database.
				tbData.DataTable.Save()
				Dim btnSycKey As Foxtable.WinForm.Button = e.Form.Controls("btnSycKey")
				btnSycKey.PerformClick()
				tbPositionData.DataTable.Save()
				e.Form.Strips("stStatusBar").Items("lblInfo1").Text = "保存完毕."
			Case "mnuReport" '报表
				' An identifier of 0 means the model was never saved, so no report can be made;
				' otherwise identifier and name go into the Vars that CreateReports_Load reads.
				If e.Form.Controls("txtIdentify").text = 0 Then
					MessageBox.Show("未保存,无法输出报表.")
				Else
					Vars.Var("LM_Current_Identify") = e.Form.Controls("txtIdentify").text
					Vars.Var("LM_Current_LMName") = e.Form.Controls("txtLMName").text
					'加载报表页面
					Forms("CreateReports").Open()
				End If
		End Select

	End Sub

	'联系我们
	Public Sub A2ezrvhXWVu9oHegc(ByVal e As Foxtable.ControlEventArgs)
		Dim p As New Foxtable.Process
		p.File = "https://www.company-site.example"
		p.Start()
	End Sub

	'设置面板离面板
	Public Sub AgvBq45FwfU2x9YeW(ByVal e As Foxtable.ControlEventArgs)

		' Same as the center splitter, for the left panel's row.
		Dim mdr As Foxtable.DataRow = Foxtable.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_left'")
		If Not mdr Is Nothing Then
			mdr("pa_value") = e.Sender.SplitterDistance
			mdr.Save()
		End If

	End Sub
	'获取当前行的标识
	Public Sub AOh4JTF4AhqtKApQp(ByVal e As Foxtable.ControlEventArgs)
		' Shows the current template row's _Identify as text.
		MessageBox.Show(CType(Tables("Sys_TemplateParameters").Current("_Identify"), String))
	End Sub

	Public Sub Ad2QNtbh5h0jBIvwD(ByVal e As Foxtable.ControlEventArgs)
		'添加导入预览功能,默认只导入前100行数据.
		Try
			e.Form.Controls("lblInfo").Text = "预览数据,加载中..."
			' DoEvents lets the loading text paint before the import blocks the form.
			Application.DoEvents()

			' A random 12-character suffix keeps each preview table's name apart from earlier
			' ones.
			Dim tmpTableName As String = "TempTables_" & Rand.NextString(12)
			Dim imp As New Importer
			Dim filePath As String = e.Form.Controls("TextBox1").text

			filePath = Functions.Execute("getAppPath", filePath, 1)
			imp.SourcePath = filePath
			' The selected sheet or table name becomes the import source inside the file.
			imp.SourceTableName = e.Sender.Value

			imp.NewTableName = tmpTableName
			imp.Format = "Excel"
			imp.Import()

			Dim tablein As Foxtable.WinForm.Table = e.Form.Controls("Table1")
			' The earlier preview's table is dropped once the grid shows the new one.
			Dim oldPreview As Foxtable.DataTable = tablein.Table.DataTable

			' The old table is captured before the grid is rebound, since afterward the grid no
			' longer refers to it.
			tablein.Table.DataSource = DataTables(tmpTableName)
			If oldPreview IsNot Nothing Then
				' ADOXBuilder drops the previous preview table from the database so repeated
				' previews do not pile up.
				Dim vAdoxBuilder As New Foxtable.ADOXBuilder()
				vAdoxBuilder.Open()
				vAdoxBuilder.DeleteTable(oldPreview.Name)
				vAdoxBuilder.Close()
			End If
			' Shows only rows with _Identify under 101, the 100 rows the status text promises, and
			' blocks edits on the preview.
			tablein.Table.Filter = "[_Identify]<101"
			tablein.Table.AllowEdit = False
			e.Form.Controls("lblInfo").Text = "完成(默认加载前100条数据作为预览)."
		Catch ex As Exception
			' Any failure in the import or cleanup ends here with the exception text after the
			' password hint.
			MessageBox.Show("无法访问数据源,请输入密码再测试看看." & vbCrLf & ex.Message)
		End Try

	End Sub
	Public Sub A3g8PWUaZj9DNCbcn(ByVal e As Foxtable.ControlEventArgs)
		'弹出修改列表属性
		Foxtable.SysCmd.Column.ModifyProperty()
	End Sub
	'选择数据源后加载
	Public Sub At6YDasYpQCrlsSaj(ByVal e As Foxtable.ControlEventArgs)
		Dim dlg As New System.Windows.Forms.OpenFileDialog
		dlg.Filter = "数据文件(暂时只支持Excel)|*.xls;*.xlsx"
		Dim comboSheet As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
		Dim datafile = CType(e.Form.Controls("TextBox1").text, String)
		' Unlike the file-picking handler, this reads the path already typed in TextBox1 and
		' resolves it with flag 1 before branching on its extension.
		datafile = Functions.Execute("getAppPath", datafile, 1)
		If datafile.EndsWith(".xls") Or datafile.EndsWith(".xlsx") Then
			Dim book = New Foxtable.XLS.Book(datafile)
			Dim strSheets As String
			For Each s As Foxtable.XLS.Sheet In book.Sheets
				strSheets = s.Name & "|" & strSheets
			Next
			' Builds the reversed, pipe-separated sheet list the same way as ALTwbsFI3lfSOqqhF.
			strSheets = Left(strSheets, Len(strSheets) - 1)
			comboSheet.ComboList() = strSheets
		ElseIf datafile.EndsWith(".mdb") Or datafile.EndsWith(".accdb") Then
			'控制显示账户和密码
			Dim pnlAccessUsrPwd As Foxtable.WinForm.Panel = e.Form.Controls("pnlAccessUsrPwd")
			pnlAccessUsrPwd.Visible = True
			Dim strConnText As String
			Dim strConnName = "AccessConnTest"
			If datafile.EndsWith(".mdb") Then
				strConnText = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & datafile & ";Persist Security Info=False"
			Else
				strConnText = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & datafile & ";Persist Security Info=False"
			End If
			MessageBox.Show(strConnText)
			If Connections.Contains(strConnName) Then
				Connections.Delete(strConnName)
			End If
			Connections.Add(strConnName, strConnText)
			'尝试连接
			If Connections.TryConnect(strConnName) = False Then
				MessageBox.Show("数据源无法连通! 尝试填入用户和密码,重试看看.")
			Else
				Dim tbls As List(Of String) = Connections(strConnName).GetTableNames()
				MessageBox.Show(tbls.Count)
				Dim strTables As String

				For Each ta As String In tbls
					strTables = ta & "|" & strTables
				Next
				MessageBox.Show(strTables)
				' Math.Max keeps the length at 0 when no table names came back.
				strTables = Left(strTables, Math.Max(Len(strTables) - 1, 0))
				comboSheet.ComboList() = strTables
			End If
		ElseIf datafile.EndsWith(".txt") Or datafile.EndsWith(".csv") Then
			''单独处理csv文件
			Dim chkCsv As Foxtable.WinForm.CheckBox = e.Form.Controls("chkCsv")
			chkCsv.Visible = True
		End If
	End Sub
	'PPT报表
	Public Sub Ar0XHdM2NxveDDqN9(ByVal e As Foxtable.ControlEventArgs)
		' Starts PowerPoint, adds a presentation and makes the application visible before setting
		' its page size.
		Dim mpptxApp As New Microsoft.Office.Interop.PowerPoint.Application
		MessageBox.Show(1)
		Dim mppt As Microsoft.Office.Interop.PowerPoint.Presentation
		Dim pptName As String = ProjectPath & e.Sender.Text & ".pptx"
		mppt = mpptxApp.Presentations.Add(Microsoft.Office.Core.MsoTriState.msoTrue)
		mpptxApp.Visible = True
		'页面大小设置，默认为4：3，设置为16：9
		Dim s, sW, sH As Double
		' 28.346 is points per centimetre: 33.86 cm × 28.346 ≈ 959.8 pt wide and 19.05 cm × 28.346
		' ≈ 540.0 pt high, about 16:9.
		s = 28.346
		sW = 33.86 * s
		sH = 19.05 * s
		Dim pageSetup = mpptxApp.ActivePresentation.PageSetup
		pageSetup.SlideWidth = sW
		pageSetup.SlideHeight = sH
		'幻灯片起始编号
		pageSetup.FirstSlideNumber = 1
		'幻灯片方向 - msoOrientationHorizontal - 1 横向。
		pageSetup.SlideOrientation = Microsoft.Office.Core.MsoOrientation.msoOrientationHorizontal
		pageSetup = Nothing
		' Inserts a title-layout slide as slide 1.
		mppt.Slides.Add(1, Microsoft.Office.Interop.PowerPoint.PpSlideLayout.ppLayoutTitle)
	End Sub

	Public Sub AVGoxGaEfE2LXywTp(ByVal e As Foxtable.ControlEventArgs)
		'选择基础模板
		Dim dlg As New System.Windows.Forms.OpenFileDialog
		dlg.Filter = "Access数据库文件|*.mdb"
		If dlg.ShowDialog() = DialogResult.OK Then
			' Stores the full path of the chosen .mdb file without getAppPath.
			e.Form.Controls("txtTplPath").text = dlg.FileName
		End If


	End Sub
	Public Sub AFrFhZLgAMG9kg9Qn(ByVal e As Foxtable.ControlEventArgs)
		Dim mtabControl As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
		Dim prevbtn As Foxtable.WinForm.Button = e.Form.Controls("btnPrev")
		Dim nextbtn As Foxtable.WinForm.Button = e.Form.Controls("btnNext")
		' Steps forward one page: 0 goes to 1, 1 goes to 2, and at page 2 nothing changes.
		Select Case mtabControl.SelectedIndex
			Case 0
				mtabControl.SelectedIndex = 1
				' Leaving tab 0 makes btnPrev usable again.
				prevbtn.Enabled = True
			Case 1
				mtabControl.SelectedIndex = 2
		End Select
	End Sub

	Public Sub AoBJVwMUt6Uak76iE(ByVal e As Foxtable.ControlEventArgs)
		Dim strInfo As String = "输出的报表文件规则：[数据字段]+自定义文字，默认[关键字段]+data"
		' Puts the output file-name rule on the status label.
		e.Form.Strips("stStatusBar").Items("lblInfo1").Text = strInfo
	End Sub
	'选择数据源时响应，输入账户和密码
	Public Sub AWBhW6KOGHrIYCv4J(ByVal e As Foxtable.ControlEventArgs)
		''集中处理录入账号和密码
		Dim strValue = ""
		Dim txtAccount As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
		Dim txtPwd As Foxtable.WinForm.TextBox = e.Form.Controls("txtPwd")
		Dim comboSheet As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
		' Builds "[account:password]name": account sa, password x and name Sheet1 give
		' [sa:x]Sheet1, no password gives [sa]Sheet1, and all empty gives [].
		strValue = txtAccount.Text

		If txtPwd.Text.Length > 0 Then
			strValue = strValue & ":" & txtPwd.Text
		End If
		strValue = "[" & strValue & "]"
		If comboSheet.Text.Length > 0 Then
			strValue = strValue & comboSheet.Text
		End If
		' Returns the built string through the variable the caller reads after this form closes.
		Vars.Var("Var_CellButton_DataSource_Value") = strValue
		e.Form.Close()
	End Sub
	Public Sub AD8F4ZUAWr3ATYO3i(ByVal e As Foxtable.ControlEventArgs)
		' Same trailing backslash rule as APtaTsOhC2jWCM1Qy.
		Dim txtPath As String = e.Sender.Value
		If txtPath.EndsWith("\") = False Then
			e.Sender.Value = e.Sender.Value & "\"
		End If
	End Sub
	Public Sub AXYRAwauYIegPaP8A(ByVal e As Foxtable.ControlEventArgs)
		' Shows the sender's SelectedValue.
		MessageBox.Show(e.Sender.SelectedValue)
	End Sub
	'主窗体加载: 模型树, 样式, 语言标题, 面板位置和列宽
	Public Sub LiumaMain_Load(ByVal e As Foxtable.FormEventArgs)
		' Tree and styles come first, then the saved language, the grid setup function, both
		' splitter positions and finally column widths.
		Functions.Execute("LiumaTree", e)
		Functions.Execute("SetControlStyle", e.Form)
		Functions.Execute("SetFormStripsStyle", e.Form)
		' Restores the language flagged with pa_step = 1 by the language form; with no flagged row
		' Current_Lang keeps its value.
		Dim langRow As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = 'Language_Value' And pa_step = 1")
		If langRow IsNot Nothing Then
			Vars.Var("Current_Lang") = langRow("pa_value")
		End If
		Dim tbl As Foxtable.Table = e.Form.Controls("tblTemplate").Table
		Functions.Execute("AEGQCRF74cTo2fuCa", tbl)
		' Reads SplitterDistance_main_left and _center, the rows the two splitter handlers save,
		' and applies them to splitleft and splitcenter.
		For Each splitName As String In {"left", "center"}
			Dim mdr As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_" & splitName & "'")
			' AndAlso stops an empty stored value from reaching the numeric property.
			If mdr IsNot Nothing AndAlso mdr("pa_value") <> "" Then
				e.Form.Controls("split" & splitName).SplitterDistance = mdr("pa_value")
			End If
		Next
		SetColsWidth(tbl, "ColsWidth_Sys_TemplateParameters")
	End Sub
	'主窗体关闭时清空临时表
	Public Sub LiumaMain_Closed(ByVal e As Foxtable.FormEventArgs)
		' Runs the clean-up function when the main form closes.
		Functions.Execute("AOTJ12BsEmGNoXkfd")
	End Sub
	'双击模型树上的模型,打开编辑
	Public Sub TreeView1_NodeOpen(ByVal e As Foxtable.ControlEventArgs)
		Dim node As System.Windows.Forms.TreeNode = e.Sender.SelectedNode
		' Only tree nodes named LMName-… are models; group nodes and a missing selection are
		' ignored.
		If node Is Nothing OrElse Not node.Name.StartsWith("LMName-") Then
			Return
		End If
		Dim tbl As Foxtable.Table = Tables("Sys_TemplateParameters")
		' The filter is cleared so the search covers every template row, then the grid moves to
		' the first row whose LMName equals the node text.
		tbl.Filter = ""
		tbl.Position = tbl.Rows.FindIndex(Function(r) r("LMName") = node.Text)
		OpenLiumaEdit(tbl.Current("_Identify"))
	End Sub
	'主窗体工具栏: 新建 删除 导出 导入 语言 PDF工具 自定义列
	Public Sub LiumaMain_ToolBar(ByVal e As Foxtable.StripItemEventArgs)
		Dim tbl As Foxtable.Table = Tables("Sys_TemplateParameters")
		Select Case e.StripItem.Name
			Case "mnuNew"
				' New opens the edit form on identifier 0, then clicks its mnuCreateLiuma item so
				' the new-model branch of the edit toolbar runs.
				OpenLiumaEdit(0)
				Forms("LiumaEdit").Strips("tbToolBar").Items("mnuCreateLiuma").PerformClick()
			Case "mnuDelete"
				' Delete and export need a current row; delete also rebuilds the tree.
				If tbl.Current IsNot Nothing Then
					Functions.Execute("AWD1YtEWUSXExFdcF", tbl.Current("_Identify"))
					Functions.Execute("LiumaTree", e)
				End If
			Case "mnuExport"
				If tbl.Current IsNot Nothing Then
					Functions.Execute("AtHzMttgLkigLRlxd", tbl.Current("_Identify"))
				End If
			Case "mnuImport"
				' The tree is rebuilt only when the import function returns True.
				If Functions.Execute("AJq08n6X1nVyV5Opz") = True Then
					Functions.Execute("LiumaTree", e)
				End If
			Case "mnuLanguage"
				Forms("Language").Open()
				' Runs the grid setup function again after the language form, so the grid follows
				' the language just chosen.
				Functions.Execute("AEGQCRF74cTo2fuCa", tbl)
			Case "mnuPdfTools"
				Forms("PdfTools").Open()
			Case "mnuUserColumn"
				Forms("UserColumn").Open()
		End Select
	End Sub
	'打开模型编辑窗体,只显示该模型的定位
	Private Sub OpenLiumaEdit(ByVal intIdentify As Integer)
		' The variable, txtIdentify and the position filter are set before Open, so the edit form
		' opens showing only this model's positions.
		Vars.Var("LM_Current_Identify") = intIdentify
		Dim fm As Foxtable.WinForm.Form = Forms("LiumaEdit")
		fm.Controls("txtIdentify").Text = intIdentify
		fm.Controls("tblPosition").Table.Filter = "LMIdentify = " & intIdentify
		fm.Open()
	End Sub
	'编辑窗体加载: 样式和定位表列宽
	Public Sub LiumaEdit_Load(ByVal e As Foxtable.FormEventArgs)
		Functions.Execute("SetFormStripsStyle", e.Form)
		' Position column widths come from their own ColsWidth row.
		SetColsWidth(e.Form.Controls("tblPosition").Table, "ColsWidth_Sys_CellPosition")
	End Sub
	'按参数表设置列宽,值为"列名|宽度|列名|宽度"
	Private Sub SetColsWidth(ByVal tbl As Foxtable.Table, ByVal paType As String)
		' Does nothing when the parameter row is missing.
		Dim mdr As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = '" & paType & "'")
		If mdr Is Nothing Then
			Return
		End If
		Dim arr() As String = CStr(mdr("pa_value")).Split("|")
		' Reads name and width pairs: "LMName|120|DataSource|200" sets two widths, and with an odd
		' item count the last name, having no width, is skipped.
		For i As Integer = 0 To arr.Length - 2 Step 2
			tbl.Cols(arr(i)).Width = arr(i + 1)
		Next
	End Sub
	'报表窗体加载: 取当前模型的模板,数据源和定位
	Public Sub CreateReports_Load(ByVal e As Foxtable.FormEventArgs)
		' Finds the model saved in LM_Current_Identify and resolves its template and data file
		' paths with flag 1 for use.
		Dim rowModel As Foxtable.DataRow = DataTables("Sys_TemplateParameters").Find("_Identify = " & Vars.Var("LM_Current_Identify"))
		Vars.Var("LM_TemplateFileName") = Functions.Execute("getAppPath", rowModel("TemplateFileName"), 1)
		Vars.Var("LM_DataSourceFile") = Functions.Execute("getAppPath", rowModel("DataSource"), 1)
		Vars.Var("LM_DataSourceTableName") = rowModel("DataSourceTable")
		Dim tblCellPosition As Foxtable.Table = e.Form.Controls("tblCellPosition").Table
		' Binds the grid to Sys_CellPosition and filters it to that model's positions.
		tblCellPosition.DataSource = DataTables("Sys_CellPosition")
		tblCellPosition.Filter = "LMIdentify = " & Vars.Var("LM_Current_Identify")
		e.Form.Text = "生成报表 - " & Vars.Var("LM_Current_LMName")
		Functions.Execute("SetFormStripsStyle", e.Form)
	End Sub
	'报表窗体工具栏: 加载数据 检测 生成
	Public Sub CreateReports_ToolBar(ByVal e As Foxtable.StripItemEventArgs)
		Select Case e.StripItem.Name
			Case "mnuLoadData"
				' Hands the data file and table name resolved at load to the data-loading
				' function.
				Functions.Execute("A6hrKW0LedHHHgJGV", e, Vars.Var("LM_DataSourceFile"), Vars.Var("LM_DataSourceTableName"))
			Case "mnuCheck"
				Functions.Execute("AVYJy9rTFi8bDQ48n", e)
			Case "mnuGenerate"
				' Looks up the model row again at generate time and passes it with the event.
				Functions.Execute("AE3U6KAXVvJRJrSVX", e, DataTables("Sys_TemplateParameters").Find("_Identify = " & Vars.Var("LM_Current_Identify")))
		End Select
	End Sub
End Module
