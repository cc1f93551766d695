Imports System.Windows

Public Class 多角形反転管理ToolBox

    ''' <summary>
    ''' Rebuilt by 多角形反転管理SetItemSource. DG1 shows these rows, and ハイライト反映 scans them.
    ''' </summary>
    Private 行list As New List(Of 表裏反転表示要素Class)
    ''' <summary>
    ''' The latest key asked for by 行表示色ハイライト. The queued ハイライト反映 reads it, so only the last request
    ''' in a burst is applied.
    ''' </summary>
    Private ハイライト要求str As String = ""
    ''' <summary>
    ''' The key currently shown as highlighted. ハイライト反映 compares it with the request to skip
    ''' redundant refreshes.
    ''' </summary>
    Private ハイライト表示str As String = ""
    ''' <summary>
    ''' True while a ハイライト反映 call is queued, so repeated requests queue only one.
    ''' </summary>
    Private Isハイライト更新待ち As Boolean

    Private Sub 多角形反転管理ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        多角形反転管理SetItemSource()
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
        ' During shutdown the close goes ahead. Otherwise it is cancelled, the window is hidden
        ' and the main window's checkbox is cleared to match.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示多角形表裏反転.IsChecked = False
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    ''' <summary>
    ''' 要素第一次(反転した多角形の頂点順)から一覧を作る。頂点strは並べ替えた検索キー(多角形の頂点strと同じ形)
    ''' </summary>
    Public Sub 多角形反転管理SetItemSource()
        Dim l As New List(Of 表裏反転表示要素Class)
        For Each s In 多角形表裏反転Class.要素第一次
            ' The kind depends on the corner count: 3 is a triangle, 2 is a Lips face and any
            ' other count is a quadrilateral.
            Dim iarr() As Integer = 多角形表裏反転Class.頂点文字列配列化(s)
            Dim 種別 As Enum多角形種別 = Enum多角形種別.四角形
            If iarr.Length = 3 Then 種別 = Enum多角形種別.三角形
            If iarr.Length = 2 Then 種別 = Enum多角形種別.Lips型
            ' Sorting comes after the kind is chosen. For example, {7,2,5} becomes 2,5,7, so faces
            ' listed from any start point give one key.
            Array.Sort(iarr)
            l.Add(New 表裏反転表示要素Class(CByte(種別), 多角形表裏反転Class.頂点配列toString(iarr), s))
        Next
        行list = l
        ハイライト表示str = ""
        DG1.ItemsSource = 行list
    End Sub

    ''' <summary>
    ''' 引数なしで解除、頂点strでその行を色付け。マウス移動毎に呼ばれるので一覧の更新は後でまとめて一度
    ''' </summary>
    Public Sub 行表示色ハイライト(Optional 頂点str As String = "")
        ハイライト要求str = 頂点str
        ' While a call is pending, later calls only overwrite the requested key.
        If Isハイライト更新待ち Then Return
        Isハイライト更新待ち = True
        Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf ハイライト反映))
    End Sub

    Private Sub ハイライト反映()
        ' Reset first so that a request arriving after this point can queue a new pass.
        Isハイライト更新待ち = False
        If ハイライト要求str = ハイライト表示str Then Return
        ハイライト表示str = ハイライト要求str
        Dim hit As 表裏反転表示要素Class = Nothing
        For Each r In 行list
            ' An empty key clears every row.
            r.Is表示ハイライト = (ハイライト表示str <> "" AndAlso r.頂点str = ハイライト表示str)
            If r.Is表示ハイライト AndAlso hit Is Nothing Then hit = r
        Next
        DG1.Items.Refresh()
        ' Only the first matching row is scrolled to.
        If hit IsNot Nothing Then DG1.ScrollIntoView(hit)
    End Sub

    ''' <summary>
    ''' 選択行の多角形をマウスが乗った面にしてMainWindow.表裏反転を呼ぶ(undoも表裏反転が積む)
    ''' </summary>
    Private Sub BT_反転_Click(sender As Object, e As RoutedEventArgs) Handles BT_反転.Click
        Dim keys = DG1.SelectedItems.Cast(Of 表裏反転表示要素Class).Select(Function(r) r.頂点str).ToList
        For Each k In keys
            ' 面IDは多角形表現listの次にLips形表現listが続く
            Dim id As Integer = 組み合わせテストClass.多角形表現list.FindIndex(Function(c) c.頂点str = k)
            If id < 0 Then
                id = 組み合わせテストClass.Lips形表現list.FindIndex(Function(c) c.頂点str = k)
                If id < 0 Then Continue For
                ' Example: with 10 polygons, a Lips face at position 2 gets ID 12.
                id += 組み合わせテストClass.多角形表現list.Count
            End If
            マウスが乗ったObj.SetID(id, マウスが乗ったObj.マウスが乗ったObj種別.面)
            GP.MainWindow.表裏反転()
            マウスが乗ったObj.init()
        Next
    End Sub
End Class
