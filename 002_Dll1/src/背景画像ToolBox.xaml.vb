Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' 登録画像をモデルの後ろに下絵として表示する(画面座標の四角形 GP.v_position_g)。表示中は画像と角のハンドルを
''' ドラッグでき、ホイールで拡大縮小する。
''' </summary>
Public Class 背景画像ToolBox

    ''' <summary>
    ''' Set only while the sli_不透明度value setter moves the slider, so that sli_不透明度_ValueChanged
    ''' returns early instead of rebuilding the texture and setting Isデーター改変.
    ''' </summary>
    Public Property Disable_slider_ValueChanged As Boolean = False

    ''' <summary>
    ''' 不透明度スライダーの表示だけを合わせる(テクスチャーの輝度は呼び出し側で変更済み)
    ''' </summary>
    Public Property sli_不透明度value As Single
        Get
            Return sli_不透明度.Value
        End Get
        Set(value As Single)
            ' The flag brackets the assignment because that assignment raises ValueChanged
            ' synchronously; without it, merely showing a texture's opacity would re-create the
            ' texture and mark the data as changed.
            Disable_slider_ValueChanged = True
            sli_不透明度.Value = value
            Disable_slider_ValueChanged = False
        End Set
    End Property

    Private Sub thisToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        背景テクスチャー番号表示()
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' During application shutdown the close is allowed; otherwise it is cancelled and the
        ' window is only hidden, and the main window's checkbox is cleared to match.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示背景画像.IsChecked = False
    End Sub

    ''' <summary>
    ''' 表示中は画像の枠とハンドルが描かれ、操作対象が背景画像になるので描き直す
    ''' </summary>
    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
        GP.drawobj()
    End Sub
    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' GP.背景テクスチャー番号の番号と画像、その不透明度を表示
    ''' </summary>
    Public Sub 背景テクスチャー番号表示()
        Dim n As Integer = GP.背景テクスチャー番号
        ' t is Nothing when the displayed list has no registration with number n; the label and
        ' image are still updated, but the slider then keeps its previous value.
        Dim t = 表示中テクスチャー(n)
        LB_背景テクスチャー番号.Content = If(n > 0, String.Format("画像 №{0}", n), "背景画像なし")
        im_背景画像.Source = テクスチャー画像(n)
        If t IsNot Nothing Then sli_不透明度value = t.Item4
    End Sub

    ''' <summary>
    ''' undo/ファイルの区分1: v_position_g を1要素4バイトで
    ''' </summary>
    Public Function toarray() As Byte()
        Dim result As New List(Of Byte)
        ' Each Single becomes 4 bytes in the platform's byte order, so k values in GP.v_position_g
        ' give 4×k bytes.
        For Each v As Single In GP.v_position_g
            result.AddRange(BitConverter.GetBytes(v))
        Next
        Return result.ToArray
    End Function
    ''' <summary>
    ''' 4バイトを Single に戻す
    ''' </summary>
    Public Function fromarray(b As Byte()) As Single
        ' Only the first 4 bytes of b are read, so b must hold at least 4 bytes.
        Return BitConverter.ToSingle(b, 0)
    End Function

    Private Sub BT_画像選択_Click(sender As Object, e As RoutedEventArgs) Handles BT_画像選択.Click
        Dim n As Integer = テクスチャー選択(1, GP.背景テクスチャー番号, Me)
        ' A result below 1, or the number already in use, changes nothing, so no undo entry is
        ' added.
        If n < 1 OrElse n = GP.背景テクスチャー番号 Then Exit Sub
        undoRedoClass.addNew(1)
        GP.背景テクスチャー番号 = n
        ' 縦横比を画像に合わせる
        GP.背景画像サイズ調整()
        背景テクスチャー番号表示()
        GP.drawobj()
    End Sub

    Private Sub BT_解除_Click(sender As Object, e As RoutedEventArgs) Handles BT_解除.Click
        ' Nothing is cleared when no background is set, so no undo entry is recorded for it.
        If GP.背景テクスチャー番号 = 0 Then Exit Sub
        undoRedoClass.addNew(1)
        GP.背景テクスチャー番号 = 0
        背景テクスチャー番号表示()
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 不透明度はテクスチャー登録の Item4 (輝度: アルファ = 輝度×255)。表示中の登録(カバーか元)を置き換えて
    ''' テクスチャーを作り直す。テクスチャー選択ToolBoxのスライダーと同じ処理
    ''' </summary>
    Private Sub sli_不透明度_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_不透明度.ValueChanged
        ' Changes made before the slider has been laid out are ignored, for example the initial
        ' value that is applied while the window is being built.
        If sli_不透明度.ActualHeight < 1 Then Exit Sub
        If Disable_slider_ValueChanged Then Exit Sub
        Dim n As Integer = GP.背景テクスチャー番号
        Dim list = 表示中テクスチャーlist(n)
        ' The search uses the same list that the display uses, so the cover entry is replaced when
        ' it is shown, and the base entry otherwise.
        Dim i As Integer = list.FindIndex(Function(c) c.Item1 = n)
        If i < 0 Then Exit Sub
        Dim t = list(i)
        Dim A1 As Single = sli_不透明度.Value
        ' Tuples are immutable, so a new tuple is stored with only Item4 replaced.
        list(i) = Tuple.Create(t.Item1, t.Item2, t.Item3, A1)
        テクスチャー貼り付けClass.setupTexture(t.Item1, t.Item2, t.Item3, A1)
        アプリ保存情報.Isデーター改変 = True
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 番号nの表示に使う登録のリスト: カバーがあり非表示でなければ登録テクスチャー_カバー、それ以外は登録テクスチャー
    ''' </summary>
    Friend Shared Function 表示中テクスチャーlist(n As Integer) As List(Of Tuple(Of Integer, String, Boolean, Single))
        ' The cover list is used only when it has an entry for n and n is not in the hidden set.
        If 登録テクスチャー_カバー.Exists(Function(c) c.Item1 = n) AndAlso Not 登録テクスチャー_カバー非表示要素.Contains(n) Then
            Return 登録テクスチャー_カバー
        End If
        Return 登録テクスチャー
    End Function
    Friend Shared Function 表示中テクスチャー(n As Integer) As Tuple(Of Integer, String, Boolean, Single)
        Return 表示中テクスチャーlist(n).Find(Function(c) c.Item1 = n)
    End Function
    ''' <summary>
    ''' 番号nの画像(無ければNothing)
    ''' </summary>
    Friend Shared Function テクスチャー画像(n As Integer) As BitmapImage
        Dim t = 表示中テクスチャー(n)
        ' Without a registration the result is Nothing, which clears im_背景画像.
        If t Is Nothing Then Return Nothing
        Return getキャッシュ画像(t.Item2)
    End Function

    ''' <summary>
    ''' テクスチャー選択ToolBoxを開いて選ばれた番号を返す(選ばなければ現在番号のまま)。画像の追加・変更・削除も
    ''' できるので、閉じた後に各表示を更新する
    ''' </summary>
    Friend Shared Function テクスチャー選択(mode As Integer, 現在番号 As Integer, owner As Window) As Integer
        テクスチャー選択TB = New テクスチャー選択ToolBox(mode)
        With テクスチャー選択TB
            .Owner = owner
            .選択された番号 = 現在番号
            .Top = 設定０.テクスチャー選択TBサイズ記憶.top
            .Left = 設定０.テクスチャー選択TBサイズ記憶.left
            .Width = 設定０.テクスチャー選択TBサイズ記憶.width
            .Height = 設定０.テクスチャー選択TBサイズ記憶.height
            .表示サイズスライダー設定(設定０.テクスチャー選択TBサイズ記憶.attrib1)
            ' ShowDialog blocks until the toolbox closes, so the size and selection below are read
            ' afterward.
            .ShowDialog()
            設定０.テクスチャー選択TBサイズ記憶 = New Windowサイズ記憶(.Left, .Top, .Width, .Height, .get_pvsizeValue())
            現在番号 = .選択された番号
        End With
        テクスチャー選択TB = Nothing
        多角形塗りつぶし状態表示()
        顔投影TB.im_tex更新()
        背景画像TB.背景テクスチャー番号表示()
        ' .選択された番号 was preset to 現在番号, so the number comes back unchanged when nothing is chosen.
        Return 現在番号
    End Function

End Class
