Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

#Region "obj描画"
#End Region

End Class
