' Handles mouse picking and camera orbiting for the main window. PickPre reads the colour and
' depth under the cursor from the back buffer, decodes the colour into an object kind and index,
' records it in マウスが乗ったObj and fills the status labels. The F3, F4 and F5 handlers act on that
' recorded line or face, taking an undo snapshot before they change line flags. F4 grows a block
' selection either through lines that share end points or through adjacent polygons. The rotation
' methods keep the camera sliders and their stored old angles in step, guarding slider events with
' Disable_slider_ValueChanged, then move the camera around the look-at point and redraw.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports Dll_1
Imports Dll_1.マウスが乗ったObj
Imports OpenTK.Graphics.OpenGL


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' ピクセルデーターの坂があるセルがどの多角形かを求める
    ''' </summary>
    Private Sub PickPre(p As Point)
        ' Index 3 of the viewport array is taken as its height and is used to flip the mouse row.
        Dim ViewPort_Height As Integer = GP.Mat4_Viewport(3)

        Dim str As String = ""
        Dim obj_名 As String

        Dim rgba(3) As Byte
        Dim Depth As Single
        Dim マウスが乗ったObj番号 As Integer
        Dim 選択id As Integer

        ' Picking is skipped while any Windows Forms host is listed in ListBox_Custom. The
        ' previous hover state is then left as it was, because the reset below has not run yet.
        If ListBox_Custom.GetWindowsFormsHostCollection.Count > 0 Then Exit Sub

        マウスが乗ったObj.init()
        If Not (GP.多角形解除TB Is Nothing) AndAlso GP.多角形解除TB.IsVisible Then GP.多角形解除TB.行表示色ハイライト()
        If Not (GP.多角形反転管理TB Is Nothing) AndAlso GP.多角形反転管理TB.IsVisible Then GP.多角形反転管理TB.行表示色ハイライト()
        GP.点ハイライト表示集合.Clear()
        Main_LB1.Content = "--"
        LB2.Content = "--"
        LB3.Content = "--"

        GL.ReadBuffer(ReadBufferMode.Back)
        ' The mouse Y is measured from the top, but GL rows count from the bottom, so the row is
        ' ViewPort_Height - 1 - p.Y. Both reads use the back buffer, where the pick colours were
        ' drawn.
        GL.ReadPixels(p.X, ViewPort_Height - 1 - p.Y, 1, 1, PixelFormat.DepthComponent, PixelType.Float, Depth)
        GL.ReadPixels(p.X, ViewPort_Height - 1 - p.Y, 1, 1, PixelFormat.Rgba, PixelType.UnsignedByte, rgba)


        ' LB2 shows the raw colour, the depth and the 24-bit id. The polygon branch also reuses
        ' str as its fallback text.
        str &= rgba(0).ToString() & ", "
        str &= rgba(1).ToString() & ", "
        str &= rgba(2).ToString() & ", "
        str &= rgba(3).ToString()
        str &= " " & Depth & "  id=" & (rgba(0) * 256 * 256 + rgba(1) * 256 + rgba(2))
        LB2.Content = str

        ' Decoding is skipped only when the background image window exists but is hidden and the
        ' depth is above 0.9999999. When that window is Nothing, even far-depth pixels are
        ' decoded.
        If Not ((GP.背景画像TB IsNot Nothing) AndAlso (GP.背景画像TB.Visibility <> System.Windows.Visibility.Visible) AndAlso Depth > 0.9999999) Then

            マウスが乗ったObj番号 = (rgba(0) * 256 * 256 + rgba(1) * 256 + rgba(2))
            ' The id packs red, green and blue as 0xRRGGBB, e.g. (0x21, 0x01, 0x02) gives
            ' 0x210102. While the background image window is visible, only two patterns count:
            ' pure white for the image itself, and 0xFF0000 to 0xFF000E for its handle points,
            ' e.g. 0xFF0003 gives handle 3. Any other colour leaves the hover record cleared.
            If (GP.背景画像TB IsNot Nothing) AndAlso (GP.背景画像TB.Visibility = System.Windows.Visibility.Visible) Then
                LB3.Content = "背景画像"
                If マウスが乗ったObj番号 = &HFFFFFF Then
                    マウスが乗ったObj.SetID(0, マウスが乗ったObj種別.背景画像)
                    Exit Sub
                ElseIf マウスが乗ったObj番号 >= &HFF0000 AndAlso マウスが乗ったObj番号 < &HFF000F Then
                    選択id = マウスが乗ったObj番号 - &HFF0000
                    マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.背景画像ハンドルポイント)
                    Exit Sub
                End If
            Else
                ' Red 0xF0 and 0xF1 are tested before the high-nibble cases. For these two only
                ' the blue byte carries the index, e.g. 0xF00007 gives circular handle point 7,
                ' which the label shows as 8.
                If rgba(0) = &HF0 Then
                    '円形ハンドルポイント
                    選択id = マウスが乗ったObj番号 And &HFF
                    マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.円形ハンドルポイント)

                    Main_LB1.Content = String.Format("円形HP:{0} / {1} ({2:F2},{3:F2},{4:F2})", 選択id + 1, 円形ハンドルポイント管理.円形ハンドルポイント情報List.Count, 円形ハンドルポイント管理.円形ハンドルポイント情報List(選択id).point3D.x, 円形ハンドルポイント管理.円形ハンドルポイント情報List(選択id).point3D.y, 円形ハンドルポイント管理.円形ハンドルポイント情報List(選択id).point3D.z)
                    LB3.Content = String.Format("円形ハンドルポイント {0}", 選択id + 1)
                    Exit Sub
                ElseIf rgba(0) = &HF1 Then
                    '光源ポイント
                    選択id = マウスが乗ったObj番号 And &HFF
                    マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.光源)
                    ' The light has a single position, so the decoded index is recorded but the
                    ' label shows GP.光源位置 and its distance from the origin.
                    Main_LB1.Content = String.Format("光源位置: ({0:F2},{1:F2},{2:F2}) 原点から {3:F2}", GP.光源位置.x, GP.光源位置.y, GP.光源位置.z, GP.getlength3D(GP.光源位置, New Point3DUser(0, 0, 0)))
                    LB3.Content = "光源"
                    Exit Sub


                ElseIf (rgba(0) And &HF0) = &H20 Then
                    'ハンドルポイント
                    選択id = マウスが乗ったObj番号 And ((1 << 20) - 1)
                    マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.ハンドルポイント)
                    ' A red high nibble of 0x2 marks a handle point. The low 20 bits are the
                    ' index, so the low nibble of red also counts, e.g. 0x210102 gives 0x10102 =
                    ' 65794. An index past the list keeps the hover record but leaves the labels
                    ' at "--".
                    If 選択id <= GP.ハンドルポイント.Count - 1 Then
                        With GP.ハンドルポイント(選択id).point_3D
                            Main_LB1.Content = String.Format("HP:{0}: ({1:F4},{2:F4},{3:F4})  視点から {4:F4}  原点から {5:F4}", 選択id, .x, .y, .z, GP.getlength3D(GP.カメラ位置, GP.ハンドルポイント(選択id).point_3D), GP.getlength3D(New Point3DUser(0, 0, 0), GP.ハンドルポイント(選択id).point_3D))
                            LB3.Content = String.Format("ハンドルポイント {0}", 選択id)
                        End With
                        Exit Sub
                    End If
                ElseIf (rgba(0) And &HF0) = &H10 Then
                    '辺を検出
                    選択id = マウスが乗ったObj番号 And ((1 << 20) - 1)
                    If 選択id >= 0 AndAlso 選択id <= GP.線2D_arr.Count - 1 Then
                        マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.線)
                        With GP.線2D_arr(選択id)
                            ' The line's start point, its control point when there is one, and its
                            ' end point are queued in 点ハイライト表示集合 for the next draw.
                            GP.点ハイライト表示集合.Add(Tuple.Create(GP.ハンドルポイント(.起点Index).point_3D, 0))
                            ' Control points are highlighted with tag 1 and only for ベジエ, while
                            ' end points use tag 0.
                            If .type1 = 線2DType1.ベジエ Then
                                GP.点ハイライト表示集合.Add(Tuple.Create(GP.ハンドルポイント(.制御点Index).point_3D, 1))
                            End If
                            GP.点ハイライト表示集合.Add(Tuple.Create(GP.ハンドルポイント(.終点Index).point_3D, 0))
                            Main_LB1.Content = .tostring2(選択id)
                            LB3.Content = String.Format("線 {0}", 選択id)
                            Exit Sub
                        End With
                    End If
                Else
                    '多角形
                    選択id = マウスが乗ったObj番号 And ((1 << 20) - 1)
                    マウスが乗ったObj.SetID(選択id, マウスが乗ったObj種別.面)

                    ' Any other colour is a polygon. The index counts through 多角形表現list first and
                    ' continues into Lips形表現list, e.g. with 5 entries in the first list, index 6
                    ' is the second Lips entry. GoTo skips the second loop once a match is found.
                    obj_名 = ""
                    Dim i As Integer = 0
                    For Each obj In 組み合わせテストClass.多角形表現list
                        If i = マウスが乗ったObj.ID Then
                            obj_名 = obj.頂点str
                            str = String.Format("{0:##0}:", i) & obj.ToString()
                            GoTo 多角形検索終了
                        End If
                        i += 1
                    Next
                    For Each obj In 組み合わせテストClass.Lips形表現list
                        If i = マウスが乗ったObj.ID Then
                            obj_名 = obj.頂点str
                            str = String.Format("{0:##0}:", i) & obj.ToString()
                            Exit For
                        End If
                        i += 1
                    Next
多角形検索終了:
                    ' If no polygon matches, obj_名 stays empty and Main_LB1 shows the colour text
                    ' still held in str.
                    Main_LB1.Content = str
                    LB3.Content = String.Format("多角形 {0}", 選択id)

                    ' The rows matching the hovered polygon's vertex string are highlighted in
                    ' whichever polygon tables are open.
                    If Not (GP.多角形解除TB Is Nothing) AndAlso GP.多角形解除TB.IsVisible Then GP.多角形解除TB.行表示色ハイライト(obj_名)
                    If Not (GP.多角形反転管理TB Is Nothing) AndAlso GP.多角形反転管理TB.IsVisible Then GP.多角形反転管理TB.行表示色ハイライト(obj_名)

                End If

            End If
        End If

    End Sub

    Private Sub slider_CamY_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles slider_CamY.ValueChanged
        ' These two flags suppress this handler while code writes the slider value itself.
        If Disable_slider_ValueChanged OrElse GP.MainW_Disable_slider_ValueChanged Then Exit Sub
        ' The slider reports an absolute angle, so the camera turns by the change from the stored
        ' old angle, e.g. moving from 20 to 35 rotates it by 15.
        Dim 角度 As Double = slider_CamY.Value - GP.MainW_カメラ上下角度old
        GP.MainW_カメラ上下角度old = CSng(slider_CamY.Value)

        GP.カメラ位置上下回転_注視点中心(CSng(角度))

    End Sub

    ''' <summary>
    ''' Keyboard horizontal rotation. It writes slider_CamX with Disable_slider_ValueChanged set,
    ''' stores the wrapped angle, then rotates through カメラ位置左右回転22, which honours the Y-axis check
    ''' box.
    ''' </summary>
    Private Sub カメラ位置左右回転key(ByVal 角度 As Single)

        '---- スライダーseet
        Disable_slider_ValueChanged = True

        Dim dbl As Double = slider_CamX.Value
        dbl += 角度
        ' The sum is wrapped once into -180..180, e.g. 175 + 10 = 185 becomes -175. One correction
        ' is enough while the step stays within ±180.
        If dbl > 180 Then dbl -= 360
        If dbl < -180 Then dbl += 360
        slider_CamX.Value = dbl

        Disable_slider_ValueChanged = False

        ' The wrapped value is stored so the next slider-driven delta is measured from it.
        GP.MainW_カメラ左右角度old = CSng(dbl)

        カメラ位置左右回転22(角度)
    End Sub


    ''' <summary>
    ''' Orbits about the world (0,-1,0) axis when CB_IsY軸回転 is checked, otherwise about the camera's
    ''' own vertical vector.
    ''' </summary>
    Private Sub カメラ位置左右回転22(ByVal 角度 As Single)
        If CB_IsY軸回転.IsChecked = False Then
            カメラ位置左右回転_注視点中心(角度)
            Exit Sub
        End If

        '90度問題があて、よるくない
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport

        '---- y軸回転を確認


        Dim p14 As Windows.Point
        Dim p15 As Windows.Point
        Dim dbl As Double
        Dim dbl_old As Double
        ' The tilt is measured by projecting the look-at point and a point 10 units above it, then
        ' taking Atan2 of the screen offset. Results below 0.0001 radians, negatives included, are
        ' treated as 0.
        p14 = uprojectLIB._2D投影(New Point3DUser(0 + GP.注視点.x, 10 + GP.注視点.y, 0 + GP.注視点.z), GP.pan)
        p15 = uprojectLIB._2D投影(GP.注視点, GP.pan)
        dbl = Math.Atan2(p15.Y - p14.Y, p14.X - p15.X)
        If dbl < 0.0001 Then
            dbl = 0
        Else
            dbl = 180 / Math.PI * dbl
        End If
        dbl_old = dbl

        '---- ベクトル回転
        Dim v1 As OpenTK.Vector3
        ' The camera offset from the look-at point, the vertical vector and the horizontal vector
        ' are all rotated by the same angle about (0,-1,0), so the camera frame turns as one. The
        ' two direction vectors are then renormalised.
        v1 = GP.任意方向の軸で回転(New Point3DUser(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z), New OpenTK.Vector3(0, -1, 0), 角度)
        GP.カメラ位置 = New Point3DUser(v1.X + GP.注視点.x, v1.Y + GP.注視点.y, v1.Z + GP.注視点.z)


        v1 = GP.任意方向の軸で回転(GP.垂直方向ベクトル, New OpenTK.Vector3(0, -1, 0), 角度)
        v1.NormalizeFast()
        GP.垂直方向ベクトル = New Point3DUser(v1.X, v1.Y, v1.Z)

        v1 = GP.任意方向の軸で回転(GP.水平方向ベクトル, New OpenTK.Vector3(0, -1, 0), 角度)
        v1.NormalizeFast()
        GP.水平方向ベクトル = New Point3DUser(v1.X, v1.Y, v1.Z)


        GP.視点移動()


        ' The tilt is measured again after the view is applied. When neither reading is zero,
        ' their difference goes to slider_揺さぶり回転2, e.g. 30 then 35 passes 5. The view is then
        ' applied once more before drawing.
        p14 = uprojectLIB._2D投影(New Point3DUser(0 + GP.注視点.x, 10 + GP.注視点.y, 0 + GP.注視点.z), GP.pan)
        p15 = uprojectLIB._2D投影(GP.注視点, GP.pan)
        dbl = Math.Atan2(p15.Y - p14.Y, p14.X - p15.X)
        If Not (dbl < 0.0001 Or dbl_old = 0) Then
            dbl = 180 / Math.PI * dbl
            Me.slider_揺さぶり回転2(CSng(dbl - dbl_old))

        End If

        GP.視点移動()
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' Follows the same steps as カメラ位置左右回転22, but does not handle the slider.
    ''' </summary>
    Private Sub カメラ位置左右回転2(ByVal 角度 As Single)
        If CB_IsY軸回転.IsChecked = False Then
            カメラ位置左右回転_注視点中心(角度)
            Exit Sub
        End If

        '90度問題があり、よるくない
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport

        '---- y軸回転を確認

        Dim p14 As Windows.Point
        Dim p15 As Windows.Point
        Dim dbl As Double
        Dim dbl_old As Double
        p14 = uprojectLIB._2D投影(New Point3DUser(0 + GP.注視点.x, 10 + GP.注視点.y, 0 + GP.注視点.z), GP.pan)
        p15 = uprojectLIB._2D投影(GP.注視点, GP.pan)
        dbl = Math.Atan2(p15.Y - p14.Y, p14.X - p15.X)
        If dbl < 0.0001 Then
            dbl = 0
        Else
            dbl = 180 / Math.PI * dbl
        End If
        dbl_old = dbl

        '---- ベクトル回転
        Dim v1 As OpenTK.Vector3
        v1 = GP.任意方向の軸で回転(New Point3DUser(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z), New OpenTK.Vector3(0, -1, 0), 角度)
        GP.カメラ位置 = New Point3DUser(v1.X + GP.注視点.x, v1.Y + GP.注視点.y, v1.Z + GP.注視点.z)


        v1 = GP.任意方向の軸で回転(GP.垂直方向ベクトル, New OpenTK.Vector3(0, -1, 0), 角度)
        v1.NormalizeFast()
        GP.垂直方向ベクトル = New Point3DUser(v1.X, v1.Y, v1.Z)

        v1 = GP.任意方向の軸で回転(GP.水平方向ベクトル, New OpenTK.Vector3(0, -1, 0), 角度)
        v1.NormalizeFast()
        GP.水平方向ベクトル = New Point3DUser(v1.X, v1.Y, v1.Z)


        GP.視点移動()

        p14 = uprojectLIB._2D投影(New Point3DUser(0 + GP.注視点.x, 10 + GP.注視点.y, 0 + GP.注視点.z), GP.pan)
        p15 = uprojectLIB._2D投影(GP.注視点, GP.pan)
        dbl = Math.Atan2(p15.Y - p14.Y, p14.X - p15.X)
        If Not (dbl < 0.0001 Or dbl_old = 0) Then
            dbl = 180 / Math.PI * dbl
            Me.slider_揺さぶり回転2(CSng(dbl - dbl_old))

        End If

        GP.視点移動()
        GP.drawobj()
    End Sub


    ''' <summary>
    ''' Works like カメラ位置左右回転key, but always orbits about the camera's vertical vector and ignores
    ''' CB_IsY軸回転.
    ''' </summary>
    Private Sub カメラ位置左右回転(ByVal 角度 As Single)

        '---- スライダーseet
        Disable_slider_ValueChanged = True

        Dim dbl As Double = slider_CamX.Value
        dbl += 角度
        If dbl > 180 Then dbl -= 360
        If dbl < -180 Then dbl += 360
        slider_CamX.Value = dbl

        Disable_slider_ValueChanged = False

        GP.MainW_カメラ左右角度old = CSng(dbl)

        カメラ位置左右回転_注視点中心(角度)

    End Sub
#Region "旧型"
    ''' <summary>
    ''' Rotates the camera by -角度 about the vertical vector through the look-at point. It then
    ''' rebuilds the horizontal vector by turning the vertical vector 90 degrees about the new view
    ''' direction, which makes it perpendicular to both when the vertical vector is perpendicular to
    ''' that direction.
    ''' </summary>
    Public Sub カメラ位置左右回転_注視点中心(ByVal 角度 As Single)

        '---- 回転


        GP.カメラ位置 = GP.任意方向の軸で回転_注視点中心(GP.カメラ位置, GP.垂直方向ベクトル, -角度, GP.注視点)

        Dim v As New Point3DUser(GP.注視点.x - GP.カメラ位置.x, GP.注視点.y - GP.カメラ位置.y, GP.注視点.z - GP.カメラ位置.z)
        v = v.normalizeFast()
        GP.水平方向ベクトル = GP.任意方向の軸で回転(GP.垂直方向ベクトル, v, 90).normalizeFast
        GP.視点移動()

        GP.drawobj()

    End Sub
#End Region

    ''' <summary>
    ''' Vertical counterpart of カメラ位置左右回転: it syncs slider_CamY with the same wrap and guard, then
    ''' rotates about the look-at point.
    ''' </summary>
    Private Sub カメラ位置上下回転(ByVal 角度 As Single)

        '---- スライダーseet
        Disable_slider_ValueChanged = True

        Dim dbl As Double = slider_CamY.Value
        dbl += 角度
        If dbl > 180 Then dbl -= 360
        If dbl < -180 Then dbl += 360
        slider_CamY.Value = dbl

        Disable_slider_ValueChanged = False

        GP.MainW_カメラ上下角度old = CSng(dbl)


        GP.カメラ位置上下回転_注視点中心(角度)

    End Sub

    ''' <summary>
    ''' Reads each shared state item into n in turn without using it; the only visible effect is the
    ''' message box.
    ''' </summary>
    Private Sub Button_Click_2(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim n As Object
        n = GP.ハンドルポイント
        n = GP.線2D_arr
        n = 組み合わせテストClass.多角形表現list
        n = 組み合わせテストClass.Lips形表現list
        n = 組み合わせテストClass.多角形表現list_被除外
        n = 組み合わせテストClass.Lips形表現list_被除外
        n = 組み合わせテストClass.多角形情報統合
        n = 組み合わせテストClass.面接続情報
        n = 組み合わせテストClass.多角形HashList

        n = GP.垂直方向ベクトル
        n = GP.水平方向ベクトル
        n = GP.カメラ位置
        n = GP.注視点

        n = GP.除外多角形hash

        '---- マウスオーバー選択
        n = マウスが乗ったObj.IsValid
        n = マウスが乗ったObj.ID
        n = マウスが乗ったObj.選択要素種別

        '---- Undo redo管理
        n = undoRedoClass.undostack
        n = undoRedoClass.redostack
        n = undoRedoClass.undostackMode
        n = undoRedoClass.redostackMode
        n = undoRedoClass.undostackPosition


        n = undoRedoClass.redostackPosition
        '---- 選択操作
        n = GP.ブロック選択された点
        n = テクスチャー貼り付けClass.texturesArr
        n = GP.最後にクリックされた点
        n = GP.背景テクスチャー番号
        n = GP.選択中テクスチャー
        n = アプリ保存情報.Isデーター改変
        n = アプリ保存情報.maker
        n = アプリ保存情報.name
        n = アプリ保存情報.comment

        '---- ビュー操作
        n = GP.MainW_slider_揺さぶり回転v
        n = GP.表示倍率
        n = GP.pan
        '---- 円形ハンドルポイント
        n = 円形ハンドルポイント管理.円形ハンドルポイント情報List
        '---- 球面グローバル
        n = 多角形表裏反転Class.表裏反転多角形list
        n = 多角形表裏反転Class.表裏反転多角形list2
        n = 多角形表裏反転Class.要素第一次
        n = GP.光源位置
        n = GP.登録テクスチャー
        n = GP.登録テクスチャー_カバー
        n = GP.登録テクスチャー_カバー非表示要素
        n = GP.テクスチャー画像キャッシュ
        n = 組み合わせテストClass.三角形ポリゴンarr

        '---- WPF
        n = 設定０.テクスチャー選択TBサイズ記憶

        With GP.顔投影TB
            n = .Owner

            System.Windows.Forms.MessageBox.Show("! Button_Click_2 debug")


        End With
    End Sub

    ''' <summary>
    ''' The undo snapshot is taken before the change. Only 通常 and 補助線 swap, and other types are
    ''' left as they are.
    ''' </summary>
    Private Sub Key_F5_KeyDown()
        ' Acts only when the last pick recorded a valid line; its ID is the index into 線2D_arr.
        If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj種別.線 Then
            Dim n As Integer = マウスが乗ったObj.ID
            undoRedoClass.addNew(2)
            If GP.線2D_arr(n).type2 = 線2DType2.通常 Then
                GP.線2D_arr(n).type2 = 線2DType2.補助線
            ElseIf GP.線2D_arr(n).type2 = 線2DType2.補助線 Then
                GP.線2D_arr(n).type2 = 線2DType2.通常
            End If
            GP.drawobj()
        End If

    End Sub
    ''' <summary>
    ''' Toggles IsSelected of the hovered line after taking an undo snapshot.
    ''' </summary>
    Private Sub Key_F3_KeyDown()
        If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj種別.線 Then
            Dim n As Integer = マウスが乗ったObj.ID
            undoRedoClass.addNew(2)
            GP.線2D_arr(n).IsSelected = Not (GP.線2D_arr(n).IsSelected)
            GP.drawobj()

        End If

    End Sub

    ''' <summary>
    ''' Clears every line's block flag and the block point set after a snapshot. It does not redraw,
    ''' so the caller has to call GP.drawobj.
    ''' </summary>
    Public Sub ブロック選択全解除()
        undoRedoClass.addNew(2)
        For Each 線 In GP.線2D_arr
            線.IsBLKSelect = False
        Next
        GP.ブロック選択された点.Clear()

    End Sub
    ''' <summary>
    ''' F4 block selection. With nothing hovered it clears the block. On a line it selects the
    ''' connected lines. On a face it selects either the lines reached from the face's first edge or
    ''' the edges of all adjacent polygons.
    ''' </summary>
    Private Sub Key_F4_KeyDown()
        '「多角形の辺を含んだブロック」の選択

        Dim n As Integer = 0
        ' Scratch flags, one per line, that the recursive search sets or clears.
        Dim 一時辺検索済み(GP.線2D_arr.Count - 1) As Boolean
        If Not マウスが乗ったObj.IsValid Then
            ブロック選択全解除()
            GP.drawobj()
            Exit Sub
        End If

        ' The snapshot is taken before the kind is checked, so kinds other than line and face
        ' return after it without redrawing.
        undoRedoClass.addNew(2, 4)

        If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj種別.線 Then
            Dim n2 As Integer = マウスが乗ったObj.ID
            n = 0
            ' The scratch flags are seeded with the current block state so the search extends the
            ' existing selection.
            For Each 線 In GP.線2D_arr
                一時辺検索済み(n) = 線.IsBLKSelect
                n = n + 1
            Next
            Dim f As Boolean = False
            ' For a line that is already selected, its block is first cleared in the scratch flags
            ' and then searched again with Is全選択, so the rebuilt block also crosses isolated
            ' lines. An isolated starting line also searches with Is全選択; otherwise the search does
            ' not step into isolated lines.
            If GP.線2D_arr(n2).IsBLKSelect Then
                再帰的辺検索(一時辺検索済み, n2, True, True)
                f = True
            ElseIf GP.Is孤立線(n2) Then
                f = True
            End If
            再帰的辺検索(一時辺検索済み, n2, f, False)

            ' The point set is rebuilt from the flags. Locked lines keep their own flag, and each
            ' selected line adds its end points, plus its control point when it is ベジエ.
            GP.ブロック選択された点.Clear()
            For n = 0 To GP.線2D_arr.Count - 1
                With GP.線2D_arr(n)
                    If Not (.IsLocked) Then .IsBLKSelect = 一時辺検索済み(n)
                    If .IsBLKSelect Then
                        GP.ブロック選択された点.Add(.起点Index)
                        GP.ブロック選択された点.Add(.終点Index)
                        If .type1 = 線2DType1.ベジエ Then
                            GP.ブロック選択された点.Add(.制御点Index)
                        End If

                    End If
                End With
            Next

        ElseIf マウスが乗ったObj.選択要素種別 = マウスが乗ったObj種別.面 Then
            Dim n2 As Integer = マウスが乗ったObj.ID
            ' The face ID indexes 多角形情報統合. f becomes True when any of its vertices is not yet in
            ' the block point set.
            With 組み合わせテストClass.多角形情報統合(n2)
                Dim f As Boolean = False
                For Each 頂点idx In .頂点
                    If GP.ブロック選択された点.Contains(頂点idx) = False Then
                        f = True
                        Exit For
                    End If
                Next
                ' When all vertices are already selected, lines connected to the face's first edge
                ' are searched, stopping at isolated lines, and the result is ORed into the
                ' existing flags.
                If f = False Then

                    Array.Clear(一時辺検索済み, 0, GP.線2D_arr.Count - 1)
                    n2 = .辺(0)
                    再帰的辺検索(一時辺検索済み, n2, False, False)

                    For n = 0 To GP.線2D_arr.Count - 1
                        With GP.線2D_arr(n)
                            .IsBLKSelect = .IsBLKSelect Or 一時辺検索済み(n)
                            If .IsBLKSelect Then
                                GP.ブロック選択された点.Add(.起点Index)
                                GP.ブロック選択された点.Add(.終点Index)
                                If .type1 = 線2DType1.ベジエ Then
                                    GP.ブロック選択された点.Add(.制御点Index)
                                End If
                            End If
                        End With
                    Next
                Else
                    ' When a vertex is missing, FG1 is reset on all polygons, the face connections
                    ' are rebuilt, and the adjacency search starts from this polygon marked 1.
                    ' Every polygon left at 1 then has its edges block-selected.
                    For Each 多角形 In 組み合わせテストClass.多角形情報統合
                        多角形.FG1 = 0
                    Next
                    組み合わせテストClass.面接続情報設定()
                    組み合わせテストClass.多角形情報統合(n2).FG1 = 1
                    組み合わせテストClass.多角形隣接探索_再帰処理(組み合わせテストClass.多角形情報統合, n2, 組み合わせテストClass.面接続情報)

                    For Each 多角形 In 組み合わせテストClass.多角形情報統合
                        If 多角形.FG1 = 1 Then
                            For Each 辺idx In 多角形.辺
                                ' An edge index past the end of 線2D_arr ends that polygon's loop,
                                ' so any later edges in its list are skipped.
                                If 辺idx > GP.線2D_arr.Count - 1 Then
                                    Exit For
                                End If
                                With GP.線2D_arr(辺idx)
                                    .IsBLKSelect = True
                                    GP.ブロック選択された点.Add(.起点Index)
                                    GP.ブロック選択された点.Add(.終点Index)
                                    If .type1 = 線2DType1.ベジエ Then
                                        GP.ブロック選択された点.Add(.制御点Index)
                                    End If
                                End With
                            Next
                        End If
                    Next

                End If
            End With
        Else
            Exit Sub
        End If
        ' After a line or face change, the block centroid and the texture edit slider are
        ' refreshed before redrawing.
        GP.ブロック重心求積()
        GP.テクスチャー編集TB.resetSlider()

        GP.drawobj()
    End Sub
    ''' <summary>
    ''' Depth-first walk over lines that share end points, writing Not IsReset into the flags: True
    ''' to select, False to clear. The walk stops at a line that is out of range or already holds
    ''' the target value, so each line is visited at most once and cycles end.
    ''' </summary>
    Private Sub 再帰的辺検索(ByRef 辺検索済み() As Boolean, ByRef 対象線id As Integer, ByVal Is全選択 As Boolean, ByVal IsReset As Boolean)
        If 辺検索済み.Count - 1 < 対象線id OrElse 対象線id < 0 OrElse 辺検索済み(対象線id) = Not (IsReset) Then Exit Sub

        With GP.線2D_arr(対象線id)
            辺検索済み(対象線id) = Not (IsReset)

            ' A line counts as connected when one of its end points is one of this line's end
            ' points.
            Dim 接続線list As List(Of 線2D_class) = GP.線2D_arr.FindAll(Function(x) x.点index_共有している(.起点Index) OrElse x.点index_共有している(.終点Index))
            接続線list.Remove(GP.線2D_arr(対象線id))
            For Each 接続線 In 接続線list
                With 接続線
                    ' The neighbour's index is found by reference. Isolated neighbours are entered
                    ' only when Is全選択 is True.
                    Dim n2 As Integer = GP.線2D_arr.FindIndex(Function(x) x Is 接続線)
                    If n2 >= 0 Then
                        If Is全選択 OrElse Not (GP.Is孤立線(n2)) Then
                            再帰的辺検索(辺検索済み, n2, Is全選択, IsReset)
                        End If
                    End If
                End With
            Next
        End With


    End Sub

End Class
