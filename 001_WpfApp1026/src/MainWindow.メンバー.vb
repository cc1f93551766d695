Option Explicit On

Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop


Partial Class MainWindow
    Inherits System.Windows.Window

#Region " メンバー定数 "

#End Region

#Region " メンバー変数 "

#End Region


#Region "Main_Main"

#End Region

End Class
