' A tool window that edits a working copy of display options: mouse-wheel direction, five colors
' held as Border backgrounds, and a ribbon button-size selector. On load the controls are filled
' from 設定０, and clicking a swatch changes only that swatch. OK copies everything back to 設定０,
' resizes the buttons, closes and redraws. The default button resets the controls, but writes only
' the wheel flag and button size to 設定０ at once.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup

Public Class オプションToolBox
    ''' <summary>
    ''' Starts from the constant default; me_Loaded then sets the saved value.
    ''' </summary>
    Public Property ブロックctrl_ボタンサイズ As New ブロック選択コントロールv2(設定０.constブロックctrl_ボタンサイズ5分割値, "ツールリボンのボタンサイズ")


    Private Sub me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        checkBox_マウスホイール向き反転.IsChecked = 設定０.マウスホイール向き反転

        BO_canvas.Background = 設定０.背景色
        ' Each swatch tooltip shows get色名16進数 of its brush, so it is refreshed after every
        ' Background change.
        BO_canvas.ToolTip = get色名16進数(BO_canvas.Background)
        BO_モデル線.Background = 設定０.モデル線_表示色
        BO_モデル線.ToolTip = get色名16進数(BO_モデル線.Background)
        BO_補助線.Background = 設定０.補助線_表示色
        BO_補助線.ToolTip = get色名16進数(BO_補助線.Background)
        BO_HP.Background = 設定０.HP色
        BO_HP.ToolTip = get色名16進数(BO_HP.Background)
        BO_HPH.Background = 設定０.HPハイライト色
        BO_HPH.ToolTip = get色名16進数(BO_HPH.Background)

        Setブロックctrl(ブロックctrl_ボタンサイズ, TextBlock1, 設定０.ブロックctrl_ボタンサイズ5分割値, glid1_option)
        ブロックctrl_ボタンサイズ.value = 設定０.ブロックctrl_ボタンサイズ5分割値

    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    Private Sub BT_close_Click(sender As Object, e As RoutedEventArgs) Handles BT_close.Click
        Me.Close()
    End Sub

    Private Sub BT_デフォルト_Click(sender As Object, e As RoutedEventArgs) Handles BT_デフォルト.Click


        設定０.マウスホイール向き反転 = False
        ' The wheel flag and button size are saved immediately; the default colors reach 設定０ only
        ' if OK is pressed.
        checkBox_マウスホイール向き反転.IsChecked = 設定０.マウスホイール向き反転

        BO_canvas.Background = 設定０.constCanvas背景色
        BO_canvas.ToolTip = get色名16進数(BO_canvas.Background)
        BO_モデル線.Background = 設定０.constモデル線_表示色
        BO_モデル線.ToolTip = get色名16進数(BO_モデル線.Background)
        BO_補助線.Background = 設定０.const補助線_表示色
        BO_補助線.ToolTip = get色名16進数(BO_補助線.Background)
        BO_HP.Background = 設定０.constHP色
        BO_HP.ToolTip = get色名16進数(BO_HP.Background)
        BO_HPH.Background = 設定０.constHPハイライト色
        BO_HPH.ToolTip = get色名16進数(BO_HPH.Background)


        設定０.ブロックctrl_ボタンサイズ5分割値 = 設定０.constブロックctrl_ボタンサイズ5分割値
        ブロックctrl_ボタンサイズ.value = 設定０.ブロックctrl_ボタンサイズ5分割値
        ブロックctrl_ボタンサイズ.valueを表示()


        ' Applies the default size to the ribbon now, even if the window is later closed without
        ' OK.
        MainWindow.change_ボタンサイズ()
    End Sub

    Private Sub BT_OK_Click(sender As Object, e As RoutedEventArgs) Handles BT_OK.Click


        設定０.マウスホイール向き反転 = checkBox_マウスホイール向き反転.IsChecked
        設定０.背景色 = BO_canvas.Background
        ' The main canvas gets its background directly; the other colors take effect through
        ' drawobj.
        MainW_canvas1.Background = BO_canvas.Background
        設定０.モデル線_表示色 = BO_モデル線.Background
        設定０.補助線_表示色 = BO_補助線.Background
        設定０.HP色 = BO_HP.Background
        設定０.HPハイライト色 = BO_HPH.Background

        設定０.ブロックctrl_ボタンサイズ5分割値 = ブロックctrl_ボタンサイズ.value
        コマンドボタンサイズ = 設定０.getブロックtoコマンドボタンサイズ(設定０.ブロックctrl_ボタンサイズ5分割値)

        MainWindow.change_ボタンサイズ()

        Me.Close()

        ' Redraws after closing so the model shows the newly saved colors.
        drawobj()

    End Sub

    Private Sub BO_モデル線_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_モデル線.MouseLeftButtonUp
        BO_MouseLeftButtonUp0(BO_モデル線)
    End Sub
    Private Sub BO_補助線_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_補助線.MouseLeftButtonUp
        BO_MouseLeftButtonUp0(BO_補助線)
    End Sub
    Private Sub BO_canvas_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_canvas.MouseLeftButtonUp
        BO_MouseLeftButtonUp0(BO_canvas)
    End Sub
    Private Sub BO_HP_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_HP.MouseLeftButtonUp
        BO_MouseLeftButtonUp0(BO_HP)
    End Sub
    Private Sub BO_HPH_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_HPH.MouseLeftButtonUp
        BO_MouseLeftButtonUp0(BO_HPH)
    End Sub

    ''' <summary>
    ''' Shared by all five swatch handlers; Cancel leaves the swatch and its tooltip unchanged.
    ''' </summary>
    Private Sub BO_MouseLeftButtonUp0(ByRef bor As Border)

        Dim dialog = New Forms.ColorDialog()
        ' OKボタンがクリックされたとき、選択された色で塗りつぶす
        Dim res As Forms.DialogResult = dialog.ShowDialog()

        If res = Forms.DialogResult.OK Then
            ' Copies the WinForms color channel by channel, alpha included, into a WPF Color.
            bor.Background = New SolidColorBrush(Color.FromArgb(dialog.Color.A, dialog.Color.R, dialog.Color.G, dialog.Color.B))
            bor.ToolTip = get色名16進数(bor.Background)

        End If
    End Sub


End Class
