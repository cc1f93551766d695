''' <summary>
''' 起動(WPFのApplicationを作りMainWindowを表示する)
''' </summary>
Public Module Program
    <STAThread>
    Public Sub Main()
        Dim app As New Application
        ' Closing the main window ends the application even while other windows remain open.
        app.ShutdownMode = ShutdownMode.OnMainWindowClose
        app.Run(New MainWindow)
    End Sub
End Module
