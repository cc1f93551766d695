Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' 顔画像(登録テクスチャー 顔画像texNum)をモデルに正面(+X)から投影する。投影先は全多角形、テクスチャー 対象背景texNum
''' の多角形、単色 対象背景色 の多角形。範囲は横(-z)が 顔画像サイズL～R、縦(y)が B～T。描画が毎回読む
''' </summary>
Public Class 顔投影ToolBox

    ''' <summary>
    ''' 対象背景色 is replaced by a new brush on every change rather than edited in place; toarray stores
    ''' it as four ARGB bytes.
    ''' </summary>
    Public Property 対象背景色 As SolidColorBrush = Brushes.Gray
    Public Property 対象背景texNum As Integer = 1
    Public Property 顔画像texNum As Integer = 1
    ''' <summary>
    ''' The defaults give a 10-unit square centred on the origin. Nothing here keeps L below R or B
    ''' below T, so a reversed range can be saved and restored.
    ''' </summary>
    Public Property 顔画像サイズL As Single = -5
    Public Property 顔画像サイズR As Single = 5
    Public Property 顔画像サイズB As Single = -5
    Public Property 顔画像サイズT As Single = 5

    ''' <summary>
    ''' While this is True, コントロール更新 can set slider ranges and values without sli_ValueChanged
    ''' adding undo entries or redrawing.
    ''' </summary>
    Public Property Disable_slider_ValueChanged As Boolean = False
    ''' <summary>
    ''' スライダーに乗ってから最初の変更でだけundo登録する(1回のドラッグを1回で戻す)
    ''' </summary>
    Private Property undo登録済み As Boolean = False

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Outside shutdown, the close is cancelled and the window is only hidden. The main
        ' window's checkbox is cleared so it matches and the same instance can be shown again.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示顔投影.IsChecked = False
    End Sub

    Public Sub SetVisible()
        コントロール更新()
        Me.Visibility = Visibility.Visible
    End Sub
    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' 新規モデル用に投影を全て切る
    ''' </summary>
    Public Sub Reset_CB()
        CB_Is単色有効.IsChecked = False
        CB_Is背景Tex有効.IsChecked = False
        CB_Is全多角形.IsChecked = False
    End Sub

    ''' <summary>
    ''' テクスチャーの変更後に画像表示を更新
    ''' </summary>
    Public Sub im_tex更新()
        im_顔画像.Source = 背景画像ToolBox.テクスチャー画像(顔画像texNum)
        im_対象背景.Source = 背景画像ToolBox.テクスチャー画像(対象背景texNum)
    End Sub

    ''' <summary>
    ''' undo/ファイルの区分6(80バイト): 0 顔画像texNum, 4 対象背景texNum, 8/12/16/20 サイズL/R/B/T,
    ''' 24 単色有効, 25 背景Tex有効, 26 全多角形, 28-31 対象背景色ARGB, 残りは0
    ''' </summary>
    Public Function toarray() As Byte()
        ' Bytes that are not written (27 and 32-79) stay zero from array creation. The numbers use
        ' the machine's byte order from BitConverter.
        Dim b(79) As Byte
        BitConverter.GetBytes(顔画像texNum).CopyTo(b, 0)
        BitConverter.GetBytes(対象背景texNum).CopyTo(b, 4)
        BitConverter.GetBytes(顔画像サイズL).CopyTo(b, 8)
        BitConverter.GetBytes(顔画像サイズR).CopyTo(b, 12)
        BitConverter.GetBytes(顔画像サイズB).CopyTo(b, 16)
        BitConverter.GetBytes(顔画像サイズT).CopyTo(b, 20)
        ' IsChecked is nullable, so an indeterminate box is saved as 0.
        b(24) = If(CB_Is単色有効.IsChecked.GetValueOrDefault, 1, 0)
        b(25) = If(CB_Is背景Tex有効.IsChecked.GetValueOrDefault, 1, 0)
        b(26) = If(CB_Is全多角形.IsChecked.GetValueOrDefault, 1, 0)
        b(28) = 対象背景色.Color.A
        b(29) = 対象背景色.Color.R
        b(30) = 対象背景色.Color.G
        b(31) = 対象背景色.Color.B
        Return b
    End Function
    Public Sub fromarray(b As Byte())
        顔画像texNum = BitConverter.ToInt32(b, 0)
        対象背景texNum = BitConverter.ToInt32(b, 4)
        顔画像サイズL = BitConverter.ToSingle(b, 8)
        顔画像サイズR = BitConverter.ToSingle(b, 12)
        顔画像サイズB = BitConverter.ToSingle(b, 16)
        顔画像サイズT = BitConverter.ToSingle(b, 20)
        ' Any byte other than 1 reads as unchecked. Setting IsChecked in code does not raise
        ' Click, so restoring adds no undo entry.
        CB_Is単色有効.IsChecked = (b(24) = 1)
        CB_Is背景Tex有効.IsChecked = (b(25) = 1)
        CB_Is全多角形.IsChecked = (b(26) = 1)
        対象背景色 = New SolidColorBrush(Color.FromArgb(b(28), b(29), b(30), b(31)))
        コントロール更新()
    End Sub

    ''' <summary>
    ''' 値をコントロールへ。スライダーの範囲はモデルの y,z の広がり(と現在値)に合わせる
    ''' </summary>
    Private Sub コントロール更新()
        ' Starting at 1 keeps the range at least ±1.5 even with no handle points.
        Dim m As Single = 1
        For Each hp In GP.ハンドルポイント
            m = Math.Max(m, Math.Max(Math.Abs(hp.point_3D.y), Math.Abs(hp.point_3D.z)))
        Next
        ' Example: the largest |y| or |z| is 4, giving 6, but 顔画像サイズT is 8, so m = 8. Including
        ' the current values stops WPF from clamping them when Value is set, which would otherwise
        ' silently change the saved sizes.
        m = {m * 1.5F, Math.Abs(顔画像サイズL), Math.Abs(顔画像サイズR), Math.Abs(顔画像サイズB), Math.Abs(顔画像サイズT)}.Max
        Disable_slider_ValueChanged = True
        For Each s In {sli_L, sli_R, sli_B, sli_T}
            s.Minimum = -m
            s.Maximum = m
        Next
        sli_L.Value = 顔画像サイズL
        sli_R.Value = 顔画像サイズR
        sli_B.Value = 顔画像サイズB
        sli_T.Value = 顔画像サイズT
        Disable_slider_ValueChanged = False
        BO_対象背景色.Background = 対象背景色
        BO_対象背景色.ToolTip = get色名16進数(対象背景色)
        im_tex更新()
    End Sub

    ''' <summary>
    ''' クリックで切り替わった後に来るので、一旦戻してundo登録してから反映する
    ''' </summary>
    Private Sub CB_Click(sender As Object, e As RoutedEventArgs) Handles CB_Is単色有効.Click, CB_Is背景Tex有効.Click, CB_Is全多角形.Click
        ' When Click arrives the box has already toggled. Putting the old value back briefly means
        ' the undo entry is taken while the box shows its state before the click.
        Dim cb = CType(sender, Controls.CheckBox)
        Dim v = cb.IsChecked
        cb.IsChecked = Not v
        undoRedoClass.addNew(6)
        cb.IsChecked = v
        GP.drawobj()
    End Sub

    Private Sub BT_顔画像選択_Click(sender As Object, e As RoutedEventArgs) Handles BT_顔画像選択.Click
        Dim n As Integer = 背景画像ToolBox.テクスチャー選択(0, 顔画像texNum, Me)
        ' A result below 1 is ignored, as is choosing the same texture, so no empty undo step is
        ' recorded.
        If n < 1 OrElse n = 顔画像texNum Then Exit Sub
        undoRedoClass.addNew(6)
        顔画像texNum = n
        im_tex更新()
        GP.drawobj()
    End Sub

    Private Sub BT_対象背景選択_Click(sender As Object, e As RoutedEventArgs) Handles BT_対象背景選択.Click
        Dim n As Integer = 背景画像ToolBox.テクスチャー選択(0, 対象背景texNum, Me)
        If n < 1 OrElse n = 対象背景texNum Then Exit Sub
        undoRedoClass.addNew(6)
        対象背景texNum = n
        im_tex更新()
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' 色の選択は塗りつぶしの単色から始める(その色で塗った多角形に投影するため)
    ''' </summary>
    Private Sub BO_対象背景色_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BO_対象背景色.MouseLeftButtonUp
        Dim dialog = New Forms.ColorDialog()
        Dim c0 = GP.多角形単色.Color
        dialog.Color = System.Drawing.Color.FromArgb(c0.A, c0.R, c0.G, c0.B)
        ' Cancelling the dialog changes nothing and records no undo.
        If dialog.ShowDialog() <> Forms.DialogResult.OK Then Exit Sub
        undoRedoClass.addNew(6)
        対象背景色 = New SolidColorBrush(Color.FromArgb(dialog.Color.A, dialog.Color.R, dialog.Color.G, dialog.Color.B))
        BO_対象背景色.Background = 対象背景色
        BO_対象背景色.ToolTip = get色名16進数(対象背景色)
        GP.drawobj()
    End Sub

    Private Sub sli_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles sli_L.MouseEnter, sli_R.MouseEnter, sli_B.MouseEnter, sli_T.MouseEnter
        ' Entering a slider re-arms undo recording for the drag that follows.
        undo登録済み = False
    End Sub

    Private Sub sli_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_L.ValueChanged, sli_R.ValueChanged, sli_B.ValueChanged, sli_T.ValueChanged
        ' Events from a slider with no rendered height are ignored, for example before the first
        ' layout.
        If CType(sender, Slider).ActualHeight < 1 Then Exit Sub
        If Disable_slider_ValueChanged Then Exit Sub
        ' Only the first change after entering records undo, so a drag of many steps is undone in
        ' one step.
        If Not undo登録済み Then undoRedoClass.addNew(6) : undo登録済み = True
        顔画像サイズL = sli_L.Value
        顔画像サイズR = sli_R.Value
        顔画像サイズB = sli_B.Value
        顔画像サイズT = sli_T.Value
        GP.drawobj()
    End Sub

End Class
