' Event handlers for a grid: row changes fill the FieldName dropdown from a data source's fields,
' FieldName edits build a CellValue formula, column selection shows help in the LiumaEdit status
' bar, and column resizes persist widths to sys_Paramters. Option Compare Text makes the Case
' labels match case-insensitively.
Option Compare Text
Imports Foxtable

Public Module UserCode
    '以下放置事件处理程序代码

    Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        Try
            ' Fields come from the current row of Sys_TemplateParameters, not e.Table; any
            ' exception skips the update, leaving the dropdown unchanged.
            Dim strComboList As String = Functions.Execute("getDataSourceFields", Functions.Execute("getAppPath", Tables("Sys_TemplateParameters").Current("DataSource"), 1), Tables("Sys_TemplateParameters").Current("DataSourceTable"))
            Select Case e.Table.Current("DataSource")
                Case "固定值"
                    e.Table.Cols("FieldName").ComboList = ""
                Case "Excel"
                    e.Table.Cols("FieldName").ComboList = strComboList
                Case "其它"
                    e.Table.Cols("FieldName").ComboList = strComboList
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Sub StartEdit(ByVal e As Foxtable.RowColEventArgs)

    End Sub

    Sub CellButtonClick(ByVal e As Foxtable.RowColEventArgs)

    End Sub

    Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)

        If e.DataCol.Name = "FieldName" Then '当源字段改变时，自动构建列的公式
            ' For example, a NewValue of Amount stores "[Amount]".
            e.DataRow("CellValue") = "[" & e.NewValue & "]"
        End If
    End Sub

    Sub AfterSelChange(ByVal e As Foxtable.CellRangeChangeEventArgs)
        Dim dr As Foxtable.DataRow
        Dim strHelp As String = ""
        ' Selecting column FieldName looks up pa_type 'CellPositionHelp_FieldName'; no match shows
        ' empty text.
        dr = DataTables("sys_Paramters").Find("pa_type = 'CellPositionHelp_" & e.Table.Cols(e.Table.ColSel).Name & "'", "", 0)
        If dr IsNot Nothing Then
            strHelp = dr("pa_value")
        End If
        Try
            Forms("LiumaEdit").Strips("stStatusBar").Items("lblInfo1").Text = strHelp
        Catch ex As Exception
        End Try

    End Sub


    Sub AfterResizeColumn(ByVal e As Foxtable.RowColPositionEventArgs)
        Dim ColWidths As String '当前工作表所有列宽
        Dim paType As String = "ColsWidth_Sys_CellPosition"
        Dim dr As Foxtable.DataRow

        Dim col As Foxtable.Col
        For Each col In e.Table.Cols
            ' Columns A width 80 and B width 120 build "A|80|B|120|", and the trailing bar is then
            ' cut.
            ColWidths &= col.Name & "|" & col.Width & "|"
        Next

        '去除最后一个竖线
        ColWidths = Left(ColWidths, Len(ColWidths) - 1)
        '更新本地配置文件
        dr = DataTables("sys_Paramters").Find("pa_type = '" & paType & "'", "", 0)
        ' Only an existing row is updated; none is created.
        If dr IsNot Nothing Then
            dr.Item("pa_value") = ColWidths
            dr.Save()
        End If

    End Sub


End Module
