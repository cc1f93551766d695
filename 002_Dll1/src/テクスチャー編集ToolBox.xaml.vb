Imports System.Windows

''' <summary>
''' テクスチャー選択中(Isテクスチャー選択中)の多角形の貼り方(角度・倍率・位置)、貼る画像か単色、表示とロックを編集する
''' </summary>
Public Class テクスチャー編集ToolBox

    ''' <summary>
    ''' While True, sli_ValueChanged ignores every slider change. setSlider and resetSlider raise it
    ''' only while they write values and then restore whatever the caller had set.
    ''' </summary>
    Public Property Disable_slider_ValueChanged As Boolean = False
    ''' <summary>
    ''' プレビューにマウスが乗っている間、選択中の多角形を強調表示(描画が毎回読む)
    ''' </summary>
    Public Property Isプレビュー画面MouseOn As Boolean = False
    ''' <summary>
    ''' ロックにマウスが乗っている間、ロック中の多角形を強調表示(描画が毎回読む)
    ''' </summary>
    Public Property IsプレビューLock As Boolean = False
    ''' <summary>
    ''' スライダーに乗ってから最初の変更でだけundo登録する(1回のドラッグを1回で戻す)
    ''' </summary>
    Private Property undo登録済み As Boolean = False

    ''' <summary>
    ''' Seeds the solid-colour swatch from GP.多角形単色 and shows the current image number, so both
    ''' match the global state when the box first opens.
    ''' </summary>
    Private Sub thisToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        BO_1.Background = GP.多角形単色
        背景テクスチャー番号表示()
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    ''' <summary>
    ''' Closing is turned into hiding except during shutdown, so the box and its undo flag survive
    ''' between uses.
    ''' </summary>
    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
    End Sub

    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
    End Sub
    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' 貼る画像(GP.選択中テクスチャー)の番号と画像
    ''' </summary>
    Public Sub 背景テクスチャー番号表示()
        LB_選択中テクスチャー.Content = String.Format("画像 №{0}", GP.選択中テクスチャー)
        im_選択中テクスチャー.Source = 背景画像ToolBox.テクスチャー画像(GP.選択中テクスチャー)
    End Sub

    ''' <summary>
    ''' 多角形の値をコントロールへ(変更イベントは抑止。呼び出し側が立てたフラグはそのまま残す)
    ''' </summary>
    Public Sub setSlider(p As 多角形基本Class)
        ' The previous value is saved, not simply reset to False, so that a caller which has
        ' already suppressed changes stays suppressed after this call.
        Dim bk As Boolean = Disable_slider_ValueChanged
        Disable_slider_ValueChanged = True
        sli_uv角度.Value = p.uv角度
        sli_倍率X.Value = p.tex倍率.X
        sli_倍率Y.Value = p.tex倍率.Y
        sli_オフセットX.Value = p.オフセット.X
        sli_オフセットY.Value = p.オフセット.Y
        Disable_slider_ValueChanged = bk
        ' The checkboxes are set outside the suppression because setting IsChecked from code does
        ' not raise Click, and only the Click handlers write to polygons.
        CB_Is表示.IsChecked = p.Is表示
        CB_IsLocked.IsChecked = p.IsLocked
        プレビュー表示(p)
    End Sub

    ''' <summary>
    ''' 選択中の多角形が無い時の初期値
    ''' </summary>
    Public Sub resetSlider()
        Dim bk As Boolean = Disable_slider_ValueChanged
        Disable_slider_ValueChanged = True
        sli_uv角度.Value = 0
        sli_倍率X.Value = 1
        sli_倍率Y.Value = 1
        sli_オフセットX.Value = 0
        sli_オフセットY.Value = 0
        Disable_slider_ValueChanged = bk
        CB_Is表示.IsChecked = False
        CB_IsLocked.IsChecked = False
        im_プレビュー.Source = Nothing
        BO_プレビュー.Background = Nothing
    End Sub

    ''' <summary>
    ''' テクスチャー番号は0始まり(画像番号-1)、200は単色
    ''' </summary>
    Private Sub プレビュー表示(p As 多角形基本Class)
        ' Numbers below 200 are zero-based image indexes: 0 shows image №1 and 5 shows image №6.
        ' 200 clears the image and shows the polygon's own brush instead.
        If p.テクスチャー番号 < 200 Then
            im_プレビュー.Source = 背景画像ToolBox.テクスチャー画像(p.テクスチャー番号 + 1)
            BO_プレビュー.Background = Nothing
        Else
            im_プレビュー.Source = Nothing
            BO_プレビュー.Background = p.テクスチャー単色
        End If
    End Sub

    ''' <summary>
    ''' テクスチャー選択中の多角形全てに変更を反映する。undo登録(4)は変更の前。Is連続ならスライダーに乗ってから1回だけ
    ''' </summary>
    Private Sub 選択多角形変更(変更 As Action(Of 多角形基本Class), Is連続 As Boolean)
        ' Targets come from both polygon lists. Every polygon with Isテクスチャー選択中 receives the same
        ' change, and the preview then shows the first target.
        Dim 対象 As New List(Of 多角形基本Class)
        対象.AddRange(組み合わせテストClass.多角形表現list.FindAll(Function(c) c.Isテクスチャー選択中))
        対象.AddRange(組み合わせテストClass.Lips形表現list.FindAll(Function(c) c.Isテクスチャー選択中))
        ' With nothing selected, nothing is registered for undo and nothing is redrawn.
        If 対象.Count < 1 Then Exit Sub
        ' Example: entering a slider clears undo登録済み. The first ValueChanged registers undo 4 and
        ' sets the flag, so the rest of that drag adds no entries. A button or checkbox passes
        ' False, which always registers and clears the flag, so the next slider move registers
        ' again.
        If Not (Is連続 AndAlso undo登録済み) Then undoRedoClass.addNew(4)
        undo登録済み = Is連続
        For Each p In 対象
            変更(p)
        Next
        プレビュー表示(対象(0))
        ' Redraws so the viewport shows the changed mapping at once.
        GP.drawobj()
    End Sub

    Private Sub sli_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles sli_uv角度.MouseEnter, sli_倍率X.MouseEnter, sli_倍率Y.MouseEnter, sli_オフセットX.MouseEnter, sli_オフセットY.MouseEnter
        ' Marks the start of a new slider gesture, so the next change gets its own undo entry.
        undo登録済み = False
    End Sub

    ''' <summary>
    ''' 動かしたスライダーの値だけを書く(複数選択で他の値を揃えてしまわないように)
    ''' </summary>
    Private Sub sli_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_uv角度.ValueChanged, sli_倍率X.ValueChanged, sli_倍率Y.ValueChanged, sli_オフセットX.ValueChanged, sli_オフセットY.ValueChanged
        Dim s = CType(sender, Slider)
        ' A slider with no layout height yet is still being set up during load. Its change is
        ' ignored so that loading neither edits polygons nor registers undo.
        If s.ActualHeight < 1 Then Exit Sub
        If Disable_slider_ValueChanged Then Exit Sub
        ' The value is captured once, and the lambda below compares the sender by reference.
        ' Dragging 倍率X therefore changes only tex倍率.X on each polygon and keeps its own Y.
        Dim v As Double = s.Value
        選択多角形変更(Sub(p)
                      If s Is sli_uv角度 Then p.uv角度 = v
                      If s Is sli_倍率X Then p.tex倍率 = New Point(v, p.tex倍率.Y)
                      If s Is sli_倍率Y Then p.tex倍率 = New Point(p.tex倍率.X, v)
                      If s Is sli_オフセットX Then p.オフセット = New Point(v, p.オフセット.Y)
                      If s Is sli_オフセットY Then p.オフセット = New Point(p.オフセット.X, v)
                  End Sub, True)
    End Sub

    Private Sub BT_テクスチャー適用_Click(sender As Object, e As RoutedEventArgs) Handles BT_テクスチャー適用.Click
        ' 選択中テクスチャー is a one-based image number. Below 1 nothing is chosen, and image 3 is stored
        ' as テクスチャー番号 2.
        If GP.選択中テクスチャー < 1 Then Exit Sub
        選択多角形変更(Sub(p) p.テクスチャー番号 = GP.選択中テクスチャー - 1, False)
    End Sub

    Private Sub BT_単色適用_Click(sender As Object, e As RoutedEventArgs) Handles BT_単色適用.Click
        選択多角形変更(Sub(p)
                      ' 200 is the marker that プレビュー表示 and drawing read as "use the solid colour".
                      p.テクスチャー番号 = 200
                      p.テクスチャー単色 = GP.多角形単色
                  End Sub, False)
    End Sub

    Private Sub CB_Is表示_Click(sender As Object, e As RoutedEventArgs) Handles CB_Is表示.Click
        ' An indeterminate checkbox counts as False.
        Dim v As Boolean = CB_Is表示.IsChecked.GetValueOrDefault
        選択多角形変更(Sub(p) p.Is表示 = v, False)
        ' The release tool box lists shown and locked polygons, so it is refreshed after the
        ' change whenever it exists.
        If 多角形解除TB IsNot Nothing Then 多角形解除TB.多角形解除SetItemSource()
    End Sub

    Private Sub CB_IsLocked_Click(sender As Object, e As RoutedEventArgs) Handles CB_IsLocked.Click
        Dim v As Boolean = CB_IsLocked.IsChecked.GetValueOrDefault
        選択多角形変更(Sub(p) p.IsLocked = v, False)
        If 多角形解除TB IsNot Nothing Then 多角形解除TB.多角形解除SetItemSource()
    End Sub

    Private Sub BO_プレビュー_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles BO_プレビュー.MouseEnter
        ' The highlight flags are only read while drawing, so each enter and leave triggers a
        ' redraw.
        Isプレビュー画面MouseOn = True
        GP.drawobj()
    End Sub
    Private Sub BO_プレビュー_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles BO_プレビュー.MouseLeave
        Isプレビュー画面MouseOn = False
        GP.drawobj()
    End Sub

    Private Sub CB_IsLocked_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles CB_IsLocked.MouseEnter
        ' Same pattern as the preview: the lock highlight appears only while the pointer is over
        ' the checkbox.
        IsプレビューLock = True
        GP.drawobj()
    End Sub
    Private Sub CB_IsLocked_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles CB_IsLocked.MouseLeave
        IsプレビューLock = False
        GP.drawobj()
    End Sub

End Class
