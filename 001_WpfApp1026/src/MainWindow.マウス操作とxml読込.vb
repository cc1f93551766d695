' Handles mouse input on the OpenGL host control and loads saved XML scenes into the editor. The
' mouse handlers read the hovered object kept in マウスが乗ったObj and the drag flags recorded at press
' time. Pixel deltas are turned into view-plane movement through 視平面移動量, which moves handle
' points, circular handle points, block selections or the light source; the background image and
' the zoom are driven straight from mouse coordinates. One slider pushes the last clicked point
' along a chosen direction: MouseEnter draws guide lines and arms an undo record, ValueChanged
' moves the point, and MouseLeave resets everything. Another slider rolls the camera about its
' view axis. Loading either replaces the scene, remapping saved indices to those returned by point
' adds, or merges the file as a pasted block selection.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports Dll_1
Imports OpenTK
Imports OpenTK.Graphics.OpenGL

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Re-entrancy guard for glHost_MouseMove. It is set at entry and cleared in Finally, so a move
    ''' event that arrives while one is still being handled is dropped.
    ''' </summary>
    Private _glHost_MouseMove_Busy As Boolean
    ''' <summary>
    ''' Zoom step last applied during a Z-key drag. Only the difference from it is applied on each
    ''' move; glHost_MouseDoubleClick resets it to 0.
    ''' </summary>
    Private _マウス移動ズーム値前 As Single

    Private Property glHost_MouseMove_Busy As Boolean
        Get
            Return _glHost_MouseMove_Busy
        End Get
        Set(value As Boolean)
            _glHost_MouseMove_Busy = value
        End Set
    End Property
    Private Property マウス移動ズーム値前 As Single
        Get
            Return _マウス移動ズーム値前
        End Get
        Set(value As Single)
            _マウス移動ズーム値前 = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the last clicked point by (value - previous value) / 4 times an unnormalized
    ''' direction. For example, with the light 8 units away, a slider change from 0 to 1 moves the
    ''' point 2 units toward the light. Because the direction is recomputed from the moved point on
    ''' each event, every step covers that fraction of the remaining distance.
    ''' </summary>
    Private Sub sli_点前後_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_点前後.ValueChanged
        If Disable_slider_ValueChanged Then Return
        Dim 方向v As New Vector3
        Dim 点idx = GP.最後にクリックされた点
        ' An index of -1 means no point is clicked (the XML load sets it so); an out-of-range
        ' index also does nothing.
        If 点idx < 0 Or 点idx > GP.ハンドルポイント.Count - 1 Then Return
        Dim 基点 = GP.ハンドルポイント(GP.最後にクリックされた点).point_3D

        If RB_sli方向光源.IsChecked Then
            方向v = New Vector3(GP.光源位置.x - 基点.x, GP.光源位置.y - 基点.y, GP.光源位置.z - 基点.z)
        ElseIf RB_sli方向中心.IsChecked Then
            ' While any line is block-selected, the centre direction aims at the selection
            ' centroid instead of the look-at point.
            If GP.線2D_arr.FindIndex(Function(c) c.IsBLKSelect) > -1 Then
                方向v = New Vector3(GP.ブロック選択重心.x - 基点.x, GP.ブロック選択重心.y - 基点.y, GP.ブロック選択重心.z - 基点.z)
            Else
                方向v = New Vector3(GP.注視点.x - 基点.x, GP.注視点.y - 基点.y, GP.注視点.z - 基点.z)
            End If
        ElseIf RB_sli方向注視点.IsChecked Then
            ' In orthographic view the direction is the camera's view direction, the same for
            ' every point. In perspective it is the ray from the camera through the point.
            If CB_IsOrtho.IsChecked Then
                方向v = New Vector3(GP.注視点.x - GP.カメラ位置.x, GP.注視点.y - GP.カメラ位置.y, GP.注視点.z - GP.カメラ位置.z)
            Else
                方向v = New Vector3(基点.x - GP.カメラ位置.x, 基点.y - GP.カメラ位置.y, 基点.z - GP.カメラ位置.z)
            End If
        Else
            ' With no direction radio button checked, the slider moves nothing.
            Return
        End If

        ' State 1 is set by MouseEnter. The first real change records one undo entry and switches
        ' to 2, so a whole slider drag undoes as one step.
        If sli_点前後状態 = 1 Then undoRedoClass.addNew({0}) : sli_点前後状態 = 2
        方向v = CSng((sli_点前後.Value - sli_点前後valueOLD) / 4) * 方向v

        ' Only the moved point stays highlighted; the earlier highlight is cleared.
        Dim np = New Point3DUser(基点.x + 方向v.X, 基点.y + 方向v.Y, 基点.z + 方向v.Z)
        GP.ハンドルポイント(点idx).point_3D = np
        GP.点ハイライト表示集合.Clear()
        GP.点ハイライト表示集合.Add(Tuple.Create(np, 0))
        ' Kept so the next event applies only the new change.
        sli_点前後valueOLD = CSng(sli_点前後.Value)
        GP.drawobj()
    End Sub
    ''' <summary>
    ''' On hover, highlights the point and builds two guide segments. Each runs from the reference
    ''' coordinate to the base point plus or minus 4 times the direction.
    ''' </summary>
    Private Sub sli_点前後_MouseEnter(sender As Object, e As MouseEventArgs) Handles sli_点前後.MouseEnter
        Dim 点idx = GP.最後にクリックされた点
        Dim Nextv As New Vector3
        If 点idx < 0 Or 点idx > GP.ハンドルポイント.Count - 1 Then Return
        Dim 基点 = GP.ハンドルポイント(点idx).point_3D
        GP.点ハイライト表示集合.Add(Tuple.Create(基点, 0))
        GP.直線描画用端点座標.Clear()
        Dim 基準座標 As Point3DUser
        If RB_sli方向光源.IsChecked Then
            基準座標 = GP.光源位置
            Nextv = New Vector3(GP.光源位置.x - 基点.x, GP.光源位置.y - 基点.y, GP.光源位置.z - 基点.z)
        ElseIf RB_sli方向中心.IsChecked Then
            If GP.線2D_arr.FindIndex(Function(c) c.IsBLKSelect) > -1 Then
                基準座標 = GP.ブロック選択重心
                ' This vector runs from the reference toward the point, the opposite sign of
                ' ValueChanged. The guide draws both sides, so the sign does not change what is
                ' shown.
                Nextv = New Vector3(基点.x - GP.ブロック選択重心.x, 基点.y - GP.ブロック選択重心.y, 基点.z - GP.ブロック選択重心.z)
            Else
                基準座標 = GP.注視点
                Nextv = New Vector3(基点.x - GP.注視点.x, 基点.y - GP.注視点.y, 基点.z - GP.注視点.z)
            End If
        ElseIf RB_sli方向注視点.IsChecked Then
            If CB_IsOrtho.IsChecked Then
                Nextv = New Vector3(GP.注視点.x - GP.カメラ位置.x, GP.注視点.y - GP.カメラ位置.y, GP.注視点.z - GP.カメラ位置.z)
            Else
                Nextv = New Vector3(基点.x - GP.カメラ位置.x, 基点.y - GP.カメラ位置.y, 基点.z - GP.カメラ位置.z)
            End If
            ' Only the camera case is normalized, so its reference lies one unit along the view
            ' ray and the guides reach 4 units each way. In the other cases the guides reach 4
            ' times the distance to the reference.
            Nextv.NormalizeFast()
            基準座標 = New Point3DUser(Nextv.X + 基点.x, Nextv.Y + 基点.y, Nextv.Z + 基点.z)
        Else
            Return
        End If
        ' Arms the single undo record made by the first ValueChanged.
        sli_点前後状態 = 1
        Nextv *= 4
        ' Endpoints are consumed in pairs: reference to base+4v, then reference to base-4v.
        GP.直線描画用端点座標.Add(基準座標)
        GP.直線描画用端点座標.Add(New Point3DUser(基点.x + Nextv.X, 基点.y + Nextv.Y, 基点.z + Nextv.Z))
        GP.直線描画用端点座標.Add(基準座標)
        GP.直線描画用端点座標.Add(New Point3DUser(基点.x - Nextv.X, 基点.y - Nextv.Y, 基点.z - Nextv.Z))
        GP.drawobj()

    End Sub
    ''' <summary>
    ''' Sets the slider back to 0 with ValueChanged suppressed, so the reset does not move the
    ''' point, then clears the guides, the highlight and the step state. Nothing is reset when no
    ''' point is clicked.
    ''' </summary>
    Private Sub sli_点前後_MouseLeave(sender As Object, e As MouseEventArgs) Handles sli_点前後.MouseLeave
        If GP.最後にクリックされた点 < 0 Then Return
        Disable_slider_ValueChanged = True
        sli_点前後.Value = 0
        Disable_slider_ValueChanged = False
        GP.直線描画用端点座標.Clear()
        GP.点ハイライト表示集合.Clear()
        sli_点前後valueOLD = 0
        sli_点前後状態 = 0
        GP.drawobj()
    End Sub


    ''' <summary>
    ''' Applies only the change from the angle stored in GP.MainW_slider_揺さぶり回転v; for example,
    ''' moving from 10 to 25 rolls by 15. The new angle is stored after the view is rebuilt.
    ''' </summary>
    Private Sub slider_揺さぶり回転_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_揺さぶり回転.ValueChanged
        If Disable_slider_ValueChanged Then Return
        If GP.MainW_Disable_slider_ValueChanged Then Return
        Dim New角 = CSng(slider_揺さぶり回転.Value)
        slider_揺さぶり回転2(New角 - GP.MainW_slider_揺さぶり回転v)

        GP.視点移動()
        GP.drawobj()
        GP.MainW_slider_揺さぶり回転v = New角

    End Sub

    ''' <summary>
    ''' Rotates the up and horizontal vectors by -angle about the normalized look-at-to-camera axis
    ''' and renormalizes both. This rolls the view while the camera position and look-at point stay
    ''' put.
    ''' </summary>
    Private Sub slider_揺さぶり回転2(角度 As Single)
        Dim 軸方向_作業中 = New Point3DUser(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        軸方向_作業中 = 軸方向_作業中.normalizeFast
        Dim 任意の方向の軸で回転後の座標 = GP.任意方向の軸で回転(GP.垂直方向ベクトル, 軸方向_作業中, -角度)
        GP.垂直方向ベクトル = New Point3DUser(任意の方向の軸で回転後の座標.x, 任意の方向の軸で回転後の座標.y, 任意の方向の軸で回転後の座標.z).normalizeFast
        任意の方向の軸で回転後の座標 = GP.任意方向の軸で回転(GP.水平方向ベクトル, 軸方向_作業中, -角度)
        GP.水平方向ベクトル = New Point3DUser(任意の方向の軸で回転後の座標.x, 任意の方向の軸で回転後の座標.y, 任意の方向の軸で回転後の座標.z).normalizeFast

    End Sub

    Private Sub glHost_MouseDown(sender As Object, e As Forms.MouseEventArgs)

        ' Middle press starts a pan. The pan and mouse position saved here are the origin
        ' glHost_MouseMove measures from.
        If e.Button = Forms.MouseButtons.Middle Then mouse中ボタン_isDrag = True : Drag開始時pan = GP.pan : Drag開始時mouse座標 = e.Location : Return
        If e.Button = Forms.MouseButtons.Left Then
            glc_MouseLeftButtonDown(sender, e)
            Dim collect = ListBox_Custom.GetWindowsFormsHostCollection
            ' While custom list-box hosts are open, a left click only closes them and clears the
            ' hover state and the dashed lines.
            If collect.Count > 0 Then
                マウスが乗ったObj.init() '未処理項目を残したままにしない。
                GP.破線描画用線座標.Clear()
                ListBox_Custom.delete()
                Return
            End If
            ' In the two line-adding modes the line starts at GP.追加線起点HP. It ends at the hovered
            ' handle point if there is one, otherwise at a new point placed at GP.追従ポイント.
            If GP.操作モード = 操作モードType.ベジエ曲線追加 Or GP.操作モード = 操作モードType.直線追加 Then
                If マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then
                    Dim idx = マウスが乗ったObj.ID
                    undoRedoClass.addNew({0, 2, 4})
                    If GP.操作モード = 操作モードType.ベジエ曲線追加 Then
                        ' In mode 2 a midpoint handle is added as the Bezier control point. Its index is
                        ' the one the add returns, which is an existing point's when one already sits there.
                        Dim 中間点3D = GP.get中間点3D(GP.ハンドルポイント(GP.追加線起点HP).point_3D, GP.ハンドルポイント(idx).point_3D)
                        Dim 中間点HP = New ハンドルポイントclass(中間点3D, 0)
                        Dim 制御点idx = GP.ハンドルポイント_add(中間点HP)
                        Dim New線2D = New 線2D_class(GP.追加線起点HP, 制御点idx, idx, 線2DType1.ベジエ, 線2DType2.通常)
                        GP.線2D_arr_Add(New線2D)
                    Else
                        ' Straight lines pass 0 as the control index.
                        Dim New線2D = New 線2D_class(GP.追加線起点HP, 0, idx, 線2DType1.直線, 線2DType2.通常)
                        GP.線2D_arr_Add(New線2D)
                    End If
                    組み合わせテストClass.三角形四角形抽出(1)

                Else
                    undoRedoClass.addNew({0, 2})
                    ' The new endpoint is added before any midpoint. Both indices are the ones the
                    ' adds return, which are an existing point's when one already sits there.
                    Dim NewHP = New ハンドルポイントclass(GP.追従ポイント, 0)
                    Dim idx = GP.ハンドルポイント_add(NewHP)
                    If GP.操作モード = 操作モードType.ベジエ曲線追加 Then
                        Dim 中間点3D = GP.get中間点3D(GP.ハンドルポイント(GP.追加線起点HP).point_3D, GP.ハンドルポイント(idx).point_3D)
                        Dim 中間点HP = New ハンドルポイントclass(中間点3D, 0)
                        Dim 制御点idx = GP.ハンドルポイント_add(中間点HP)
                        Dim New線2D = New 線2D_class(GP.追加線起点HP, 制御点idx, idx, 線2DType1.ベジエ, 線2DType2.通常)
                        GP.線2D_arr_Add(New線2D)
                    Else
                        Dim New線2D = New 線2D_class(GP.追加線起点HP, 0, idx, 線2DType1.直線, 線2DType2.通常)
                        GP.線2D_arr_Add(New線2D)
                    End If
                End If
                ' Each click adds one line, then the mode returns to normal.
                GP.操作モード = 操作モードType.ノーマル
            End If
            GP.drawobj()
            ' Refreshes the polygon-release list only if that window exists.
            If GP.多角形解除TB IsNot Nothing Then GP.多角形解除TB.多角形解除SetItemSource()
            Return
        End If

        If e.Button = Forms.MouseButtons.Right Then
            ' The click location is stored before dispatching on the hovered object's kind, or to
            ' the background handler when nothing is hovered.
            GP.マウスポイント0 = e.Location
            If マウスが乗ったObj.IsValid Then
                If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then
                    GP.右クリック処理1_ハンドルポイント()
                ElseIf マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.線 Then
                    GP.右クリック処理2_線()
                ElseIf マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
                    GP.右クリック処理3_面()
                End If
            Else
                GP.右クリック処理4_キャンバス背景()
            End If


            Return
        End If

    End Sub
    Private Sub glHost_MouseUp(sender As Object, e As Forms.MouseEventArgs)
        ' The space-pan flag is cleared only if space is no longer held, so holding space keeps
        ' pan mode for the next drag.
        If Not Keyboard.IsKeyDown(Key.Space) Then
            IsSpaceKeyPushed = False
        End If
        If e.Button = Forms.MouseButtons.Left Then
            glc_MouseLeftButtonUp(sender, e)
            右クリックタイマー.timerStop()

            ' Left release ends Z-key zoom and eyedropper mode and restores the default cursor.
            GP.IsZoomKeyPushed = False
            GP.IsSpuitMode = False
            GP.glc.Cursor = Forms.Cursors.Default
            Return
        End If

        If e.Button = Forms.MouseButtons.Middle Then mouse中ボタン_isDrag = False : Return

    End Sub
    ''' <summary>
    ''' ボタン無し: マウス位置を記憶し、マウスが乗ったObjをピックして再描画(強調表示・追加線の追従線)。
    ''' ドラッグ中: 押下時(glc_MouseLeftButtonDown / glHost_MouseDown)に記録した状態に従い、
    ''' パン・Zキー拡大・範囲選択・点・背景画像・円形HP・ブロック・光源を動かす。
    ''' </summary>
    Private Sub glHost_MouseMove(sender As Object, e As Forms.MouseEventArgs)
        If glHost_MouseMove_Busy Then Return
        glHost_MouseMove_Busy = True
        Try
            ' Hover: records the position, picks the object under the mouse and redraws.
            If e.Button = Forms.MouseButtons.None Then
                GP.マウスポイント_前 = e.Location
                drawobj_pre(e.Location)
                '円形HPに乗ったら、その点を最後にポイントした点にして連動する点を影響線で示す
                If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.円形ハンドルポイント AndAlso
                   マウスが乗ったObj.ID <> 円形ハンドルポイント管理.最後にポイントした点 Then
                    円形ハンドルポイント管理.最後にポイントした点 = マウスが乗ったObj.ID
                    円形ハンドルポイント管理.円形HPTB_影響線init(マウスが乗ったObj.ID)
                    円形ハンドルポイント管理.影響線表示2(マウスが乗ったObj.ID)
                End If
                GP.drawobj()
                'スポイト中はマウスの下の色を単色にする
                If GP.IsSpuitMode Then piccolor()
                Return
            End If
            If Not (mouse_isDrag OrElse mouse中ボタン_isDrag) Then Return

            ' Deltas are measured from the press position. Drag branches restore press-time
            ' positions and apply the full delta, so nothing accumulates across events.
            Dim dx As Integer = e.X - Drag開始時mouse座標.X
            Dim dy As Integer = e.Y - Drag開始時mouse座標.Y
            '数ピクセル動いたら長押し(右クリック扱い)をやめる
            If mouse_isDrag AndAlso Math.Abs(dx) + Math.Abs(dy) > 3 Then 右クリックタイマー.timerStop()
            'マウス位置の正規化デバイス座標
            Dim v As New Windows.Point(2 * e.X / GP.Mat4_Viewport(2) - 1, -2 * e.Y / GP.Mat4_Viewport(3) + 1)
            Dim 種別 = マウスが乗ったObj.選択要素種別
            Dim 有効 = マウスが乗ったObj.IsValid

            If mouse中ボタン_isDrag OrElse IsSpaceKeyPushed Then
                'パン(getPan座標の単位、Yは上向き)
                Dim a = GP.getPan座標(New Windows.Point(e.X, e.Y))
                Dim b = GP.getPan座標(New Windows.Point(Drag開始時mouse座標.X, Drag開始時mouse座標.Y))
                ' The Y difference is subtracted because screen Y grows downward while pan Y
                ' points up.
                GP.pan = New Windows.Point(Drag開始時pan.X + a.X - b.X, Drag開始時pan.Y - (a.Y - b.Y))
                GP.drawobj()
            ElseIf GP.IsZoomKeyPushed Then
                'Zキー: 上下ドラッグで拡大縮小(20ピクセルでホイール1段分、上へで拡大)
                Dim ズーム値 As Single = CSng(dy / 20)
                Dim 差 As Single = ズーム値 - マウス移動ズーム値前
                ' A blocked step leaves the previous value unchanged, so the next allowed step is
                ' measured from the last applied one.
                If (差 > 0 AndAlso GP.カメラ距離() > 10000) OrElse (差 < 0 AndAlso GP.カメラ距離() < 0.5) Then Return
                GP.表示倍率 *= CSng(GP.const接近倍率変化度 ^ 差)
                マウス移動ズーム値前 = ズーム値
                GP.カーソル基準ズーム()
                GP.表示倍率反映()
            ElseIf BT_Del選択.Opacity < 0.5 Then
                '削除選択モード: 押下点と現在点の範囲を破線で示す(離した時に線の選択メニュー)
                GP.Is選択範囲選択中 = True
                GP.破線描画用線座標.Clear()
                GP.破線描画用線座標.Add(ドラッグ開始点)
                GP.破線描画用線座標.Add(v)
                GP.drawobj()
            ElseIf 有効 AndAlso 種別 = マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then
                '押下時の位置から視平面内で動かす
                Dim id = マウスが乗ったObj.ID
                ' The clone holds press-time positions. Restoring first makes the move relative to
                ' the press, not to the last event.
                Dim 元 = GP.ハンドルポイントclone(id).point_3D
                Dim u = 視平面移動量(元, dx, dy)
                GP.ハンドルポイント(id).point_3D = 元
                GP.ハンドルポイント移動(CSng(u.X), CSng(u.Y), id, True)
            ElseIf 有効 AndAlso (種別 = マウスが乗ったObj.マウスが乗ったObj種別.背景画像 OrElse 種別 = マウスが乗ったObj.マウスが乗ったObj種別.背景画像ハンドルポイント) Then
                '背景画像は4隅ごと、ハンドルは辺のビット(上8 下4 左2 右1)の座標だけ動かす
                Dim s = GP.v_position_g_ドラッグ開始時
                Dim 辺 As Integer = マウスが乗ったObj.ID
                Dim 移動x = v.X - ドラッグ開始点.X, 移動y = v.Y - ドラッグ開始点.Y
                ' Whole-image drag sets all four bits. The offset removes the grab offset and
                ' s(2), s(7), so those two coordinates follow the mouse while keeping the grab
                ' offset.
                If 種別 = マウスが乗ったObj.マウスが乗ったObj種別.背景画像 Then
                    辺 = 15
                    移動x = v.X - 画像ドラッグ開始点左下より.X - s(2)
                    移動y = v.Y - 画像ドラッグ開始点左下より.Y - s(7)
                End If
                ' For example, edge 10 (8+2) matches i=1, 2, 3 and 4, so p0.y, p1.x, p1.y and p2.x
                ' move while p0.x, p2.y, p3.x and p3.y stay.
                Dim 辺bit = {1, 8, 2, 8, 2, 4, 1, 4} 'p0.x p0.y p1.x p1.y p2.x p2.y p3.x p3.y
                For i = 0 To 7
                    GP.v_position_g(i) = CSng(s(i) + If((辺 And 辺bit(i)) > 0, If(i Mod 2 = 0, 移動x, 移動y), 0))
                Next
                ' Size is adjusted only after edge-handle drags, not after whole-image moves.
                If 辺 <> 15 Then GP.背景画像サイズ調整()
                GP.drawobj()
            ElseIf 有効 AndAlso 種別 = マウスが乗ったObj.マウスが乗ったObj種別.円形ハンドルポイント Then
                ' Uses the point set on hover, not the ID picked now; -1 means none.
                Dim n = 円形ハンドルポイント管理.最後にポイントした点
                If n > -1 Then
                    Dim 開始点 As Point3DUser = 円形ハンドルポイント管理.円形HP_ドラッグ開始点
                    Dim u = 視平面移動量(開始点, dx, dy)
                    円形ハンドルポイント管理.円形ハンドルポイント情報List(n).point3D = 開始点
                    Dim 新 = 円形ハンドルポイント管理.円形ハンドルポイント移動(CSng(u.X), CSng(u.Y), n, True)
                    円形ハンドルポイント管理.HP移動(開始点, 新)
                    円形ハンドルポイント管理.影響線表示(n)
                    GP.drawobj()
                End If
            ElseIf GP.ブロック選択移動 OrElse ((Not 有効 OrElse 種別 = マウスが乗ったObj.マウスが乗ったObj種別.光源) AndAlso GP.線2D_arr.Exists(Function(c) c.IsBLKSelect)) Then
                'ブロック(線・面の上、またはブロックがある時の空き場所から)の全点を押下時の位置から同じだけ動かす
                GP.ブロック選択移動 = True '離した時に重心を求め直す
                Dim u = 視平面移動量(GP.ブロック選択重心, dx, dy)
                For Each i In GP.ブロック選択された点
                    ' Skips selected indices that have no press-time clone.
                    If GP.ハンドルポイントclone.Count - 1 < i Then Continue For 'ブロック左右回転と同じく範囲外は飛ばす
                    GP.ハンドルポイント(i).point_3D = GP.ハンドルポイントclone(i).point_3D
                    GP.ハンドルポイント(i).point_3D = GP.ハンドルポイント移動(CSng(u.X), CSng(u.Y), i, False)
                Next
                GP.drawobj()
            ElseIf 有効 AndAlso 種別 = マウスが乗ったObj.マウスが乗ったObj種別.光源 Then
                '押下時のマウスと光源のずれ(光源移動距離)を保って光源をマウスに付いて行かせる
                uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
                uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
                Dim psts As Windows.Point = uprojectLIB._2D投影(GP.光源位置, GP.pan)
                Dim ab As Windows.Point = uprojectLIB._2D投影(GP.光源移動(1, 1, False), GP.pan)
                Dim 比 As Double = Math.Abs(1 / (ab.X - psts.X))
                GP.光源移動(CSng(比 * (e.X - psts.X) - GP.光源移動距離.X), CSng(GP.光源移動距離.Y - 比 * (e.Y - psts.Y)), True)
                GP.drawobj()
            End If
        Finally
            glHost_MouseMove_Busy = False
        End Try
    End Sub
    ''' <summary>
    ''' 画面上のピクセル移動量を、点po3の奥行きでの視平面内の移動量(ハンドルポイント移動の単位)に換算する。
    ''' drawobjの追従線と同じく、視平面内の10単位の移動を投影した比による。
    ''' </summary>
    Private Function 視平面移動量(po3 As Point3DUser, dx As Integer, dy As Integer) As Windows.Point
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
        Dim m = GP.ハンドルポイント移動(10, 10, -1, False) '注視点を視平面内で(10,10)動かした点
        Dim p2 = uprojectLIB._2D投影(po3, GP.pan)
        Dim p4 = uprojectLIB._2D投影(New Point3DUser(po3.x + m.x - GP.注視点.x, po3.y + m.y - GP.注視点.y, po3.z + m.z - GP.注視点.z), GP.pan)
        Return New Windows.Point(dx * 10 / (p4.X - p2.X), dy * 10 / (p4.Y - p2.Y))
    End Function
    ''' <summary>
    ''' Cancels any drag, timer, block move and zoom baseline. A double click on a face with ID at
    ''' most 65535 opens texture editing.
    ''' </summary>
    Private Sub glHost_MouseDoubleClick(sender As Object, e As Forms.MouseEventArgs)
        mouse_isDrag = False
        右クリックタイマー.timerStop()
        GP.ブロック選択移動 = False
        マウス移動ズーム値前 = 0
        If Not マウスが乗ったObj.IsValid Then Return
        If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
            If マウスが乗ったObj.ID <= 65535 Then
                GP.面右クリック＿Tex編集()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Leaving the host drops space-pan mode even if the key is still held.
    ''' </summary>
    Public Sub glHost_MouseLeave(sender As Object, e As EventArgs)
        IsSpaceKeyPushed = False
    End Sub

    ''' <summary>
    ''' Merges a file as a pasted selection. The undo record is made before reading, and a read
    ''' failure shows a message and returns.
    ''' </summary>
    Private Sub BT_load_Click_merge(fileName As String)
        undoRedoClass.addNew(0, 2, 4)
        Dim savedata As ぷりスカ保存用10
        Dim ser As XmlSerializer
        '読み込み
        Try
            ser = New XmlSerializer(GetType(ぷりスカ保存用10))
            Using sr As New StreamReader(fileName, New UTF8Encoding(False))
                savedata = CType(ser.Deserialize(sr), ぷりスカ保存用10)
            End Using
        Catch ex As Exception
            Forms.MessageBox.Show("ファイルが正常に読み込まれませんでした。" & vbCrLf & fileName)
            Return
        End Try

        Dim LoadL2D = New List(Of 線2D_class)
        For Each p In savedata.線2D
            ' Unlocked lines are marked block-selected so the copy treats them as the selection.
            Dim addL2D = New 線2D_class(p.qix, p.cix, p.zix, p.tp1, p.tp2)
            If Not addL2D.IsLocked Then addL2D.IsBLKSelect = True
            LoadL2D.Add(addL2D)
        Next
        '選択範囲コピー
        選択範囲オブジェクトコピー(LoadL2D)
        '現在点数と選択点数を保持
        Dim val_新点 = New List(Of Integer)
        Dim 選択点数 = GP.ハンドルポイント.Count
        'コピー点を新規作成、ペースト点表を作る
        For Each ix In ブロックコピー用点arrBK
            Dim c = savedata.po3D(ix).p3
            Dim HP3D = New Point3DUser(CSng(c.X), CSng(c.Y), CSng(c.Z))
            Dim addHP = New ハンドルポイントclass(HP3D, 0)
            Dim ix2 = GP.ハンドルポイント_add(addHP)
            val_新点.Add(ix2)
        Next
        選択範囲オブジェクトペースト(val_新点)

        '除外多角形を張り付け
        Dim val_除外多角形 = New List(Of Integer)
        Dim val_除外多角形str = New List(Of String)
        For Each p In savedata.除外多角形
            Dim pixArr = 除外多角形処理Class.頂点配列作成(p)
            val_除外多角形.Clear()
            For Each ix In pixArr
                ' Maps a saved vertex through its position in ブロックコピー用点arrBK; unmapped vertices
                ' are dropped.
                Dim ix2 = ブロックコピー用点arrBK.FindIndex(Function(x) x = ix)
                If ix2 > -1 Then
                    val_除外多角形.Add(val_新点(ix2))
                End If
            Next
            ' A polygon is kept only if every vertex mapped. Sorting makes the same vertex set
            ' give the same key.
            If pixArr.Length <= 0 OrElse val_除外多角形.Count = pixArr.Length Then
                val_除外多角形.Sort()
                val_除外多角形str.Add(除外多角形処理Class.頂点配列文字列化(val_除外多角形.ToArray))
            End If
        Next
        For Each s In val_除外多角形str
            GP.除外多角形hash.Add(s)
        Next

        組み合わせテストClass.三角形四角形抽出(1)
        ' Recomputes the centroid so the pasted selection can be moved at once.
        GP.ブロック重心求積()
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' Replaces the scene. The clearing happens before reading, so a failed read leaves an empty
    ''' scene.
    ''' </summary>
    Private Sub BT_load_Click_xml(fileName As String)
        Dim savedata As ぷりスカ保存用10 = Nothing
        Dim ser As XmlSerializer
        'ハンドルポイント初期サイズは0
        GP.ハンドルポイント_clear()
        GP.線2D_arr.Clear()
        GP.除外多角形hash.Clear()
        GP.最後にクリックされた点 = -1

        '読み込み
        Try
            ser = New XmlSerializer(GetType(ぷりスカ保存用10))
            Using sr As New StreamReader(fileName, New UTF8Encoding(False))
                Try
                    savedata = CType(ser.Deserialize(sr), ぷりスカ保存用10)
                Catch ex As Exception
                    Forms.MessageBox.Show("ファイルが正常に読み込まれませんでした。" & vbCrLf & fileName)
                    Return
                End Try
            End Using

        Catch ex As Exception
            Forms.MessageBox.Show("ファイルの読み込みに失敗しました。" & vbCrLf & fileName)
            Return
        End Try
        ' Maps saved index to the index returned by the add, which can differ when points
        ' coincide. For example, if saved point 2 sits on point 0, the table is [0,1,0].
        Dim 読み替え配列(savedata.po3D.Count - 1) As Integer
        Dim idx = 0
        For Each p In savedata.po3D
            Dim p3dUser = New Point3DUser(CSng(p.p3.X), CSng(p.p3.Y), CSng(p.p3.Z))
            Dim addHP = New ハンドルポイントclass(p3dUser, 0)
            読み替え配列(idx) = GP.ハンドルポイント_add(addHP)
            idx += 1
        Next
        For Each p In savedata.線2D
            Dim a = 読み替え配列(p.qix)
            Dim b = 読み替え配列(p.zix)
            ' A Bezier line whose raw saved control index is negative or not below the current
            ' point count is dropped.
            If p.tp1 = 線2DType1.ベジエ AndAlso (p.cix < 0 OrElse p.cix > GP.ハンドルポイント.Count - 1) Then Continue For
            ' A negative control index stays -1 instead of being remapped.
            Dim c As Integer = If(p.cix < 0, -1, 読み替え配列(p.cix))
            If 0 <= a AndAlso a <= GP.ハンドルポイント.Count - 1 AndAlso
           0 <= b AndAlso b <= GP.ハンドルポイント.Count - 1 Then
                GP.線2D_arr_Add(New 線2D_class(a, c, b, p.tp1, p.tp2))
            End If
        Next

        組み合わせテストClass.多角形表現list_被除外.Clear()
        組み合わせテストClass.Lips形表現list_被除外.Clear()
        For Each p In savedata.除外多角形
            Dim 頂点配列 = 除外多角形処理Class.頂点配列作成(p)
            idx = 0
            ' Vertices are remapped and sorted so the key matches the new indices.
            For idx = 0 To 頂点配列.Count - 1
                頂点配列(idx) = 読み替え配列(頂点配列(idx))
            Next
            Array.Sort(頂点配列)
            GP.除外多角形hash.Add(除外多角形処理Class.頂点配列文字列化(頂点配列))
        Next
        カバーテクスチャー全復旧()
        GP.登録テクスチャー_カバー.Clear()
        GP.登録テクスチャー_カバー非表示要素.Clear()
        GP.顔投影TB.im_tex更新()
        GP.多角形塗りつぶし状態表示()
        アプリ保存情報.maker = savedata.maker
        アプリ保存情報.Is商品 = False : If アプリ保存情報.maker.StartsWith("beldelor.com") Then アプリ保存情報.Is商品 = True
        アプリ保存情報.name = savedata.name
        アプリ保存情報.comment = savedata.content
        アプリ保存情報.セーブ用文字列解析v1(savedata.view保存情報)
        ' Fits the view, then saves that viewpoint.
        GP.表示Fit()
        BT_視点セーブ(Nothing, Nothing)

        組み合わせテストClass.三角形四角形抽出(0)

        GP.登録テクスチャー_カバー.Clear()
    End Sub
    ''' <summary>
    ''' Iterates backward so RemoveAt does not skip entries. Lines with an out-of-range endpoint,
    ''' equal start and end, or a bad Bezier control are removed, as is any polygon with a vertex
    ''' beyond the point count.
    ''' </summary>
    Private Sub obj初期チェック()
        'どこかに不正データが紛れ込んだ時の後始末
        'また、最初の1つ目でなく途中からの復帰で読み込みデータのバージョンアップに対応するために下記が必要
        '不正データ保留線を削除
        For idx = GP.線2D_arr.Count - 1 To 0 Step -1
            Dim p = GP.線2D_arr(idx)
            If p.起点Index > GP.ハンドルポイント.Count - 1 OrElse
               p.終点Index > GP.ハンドルポイント.Count - 1 OrElse
            p.起点Index = p.終点Index OrElse
           (p.type1 = 線2DType1.ベジエ AndAlso p.制御点Index > GP.ハンドルポイント.Count - 1) Then
                GP.線2D_arr.RemoveAt(idx)
            End If
        Next
        'ハンドルポイントが範囲外
        '除外多角形汚染部分を削除
        For idx = GP.除外多角形hash.Count - 1 To 0 Step -1
            Dim v = GP.除外多角形hash(idx)
            Dim v3 = 多角形表裏反転Class.頂点文字列配列化(v)
            For Each v2 In v3
                If v2 > GP.ハンドルポイント.Count - 1 Then
                    GP.除外多角形hash.RemoveAt(idx)
                    Exit For
                End If
            Next
        Next
    End Sub

    Private Sub piccolor()
        '［カラーピッキング］
        Dim myimage = New Byte(2) {}
        Dim picPosition As New System.Windows.Point(-9, -9)
        ' Reads from the front buffer, then switches back to the back buffer at the end.
        GL.ReadBuffer(ReadBufferMode.Front)
        GL.PixelStore(PixelStoreParameter.PackAlignment, 1)
        ' The pixel is read 9 pixels left of and 9 above the cursor, with Y flipped to OpenGL's
        ' bottom origin. For example, a height of 600 and mouse (100,200) read (91,409).
        GL.ReadPixels(CInt(GP.マウスポイント_前.X + picPosition.X), CInt(GP.Mat4_Viewport(3) - GP.マウスポイント_前.Y - picPosition.Y), 1, 1, PixelFormat.Rgb, PixelType.UnsignedByte, myimage)
        Dim mySolidColorBrush As New System.Windows.Media.SolidColorBrush()
        mySolidColorBrush.Color = System.Windows.Media.Color.FromRgb(myimage(0), myimage(1), myimage(2))
        GP.多角形単色 = mySolidColorBrush
        BO_単色サンプル.Background = mySolidColorBrush
        GL.ReadBuffer(ReadBufferMode.Back)

        '［カラーピッキング終了］

    End Sub

    ''' <summary>
    ''' Picking is skipped when there are no points or the mouse is on the top row.
    ''' </summary>
    Private Sub drawobj_pre(マウスポイント As System.Drawing.Point)
        If GP.ハンドルポイント.Count < 1 Then Return
        If マウスポイント.Y < 1 Then Return
        GP.drawobj_pre0()
        PickPre(マウスポイント)

    End Sub
#Region "ディスクラシマー"

#End Region


End Class
