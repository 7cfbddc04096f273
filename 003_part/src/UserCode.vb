' Ribbon event handlers that pass menu and button clicks to Foxtable project commands or open the
' TableForm form, with the menu handler choosing a command by the sender's name.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Sub A9DbiAMnpoRZF4d9X(ByVal e As Foxtable.RibbonEventArgs)

        ''按钮菜单事件处理
        Select Case e.Sender.Name
            ' Option Compare Text makes this name match ignore case, so "UMNUFORMDESIGNER" also
            ' selects the form designer; a sender name matching no case does nothing.
            Case "umnuFormDesigner" ''表单设计器
                Foxtable.Syscmd.Project.FormDesigner()
            Case "umnuFunctionManager" ''函数管理器
                Foxtable.Syscmd.Project.FunctionManager()
            Case "umnuCommandWindow" ''命令窗口
                Foxtable.Syscmd.Project.CommandWindow()
            Case "umnuModifyProperty" ''属性设置窗口
                Foxtable.Syscmd.Project.ModifyProperty()
            Case "umnuOpenSystemMenu" ''系统菜单管理
                Foxtable.Syscmd.Project.OpenSystemMenu()
        End Select

    End Sub

    Sub AKwRhQeG8pXT8YqEv(ByVal e As Foxtable.RibbonButtonEventArgs)

        Foxtable.Syscmd.Project.Variable()

    End Sub

    Sub ABAco5OJqFpy11qYH(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("TableForm").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub ARy2elRmtq2QQSfCR(ByVal e As Foxtable.RibbonButtonEventArgs)
        Foxtable.Syscmd.Project.DesignRibbonMenu()
    End Sub
End Module
