Imports Foxtable
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' All tests share the Helpers state (Messages, Dir and the open forms), so the assembly attribute
''' runs them one at a time.
''' </summary>
Public Class TableEventTests
    <Fact>
    Public Sub FieldNameSetsCellValue()
        OpenProject()
        Dim row = DataTables("Sys_CellPosition").Find("_Identify = 1")
        ' Choosing a field writes that field, in brackets, into CellValue.
        row("FieldName") = "部门"
        Assert.Equal("[部门]", row("CellValue"))
    End Sub

    <Fact>
    Public Sub ResizedColumnsAreStoredAndApplied()
        OpenProject()
        Dim main = StartMain()
        Dim grid As DataGridView = main.Controls("tblTemplate").Base
        grid.Columns("LMName").Width = 150
        ' Widths are stored as name|width pairs for every column, in display order, and are
        ' applied again after a reopen.
        Assert.StartsWith("LMName|150|LMType|100|", Param("ColsWidth_Sys_TemplateParameters"))
        OpenProject(Dir)
        Assert.StartsWith("LMName|150|", Param("ColsWidth_Sys_TemplateParameters"))
        Assert.Equal(150, StartMain().Controls("tblTemplate").Table.Cols("LMName").Width)
        Dim edit = Forms("LiumaEdit")
        edit.Open()
        CType(edit.Controls("tblPosition").Base, DataGridView).Columns("CellPosition").Width = 90
        ' Columns that were not resized keep the width 100.
        Assert.Equal("LMIdentify|100|Enabled|100|CellPosition|90|DataSource|100|FieldName|100|CellValue|100", Param("ColsWidth_Sys_CellPosition"))
    End Sub
End Class
