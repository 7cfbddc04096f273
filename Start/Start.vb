' The start: does the host's part and no more. It opens the host stand-in on the project folder
' (the first argument, else "project" beside the repository), loads the five parts and opens LiumaMain.
Public Module Start
    Public ReadOnly Parts As String() = {"App001", "App002", "App003", "App004", "App005"}

    <STAThread>
    Sub Main(args() As String)
        Application.EnableVisualStyles()
        Foxtable.Host.Open(If(args.Length > 0, args(0), "project"), Parts)
        Application.Run(Foxtable.Forms("LiumaMain").Base)
    End Sub
End Module
