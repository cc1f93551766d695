Imports System.Windows
Imports Dll_1.円形ハンドルポイント管理

''' <summary>
''' The toolbox edits the shared ring lists in 円形ハンドルポイント管理 and calls GP.drawobj after each change
''' so the view follows.
''' </summary>
Public Class 円形HPToolBox

    ''' <summary>
    ''' Set True around value changes made by code, so the handlers below exit before recording undo
    ''' or moving points.
    ''' </summary>
    Public Property Disable_control_Change As Boolean = False
    ''' <summary>
    ''' sli_y_old and sli_R_old hold the last slider values, so each change applies only the
    ''' difference. 円形HPTB表示更新 resets them.
    ''' </summary>
    Public Property sli_y_old As Double
    Public Property sli_R_old As Double
    ''' <summary>
    ''' 0:なし 1:前後移動スライダーにマウスが入った 2:undo記録済
    ''' </summary>
    Public Property HP前後移動状態 As Integer
    ''' <summary>
    ''' 円形HPTB_影響線initが設定する
    ''' </summary>
    Public Property 円形HP中心 As New Point3DUser(0, 0, 0)

    ''' <summary>
    ''' 0.9を超えると連動移動しない(HP移動)
    ''' </summary>
    Public ReadOnly Property BT_opacity As Double
        Get
            Return BT_連動解除.Opacity
        End Get
    End Property

    Private Isリング記録済 As Boolean

    Sub New()
        InitializeComponent()
        For n = ハンドル分割数min To ハンドル分割数max
            CB_点数.Items.Add(n)
        Next
    End Sub

    Public Sub SetVisible()
        ' The guard stops SelectionChanged from rebuilding the ring and pushing undo just for
        ' showing the current count.
        Disable_control_Change = True
        CB_点数.SelectedItem = 円形ハンドルポイント情報List.Count
        Disable_control_Change = False
        Me.Visibility = Visibility.Visible
    End Sub

    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' タイトルバーで閉じたときは隠すだけ(終了処理中は閉じる)
    ''' </summary>
    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示円形HP.IsChecked = False
        GP.drawobj()
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    Private Sub CB_点数_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CB_点数.SelectionChanged
        If Disable_control_Change OrElse CB_点数.SelectedItem Is Nothing Then Exit Sub
        ' Undo is pushed before 円形ハンドル追加 clears and rebuilds the ring and resets 最後にポイントした点 to −1.
        undoRedoClass.addNew(3)
        円形ハンドル追加(CB_点数.SelectedItem)
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 高さ・半径はスライダーに入るたびに一度だけundo(3)を積む
    ''' </summary>
    Private Sub sli_リング_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles sli_y.MouseEnter, sli_R.MouseEnter
        Isリング記録済 = False
    End Sub

    Private Sub リング記録()
        If Isリング記録済 Then Return
        undoRedoClass.addNew(3)
        Isリング記録済 = True
    End Sub

    ''' <summary>
    ''' 前回値との差だけ円形HPを上下に移動
    ''' </summary>
    Private Sub sli_y_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_y.ValueChanged
        ' Changes raised while the slider has no laid-out height are ignored.
        If sli_y.ActualHeight < 1 Then Exit Sub
        If Disable_control_Change Then Exit Sub
        リング記録()
        ' For example, old 2 and new 2.5 give d = 0.5, and every handle rises by 0.5.
        Dim d As Single = sli_y.Value - sli_y_old
        sli_y_old = sli_y.Value
        For Each hp In 円形ハンドルポイント情報List
            hp.point3D = New Point3DUser(hp.point3D.x, hp.point3D.y + d, hp.point3D.z)
        Next
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 前回値との差(ハンドルR倍)だけ中心から水平方向に広げる
    ''' </summary>
    Private Sub sli_R_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_R.ValueChanged
        If sli_R.ActualHeight < 1 Then Exit Sub
        If Disable_control_Change Then Exit Sub
        リング記録()
        ' The step is scaled by ハンドルR. With R 4, a move from 0 to 0.25 gives d = 1, so a handle 2
        ' from the centre goes to 3 on the same line. A handle at the centre (r = 0) stays put.
        Dim d As Single = (sli_R.Value - sli_R_old) * ハンドルR
        sli_R_old = sli_R.Value
        Dim c As Point3DUser = get円形HP中心()
        For Each hp In 円形ハンドルポイント情報List
            Dim dx As Single = hp.point3D.x - c.x
            Dim dz As Single = hp.point3D.z - c.z
            Dim r As Single = Math.Sqrt(dx * dx + dz * dz)
            If r > 0 Then hp.point3D = New Point3DUser(c.x + dx * (r + d) / r, hp.point3D.y, c.z + dz * (r + d) / r)
        Next
        ハンドル仮想R += d
        TB1.Text = ハンドル仮想R.ToString("F2")
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 最後にポイントした点と連動する点を求め直し、影響線で示す
    ''' </summary>
    Private Sub sli_選択線の距離_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_選択線の距離.ValueChanged
        If sli_選択線の距離.ActualHeight < 1 Then Exit Sub
        If Disable_control_Change Then Exit Sub
        Dim n As Integer = 最後にポイントした点
        ' After a rebuild 最後にポイントした点 is −1, so nothing happens until a handle is pointed at.
        If n < 0 OrElse n > 円形ハンドルポイント情報List.Count - 1 Then Exit Sub
        円形HPTB_影響線init(n)
        影響線表示2(n)
        GP.drawobj()
    End Sub

    Private Sub sli_HP前後移動_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles sli_HP前後移動.MouseEnter
        Dim n As Integer = 最後にポイントした点
        If n < 0 OrElse n > 円形ハンドルポイント情報List.Count - 1 Then Return
        円形HPTB_影響線init(n)
        円形HP_ドラッグ開始点 = 円形ハンドルポイント情報List(n).point3D
        HP前後移動状態 = 1
    End Sub

    ''' <summary>
    ''' 最後にポイントした点を中心から放射方向に動かし、連動する点をHP移動で動かす。値1pixel分の範囲は影響線initが決める
    ''' </summary>
    Private Sub sli_HP前後移動_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_HP前後移動.ValueChanged
        If sli_HP前後移動.ActualHeight < 1 Then Exit Sub
        If Disable_control_Change Then Exit Sub
        If HP前後移動状態 = 0 Then Exit Sub
        Dim n As Integer = 最後にポイントした点
        ' Only the first change per hover pushes undo; state 2 marks it as done.
        If HP前後移動状態 = 1 Then undoRedoClass.addNew(0, 3) : HP前後移動状態 = 2
        Dim s As Point3DUser = 円形HP_ドラッグ開始点
        Dim c As Point3DUser = 円形HP中心
        ' k scales the start offset from the centre in 3D. Value 0.5 puts the handle 1.5 times as
        ' far out, and −1 puts it on the centre.
        Dim k As Single = 1 + sli_HP前後移動.Value
        Dim p As New Point3DUser(c.x + (s.x - c.x) * k, c.y + (s.y - c.y) * k, c.z + (s.z - c.z) * k)
        円形ハンドルポイント情報List(n).point3D = p
        ' HP移動 moves each linked point from its cached start by a weighted share of the full
        ' offset. It does nothing while BT_連動解除 is above 0.9 opacity.
        HP移動(s, p)
        影響線表示(n)
        GP.drawobj()
    End Sub

    Private Sub sli_HP前後移動_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles sli_HP前後移動.MouseLeave
        If HP前後移動状態 = 0 Then Return
        ' The slider is reset under the guard, and state 0 makes later changes ignored until the
        ' mouse enters again.
        Disable_control_Change = True
        sli_HP前後移動.Value = 0
        Disable_control_Change = False
        HP前後移動状態 = 0
        移動影響線.Clear()
        GP.drawobj()
    End Sub

    Private Sub CB細分点表示_Click(sender As Object, e As RoutedEventArgs) Handles CB細分点表示.Click
        GP.drawobj()
    End Sub

    Private Sub BT_連動解除_Click(sender As Object, e As RoutedEventArgs) Handles BT_連動解除.Click
        ' Toggles between 1, which blocks the linked move, and 0.3, which allows it.
        If BT_連動解除.Opacity > 0.9 Then BT_連動解除.Opacity = 0.3 Else BT_連動解除.Opacity = 1
    End Sub
End Class
