' Handles grid events: a cell button on the DataSource column opens a form and copies its chosen
' value into the current row through a shared variable, a column resize saves every column's name
' and width into one parameter row, and the ReportIcon column is drawn as an icon chosen by the
' template file's extension.
Option Compare Text
Imports Foxtable

Public Module UserCode

    Public Sub StartEdit(e As Foxtable.RowColEventArgs)
        '有关参数e的详细说明请参考帮助文件
    End Sub

    Public Sub CellButtonClick(e As Foxtable.RowColEventArgs)
        '有关参数e的详细说明请参考帮助文件
        If e.Col.Name = "DataSource" Then
            e.Cancel = True
            '打开数据源设置窗体(窗体名根据你自己命名的为准)
            ' Cleared before the form opens, so an empty value afterwards means nothing was chosen
            ' and the row is left unchanged.
            Vars("Var_CellButton_DataSource_Value") = ""
            ' The check below reads the variable as soon as Open returns, so a chosen value
            ' arrives only if the form has set it by then.
            Forms("DataSource").Open(Int32.MaxValue, Int32.MaxValue)
            '接收并传值
            If Vars("Var_CellButton_DataSource_Value") = "" Then
                Return
            Else
                e.Table.Current.Item("DataSource") = Vars("Var_CellButton_DataSource_Value")
            End If

        End If

    End Sub

    Public Sub AfterResizeColumn(e As RowColPositionEventArgs)
        Dim ColWidths As String
        Dim paType As String
        paType = "ColsWidth_Sys_TemplateParameters"
        ColWidths = ""
        For Each column As Col In e.Table.Cols
            ' Name and width pairs are joined with pipes, so columns A (80) and B (120) give
            ' "A|80|B|120|".
            ColWidths = ColWidths & column.Name & "|" & column.Width & "|"
        Next
        ' Dropping the last character removes the trailing pipe, giving "A|80|B|120".
        ColWidths = Left(ColWidths, Len(ColWidths) - 1)

        ' Only the first row whose pa_type matches is updated; with no match the widths are not
        ' saved.
        Dim dr As Foxtable.DataRow = DataTables("sys_Paramters").Find("pa_type = '" & paType & "'", "", 0)
        If Not dr Is Nothing Then
            dr.Item("pa_value") = ColWidths
            dr.Save()
        End If
    End Sub

    Public Sub DrawCell(e As Foxtable.DrawCellEventArgs)
        '有关参数e的详细说明请参考帮助文件
        Try
            If e.Col.Name = "ReportIcon" Then
                e.StartDraw()
                Dim TemplateFileName As String = e.Row("TemplateFileName")
                Dim fi As New FileInfo(TemplateFileName)
                Dim t As String = fi.Extension
                t = t.Replace(".", "")
                Dim file_icon As String
                ' Under Option Compare Text, "XLSX" matches "xlsx"; a name without an extension
                ' gives "" and falls to the unknown icon.
                Select Case t
                    Case "xls", "xlsx", "xlsm"
                        file_icon = "std_file_extension_xls.png"
                    Case "doc", "docx", "docm"
                        file_icon = "std_file_extension_doc.png"
                    Case "ppt", "pptx", "pptm"
                        file_icon = "std_file_extension_ppt.png"
                    Case "pdf"
                        file_icon = "std_file_extension_pdf.png"
                    Case "jpg", "jpeg", "png"
                        file_icon = "std_file_extension_jpg.png"
                    Case Else
                        file_icon = "std_file_extension_unknown.png"
                End Select
                e.Graphics.DrawImage(GetImage(file_icon), e.X + 2, e.Y + 2, 16, 16)
                ' Clearing the text leaves only the 16 by 16 icon, drawn 2 pixels in from the cell
                ' corner.
                e.Text = ""
                e.EndDraw()
            End If
        Catch ex As Exception
            ' A template name that is no file name (empty) still ends the drawing that was started.
            e.EndDraw()
        End Try
    End Sub

End Module
