Imports Foxtable
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TableEventTests
    <Fact>
    Public Sub FieldNameSetsCellValue()
        OpenProject()
        Dim row = DataTables("Sys_CellPosition").Find("_Identify = 1")
        row("FieldName") = "部门"
        Assert.Equal("[部门]", row("CellValue"))
    End Sub

    <Fact>
    Public Sub ResizedColumnsAreStoredAndApplied()
        OpenProject()
        Dim main = StartMain()
        Dim grid As DataGridView = main.Controls("tblTemplate").Base
        grid.Columns("LMName").Width = 150
        Assert.StartsWith("LMName|150|LMType|100|", Param("ColsWidth_Sys_TemplateParameters"))
        OpenProject(Dir)
        Assert.StartsWith("LMName|150|", Param("ColsWidth_Sys_TemplateParameters"))
        Assert.Equal(150, StartMain().Controls("tblTemplate").Table.Cols("LMName").Width)
    End Sub
End Class
