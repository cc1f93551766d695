Imports System.Windows
Imports System.Collections.ObjectModel

Public Class 多角形解除ToolBox

    ''' <summary>
    ''' 一覧の行(DG1のItemsSource)
    ''' </summary>
    Public Property DGSource As New ObservableCollection(Of 多角形Class)

    ''' <summary>
    ''' 一覧でマウスが乗った行の頂点str。表示中はその多角形を非表示でも描画する(drawobj)
    ''' </summary>
    Public Property 多角形強制表示str As String = ""

    ''' <summary>
    ''' The latest highlight key requested. The queued ハイライト反映 reads it.
    ''' </summary>
    Private ハイライト要求str As String = ""
    ''' <summary>
    ''' The key currently highlighted. It is compared with the request so that a refresh is skipped
    ''' when nothing changed.
    ''' </summary>
    Private ハイライト表示str As String = ""
    ''' <summary>
    ''' True while a ハイライト反映 call is queued.
    ''' </summary>
    Private Isハイライト更新待ち As Boolean

    Sub New()
        InitializeComponent()
        ' Bound here so that DGSource is already the source before Loaded fills it.
        DG1.ItemsSource = DGSource
    End Sub

    Private Sub 多角形解除ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        多角形解除SetItemSource()
    End Sub

    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
    End Sub

    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' タイトルバーで閉じたときは隠すだけ(終了処理中は閉じる)
    ''' </summary>
    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' During shutdown the close goes ahead. Otherwise the window is only hidden and the main
        ' window's checkbox is cleared.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示除外多角形.IsChecked = False
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    Public Function 丸の文字列セット(b As Boolean) As String
        ' A circle mark for True and an empty string for False.
        If b Then Return "○"
        Return ""
    End Function

    ''' <summary>
    ''' 多角形、Lips形と、それぞれの被除外から一覧を作り直す
    ''' </summary>
    Public Sub 多角形解除SetItemSource()
        ' The grid is detached while the collection is cleared and refilled, so it does not react
        ' to each Add, and it is reattached at the end.
        DG1.ItemsSource = Nothing
        DGSource.Clear()
        ハイライト表示str = ""
        For Each p In 組み合わせテストClass.多角形表現list
            行追加(p)
        Next
        For Each p In 組み合わせテストClass.Lips形表現list
            行追加(p)
        Next
        ' Excluded faces are listed after all active polygon and Lips rows.
        For Each p In 組み合わせテストClass.多角形表現list_被除外
            行追加(p)
        Next
        For Each p In 組み合わせテストClass.Lips形表現list_被除外
            行追加(p)
        Next
        DG1.ItemsSource = DGSource
    End Sub

    ''' <summary>
    ''' Lips形は辺(2つ)を渡すので「辺:」付きで表示される
    ''' </summary>
    Private Sub 行追加(p As 多角形基本Class)
        Dim 種別 As String = "四角形"
        Dim 頂点() As Integer = p.頂点
        If p.角数 = 3 Then 種別 = "三角形"
        ' For a Lips face the two line indices are shown in place of the points.
        If p.角数 = 2 Then 種別 = "Lips形" : 頂点 = p.辺
        ' The exclusion mark comes from whether the key is in 除外多角形hash.
        DGSource.Add(New 多角形Class(種別, 頂点, p.頂点str, 除外多角形hash.Contains(p.頂点str), p.Is表示, p.IsLocked))
    End Sub

    ''' <summary>
    ''' 引数なしで解除、頂点strでその行を色付け。マウス移動毎に呼ばれるので一覧の更新は後でまとめて一度
    ''' </summary>
    Public Sub 行表示色ハイライト(Optional 頂点str As String = "")
        ハイライト要求str = 頂点str
        If Isハイライト更新待ち Then Return
        Isハイライト更新待ち = True
        ' Background priority lets mouse moves pile up, and then the grid is refreshed once.
        Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf ハイライト反映))
    End Sub

    Private Sub ハイライト反映()
        Isハイライト更新待ち = False
        If ハイライト要求str = ハイライト表示str Then Return
        ハイライト表示str = ハイライト要求str
        Dim hit As 多角形Class = Nothing
        For Each r In DGSource
            ' An empty key clears every row.
            r.Is表示ハイライト = (ハイライト表示str <> "" AndAlso r.頂点str = ハイライト表示str)
            If r.Is表示ハイライト AndAlso hit Is Nothing Then hit = r
        Next
        DG1.Items.Refresh()
        If hit IsNot Nothing Then DG1.ScrollIntoView(hit)
    End Sub

    Private Sub 行_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        ' The row's DataContext gives the face; anything else is ignored.
        Dim r As 多角形Class = TryCast(CType(sender, FrameworkElement).DataContext, 多角形Class)
        If r Is Nothing Then Return
        多角形強制表示str = r.頂点str
        ' Redraws so that the face under the mouse is drawn even when it is hidden.
        GP.drawobj()
    End Sub

    Private Sub DG1_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles DG1.MouseLeave
        多角形強制表示str = ""
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 頂点strが一致する多角形(被除外を含む)
    ''' </summary>
    Private Function 多角形検索(頂点str As String) As List(Of 多角形基本Class)
        ' One key can match faces in several lists, and every match is returned so that the
        ' toggles reach each one.
        Dim l As New List(Of 多角形基本Class)
        l.AddRange(組み合わせテストClass.多角形表現list.FindAll(Function(c) c.頂点str = 頂点str))
        l.AddRange(組み合わせテストClass.Lips形表現list.FindAll(Function(c) c.頂点str = 頂点str))
        l.AddRange(組み合わせテストClass.多角形表現list_被除外.FindAll(Function(c) c.頂点str = 頂点str))
        l.AddRange(組み合わせテストClass.Lips形表現list_被除外.FindAll(Function(c) c.頂点str = 頂点str))
        Return l
    End Function

    ''' <summary>
    ''' 選択行の除外を解除(面右クリック＿面除外の逆)
    ''' </summary>
    Private Sub BT_除外解除_Click(sender As Object, e As RoutedEventArgs) Handles BT_除外解除.Click
        ' Only rows marked as excluded are used. With none, the method returns before an undo step
        ' is added.
        Dim keys = DG1.SelectedItems.Cast(Of 多角形Class).Where(Function(r) r.Is除外多角形).Select(Function(r) r.頂点str).ToList
        If keys.Count = 0 Then Return

        ' The undo point is recorded before any list changes.
        undoRedoClass.addNew(4)
        組み合わせテストClass.Lips形表現list.AddRange(組み合わせテストClass.Lips形表現list_被除外)
        組み合わせテストClass.多角形表現list.AddRange(組み合わせテストClass.多角形表現list_被除外)
        ' Every excluded face was just moved back. Once these keys are removed, 除外多角形処理 moves back
        ' out only the faces whose keys remain, and the combined list and links are rebuilt for
        ' the new face order.
        For Each k In keys
            除外多角形hash.RemoveAll(Function(s) s = k)
        Next
        組み合わせテストClass.除外多角形処理()

        組み合わせテストClass.多角形情報統合.Clear()
        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.多角形表現list)
        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.Lips形表現list)
        組み合わせテストClass.面接続情報設定()

        多角形解除SetItemSource()
        GP.drawobj()
    End Sub

    Private Sub BT_表示切替_Click(sender As Object, e As RoutedEventArgs) Handles BT_表示切替.Click
        Dim rows = DG1.SelectedItems.Cast(Of 多角形Class).ToList
        If rows.Count = 0 Then Return
        undoRedoClass.addNew(4)
        For Each r In rows
            ' Each matching face is flipped on its own, so a selection of shown and hidden faces
            ' swaps their states rather than making them equal.
            For Each p In 多角形検索(r.頂点str)
                p.Is表示 = Not p.Is表示
            Next
        Next
        多角形解除SetItemSource()
        ' Rows are rebuilt before the redraw so the grid shows the new flags.
        GP.drawobj()
    End Sub

    Private Sub BT_ロック切替_Click(sender As Object, e As RoutedEventArgs) Handles BT_ロック切替.Click
        Dim rows = DG1.SelectedItems.Cast(Of 多角形Class).ToList
        If rows.Count = 0 Then Return
        undoRedoClass.addNew(4)
        For Each r In rows
            For Each p In 多角形検索(r.頂点str)
                ' Lock flags flip per face in the same way as the display toggle.
                p.IsLocked = Not p.IsLocked
            Next
        Next
        多角形解除SetItemSource()
        GP.drawobj()
    End Sub
End Class
