Imports System.Windows

''' <summary>
''' MainWindow_KeyDown / KeyUp が扱うキーの一覧。
''' </summary>
Public Class ショートカットキー表示ToolBox

    Private Sub thisToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Each row pairs a key name with its description; the list view binds to the two tuple
        ' fields, so a new shortcut needs only one more Tuple.Create row here.
        LV_キー.ItemsSource = {
            Tuple.Create("E", "モデルの結合（プリミティブフォルダーを開く）"),
            Tuple.Create("BackSpace", "元に戻す"),
            Tuple.Create("Insert", "やり直し"),
            Tuple.Create("P", "スポイト"),
            Tuple.Create("Space", "押している間 画面移動（手のひらカーソル）"),
            Tuple.Create("PageUp", "拡大"),
            Tuple.Create("PageDown", "縮小"),
            Tuple.Create("Z", "ルーペカーソル"),
            Tuple.Create("X", "マウス下の面の表裏反転"),
            Tuple.Create("Q", "線表示の切替"),
            Tuple.Create("Delete", "マウス下の線を削除／面を非表示"),
            Tuple.Create("← →", "視点を左右に30°回転"),
            Tuple.Create("↑ ↓", "視点を上下に30°回転"),
            Tuple.Create("1～6", "メニューの1～6番目を実行"),
            Tuple.Create("F1", "ワイヤーフレーム表示の切替"),
            Tuple.Create("F2", "点表示の切替"),
            Tuple.Create("F3", "マウス下の線のマーク切替"),
            Tuple.Create("F4", "マウス下の線・面につながるブロックを選択（何も無い所では全解除）"),
            Tuple.Create("F5", "マウス下の線の実線／破線切替")}
    End Sub

    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
    End Sub

    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    '閉じるボタンでは隠すだけ(終了処理中は閉じる)
    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' During shutdown the close goes ahead. Otherwise it is cancelled and the window is only
        ' hidden, so the same window object can be shown again with SetVisible.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        ' Unticks the main window's show-shortcut checkbox so that it matches the now hidden list.
        MainW_CB_Is表示ショートカットキー.IsChecked = False
    End Sub

    ''' <summary>
    ''' Keeps the window within the limits that ToolBox移動制限 applies to every tool box.
    ''' </summary>
    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

End Class
