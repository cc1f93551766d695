' A dialog that turns the selected lines into tubes whose start and end diameters come from two
' sliders. On load, each slider's maximum is set to half the largest extent of the selected lines'
' handle points. Each slider move, or each toggle of the keep-original checkbox, runs one rebuild
' over every selected line. The rebuild steps undoRedoClass back, pushes a new entry, converts the
' lines through GP, deletes the originals when asked, and redraws.
Imports System.Windows

Public Class 線チューブ化ToolBox


    ''' <summary>
    ''' These are indices into GP.線2D_arr that are read on every rebuild, so they must stay valid
    ''' while the dialog is open.
    ''' </summary>
    Public Property 選択された線 As New Collections.Generic.List(Of Integer) '線2D_arr(i)で想定されている。 ShowDialogが確定した時点で、確定している筈なので、変数化しておけばよい

    ''' <summary>
    ''' This is a re-entrancy guard, set while one slider is synced to the other, so that the synced
    ''' slider's own ValueChanged returns early instead of running a second rebuild.
    ''' </summary>
    Public Property Disable_controls As Boolean = False

    Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    Public Sub DispMessage(ByRef s As String)
        LB_message.Content = s
    End Sub

    Public Sub Sli_disable()
        Sli_起点太さ.IsEnabled = False
        Sli_終点太さ.IsEnabled = False
    End Sub

    Private Sub Sli_起点太さ_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli_起点太さ.ValueChanged
        ' ActualHeight stays below 1 until layout, so value changes raised during
        ' InitializeComponent are ignored.
        If Sli_起点太さ.ActualHeight < 1 Then Exit Sub
        If Disable_controls = True Then Exit Sub 'スライダー値を設定しているコードが「スライダー値更新イベントを呼ぶ」

        ' With linked movement on, both ends get the same value: dragging the start to 5 sets the
        ' end to 5, and only one rebuild runs.
        If CB_同時移動.IsChecked = True Then
            Disable_controls = True
            Sli_終点太さ.Value = Sli_起点太さ.Value
            Disable_controls = False
        End If

        Sli_太さ_ValueChanged()

    End Sub


    Private Sub Sli_終点太さ_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli_終点太さ.ValueChanged
        If Sli_終点太さ.ActualHeight < 1 Then Exit Sub
        If Disable_controls = True Then Exit Sub 'スライダー値を設定しているコードが「スライダー値更新イベントを呼ぶ」

        If CB_同時移動.IsChecked = True Then
            Disable_controls = True
            Sli_起点太さ.Value = Sli_終点太さ.Value
            Disable_controls = False
        End If

        Sli_太さ_ValueChanged()
    End Sub

    Private Sub CB_元の線を残す_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_元の線を残す.Unchecked
        If CB_元の線を残す.ActualHeight < 1 Then Exit Sub
        Sli_太さ_ValueChanged()
    End Sub

    Private Sub CB_元の線を残す_Checked(sender As Object, e As RoutedEventArgs) Handles CB_元の線を残す.Checked
        ' IsChecked="True" in the markup raises Checked inside InitializeComponent, before the
        ' window is laid out.
        If CB_元の線を残す.ActualHeight < 1 Then Exit Sub
        Sli_太さ_ValueChanged()
    End Sub

    Private Sub Sli_太さ_ValueChanged()

        Dim 削除する線 As New Collections.Generic.List(Of 線2D_class)
        ' Returns before any undo step when there are no lines at all.
        If GP.線2D_arr.Count < 1 Then Exit Sub


        ' Steps back once without redrawing and pushes a fresh entry on each rebuild, so
        ' successive slider values each start from the same state.
        undoRedoClass.undo画面更新無し() '次の場所にはundoを書いておく↓

        undoRedoClass.addNew({線構築_cls.処理種別.太さを変更, 線構築_cls.処理種別.Tubeを拡大縮小, 線構築_cls.処理種別.回転}) 'ここでreal_arrayをコピー stackに積む

        Dim 結果 As Boolean

        For Each i In 選択された線
            If GP.線2D_arr(i).type1 = 線2DType1.ベジエ Then
                Try

                    結果 = GP.ベジエをチューブ状に(i, Sli_起点太さ.Value, Sli_終点太さ.Value, CB_元の線を残す.IsChecked)
                Catch ex As Exception
                    ' True means nothing was made, so the line is kept.
                    結果 = True

                End Try

            Else
                '  起点幅と終点幅は直径の意味

                結果 = GP.直線をチューブ状に(i, Sli_起点太さ.Value, Sli_終点太さ.Value, CB_元の線を残す.IsChecked)
            End If

            ' A False result with keep-original off marks the source line for deletion. Deletion
            ' waits until after the loop, because removing items mid-loop would shift the indices
            ' held in 選択された線.
            If Not CB_元の線を残す.IsChecked AndAlso Not 結果 Then
                削除する線.Add(GP.線2D_arr(i))

            End If

        Next

        If 削除する線.Count > 0 Then
            For Each j In 削除する線
                If j.IsSelected = True Then
                    GP.線2D_arr.Remove(j)
                End If
            Next
        End If

        GP.drawobj()


    End Sub


    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged

        GP.ToolBox移動制限(Me)
    End Sub

    Private Sub 線チューブ化ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim selectps As New List(Of Point3DUser)
        For Each i In GP.線2D_arr
            If i.IsSelected Then
                Dim deets_起点Index As Integer = i.起点Index
                Dim deets_終点Index As Integer = i.終点Index
                ' Lines whose end indices fall outside ハンドルポイント are skipped instead of throwing.
                If deets_起点Index < 0 Or deets_起点Index > GP.ハンドルポイント.Count - 1 Then Continue For
                If deets_終点Index < 0 Or deets_終点Index > GP.ハンドルポイント.Count - 1 Then Continue For

                selectps.Add(GP.ハンドルポイント(deets_起点Index).point_3D)
                selectps.Add(GP.ハンドルポイント(deets_終点Index).point_3D)
            End If
        Next
        '---------以下、座標系がずれない為、ハンドルグループの大きさを取得

        Dim x_min As Single = Single.MaxValue, y_min As Single = Single.MaxValue, z_min As Single = Single.MaxValue
        ' With nothing selected the extents keep their MaxValue/MinValue starts, so each
        ' difference overflows to infinity and is clamped to 1000 below.
        Dim x_max As Single = Single.MinValue, y_max As Single = Single.MinValue, z_max As Single = Single.MinValue

        For Each p As Point3DUser In selectps
            If p.x > x_max Then x_max = p.x
            If p.y > y_max Then y_max = p.y
            If p.z > z_max Then z_max = p.z

            If p.x < x_min Then x_min = p.x
            If p.y < y_min Then y_min = p.y
            If p.z < z_min Then z_min = p.z
        Next

        Dim 各軸の幅 = New List(Of Single)
        Dim 幅 As Single

        幅 = Math.Abs(x_max - x_min)
        各軸の幅.Add(If(幅 > 1000, 1000, 幅))
        幅 = Math.Abs(y_max - y_min)
        各軸の幅.Add(If(幅 > 1000, 1000, 幅))
        幅 = Math.Abs(z_max - z_min)
        各軸の幅.Add(If(幅 > 1000, 1000, 幅))

        Dim x_len As Single
        ' Each axis width is capped at 1000, and half the widest becomes the slider maximum:
        ' widths of 40, 10 and 0 give 20.
        x_len = 各軸の幅.Max / 2

        Sli_起点太さ.Maximum = x_len
        Sli_終点太さ.Maximum = x_len


    End Sub
End Class
