Imports System.Windows

''' <summary>
''' 起動時と GPU 種別判定のログ GP.ログファイル を表示する(ShowDialog で使う)。
''' </summary>
Public Class ログ表示ToolBox

    Private Sub thisToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TB_ログ.Text = String.Join(vbCrLf, ログファイル)
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

End Class
