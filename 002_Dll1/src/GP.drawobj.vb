' Draws one complete frame of the editor into the OpenGL control glc, then swaps buffers and shows
' the frame rate. It first draws the background image and its outline with the camera transform
' and pan set aside, then restores them for the model passes: light sphere, straight and Bezier
' lines, handle points, polygons and Lips shapes grouped by texture, and the hovered excluded
' face. After the guide lines and highlights, it swaps to the identity transform a second time for
' screen-space overlays, so Mat4_viewProjection and pan are saved and restored twice per call.
' Hover and selection state decide colour, line width and buckets. The running face counter is
' shared by the polygon and Lips passes, so a hovered face ID counts across both lists.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Input
Imports System.Windows.Threading

Partial Public Class GP

    ''' <summary>
    ''' Control moves with GoTo labels: with no lines or lines hidden it jumps to the point pass,
    ''' and with wireframe checked it skips every polygon and Lips pass. Each pass gathers vertex
    ''' floats into lists first and then makes one draw call per bucket.
    ''' </summary>
    Public Shared Sub drawobj()
        Dim 性能限界Mstr As String = ""
        ' Returning here also skips SwapBuffers, so the last finished frame stays on screen while
        ' resizing.
        If IsResize完了 = False Then Exit Sub 'リサイズ中は描画抑止

        ' get限界性能 gives a code: 1 selects the line-limit message and 2 the handle-point-limit
        ' message. Any other value selects an empty string, which clears the label at the end of
        ' the method.
        Dim 性能限界情報 As Integer = get限界性能()
        Select Case 性能限界情報
            Case 1
                性能限界Mstr = ("線登録数の限界に達しました。")
            Case 2
                性能限界Mstr = ("ＨＰ登録数の限界に達しました。")
            Case Else
                性能限界Mstr = ""
        End Select

        ' Measures the time from here until after SwapBuffers, and the frame rate shown at the end
        ' comes from this.
        Dim sw2 As New Stopwatch
        sw2.Reset()
        sw2.Start()

        ' Set to -1 before the background pass and again before the model pass.
        shaderProg = -1

        ' The three-argument FromArgb makes an opaque colour, so any alpha in the setting is
        ' ignored.
        Dim CC1 As System.Drawing.Color = System.Drawing.Color.FromArgb(
                                             設定０.背景色.Color.R, 設定０.背景色.Color.G, 設定０.背景色.Color.B)
        GL.ClearColor(CC1)
        ' Colour and depth are both cleared each frame, so nothing from the previous frame takes
        ' part in depth tests.
        GL.Clear(ClearBufferMask.ColorBufferBit Or ClearBufferMask.DepthBufferBit)
        ' Always lets the background pass draw regardless of depth. The DepthMask/DepthFunc calls
        ' after this pass restore depth writes and Less for the model.
        GL.DepthFunc(DepthFunction.Always)

        'キャンバス移動量・拡大率を一旦クリア
        Dim bk_Mat4_viewProjection As Matrix4 = Mat4_viewProjection
        ' The camera matrix and pan are saved and replaced with identity and zero, so the
        ' background quad coordinates in v_position_g are used without the model camera. Both are
        ' put back right after the background pass.
        Dim bk_pan As Point = pan
        Mat4_viewProjection = Matrix4.Identity
        pan = New Point(0, 0)

        ' f背景色下地 asks for the two-rectangle outline around the background image. f色 is its inner
        ' colour: SlateGray by default, LightGray over a dark image.
        Dim f背景色下地 As Boolean = False
        Dim f色 As SolidColorBrush = Brushes.SlateGray

        ' Cursor order is loupe when the zoom key is held, then spuit, then default. Hovering the
        ' background image below can replace it with a move or resize cursor.
        If IsZoomKeyPushed Then
            glc.Cursor = cursor_loupe
        Else
            If IsSpuitMode Then
                glc.Cursor = cursor_spuit
            Else
                glc.Cursor = Cursors.Default
            End If
        End If


        '背景画像表示       
        If 背景テクスチャー番号 > 0 Then
            ' The background quad is drawn only for a texture number above zero. The outline is
            ' drawn on top of it.
            draw2D四角形(v_position_g, v_uv_g, 背景テクスチャー番号)
            Dim 背景明度 As Single
            If 背景画像TB IsNot Nothing Then
                If 背景画像TB.Visibility = Visibility.Visible Then
                    ' Both lookups match Item1 to the background texture number and use Item4 as
                    ' brightness. A cover entry wins over the plain entry unless the cover is
                    ' listed as hidden.
                    Dim TXcover As Tuple(Of Integer, String, Boolean, Single) = 登録テクスチャー_カバー.Find(Function(c) c.Item1 = 背景テクスチャー番号)
                    Dim TX As Tuple(Of Integer, String, Boolean, Single) = 登録テクスチャー.Find(Function(c) c.Item1 = 背景テクスチャー番号)
                    'カバー非表示設定なら
                    If 登録テクスチャー_カバー非表示要素.Contains(背景テクスチャー番号) Then
                        TXcover = Nothing
                    End If
                    背景明度 = If(TX Is Nothing, 0, TX.Item4)
                    背景明度 = If(TXcover Is Nothing, 背景明度, TXcover.Item4)
                    ' If neither entry is found, brightness is 0, so the outline is forced.
                    ' Example: plain 0.7 with a visible cover of 0.3 gives 0.3, which is below 0.4
                    ' and selects the LightGray outline.
                    If 背景明度 < 0.4 Then
                        '背景に薄いところなら、下地を作りキャンバスを見やすくする(円形ハンドルが見えづらい）
                        f背景色下地 = True
                        f色 = Brushes.LightGray
                    End If
                End If
            End If

            ' Hovering the image body or one of its handles also forces the outline, whatever the
            ' brightness.
            If マウスが乗ったObj.IsValid Then
                If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.背景画像 Then
                    glc.Cursor = Cursors.SizeAll
                    f背景色下地 = True
                Else
                    If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.背景画像ハンドルポイント Then
                        '反転処理
                        Dim Rev As Integer = 1
                        ' Rev flips once for each mirrored axis: vertex 1 to the right of vertex 0
                        ' flips x, and vertex 1 below vertex 2 flips y. Mirroring both gives Rev =
                        ' 1 again, so the diagonal cursors swap only when one axis is mirrored.
                        If v_position_g(2) > v_position_g(0) Then Rev = Rev * -1
                        If v_position_g(3) < v_position_g(5) Then Rev = Rev * -1
                        ' IDs 5, 10 and 6, 9 are the two corner pairs and take diagonal cursors.
                        ' IDs 4, 8 take vertical resize and 1, 2 horizontal resize. Any other
                        ' handle ID leaves the cursor and outline unchanged.
                        Select Case マウスが乗ったObj.ID
                            Case 5, 10
                                If Rev > 0 Then
                                    glc.Cursor = Cursors.SizeNWSE
                                Else
                                    glc.Cursor = Cursors.SizeNESW
                                End If
                                f背景色下地 = True
                            Case 6, 9
                                If Rev > 0 Then
                                    glc.Cursor = Cursors.SizeNESW
                                Else
                                    glc.Cursor = Cursors.SizeNWSE
                                End If
                                f背景色下地 = True
                            Case 4, 8
                                glc.Cursor = Cursors.SizeNS
                                f背景色下地 = True
                            Case 1, 2
                                glc.Cursor = Cursors.SizeWE
                                f背景色下地 = True
                        End Select
                    End If
                End If
            End If

            If f背景色下地 = True Then
                ' v_position_g holds x,y pairs for the four quad corners in order 0 to 3.
                Dim v0 As New Point(v_position_g(0), v_position_g(1))
                Dim v1 As New Point(v_position_g(2), v_position_g(3))
                Dim v2 As New Point(v_position_g(4), v_position_g(5))
                Dim v3 As New Point(v_position_g(6), v_position_g(7))
                ' The first four segments form the white outer rectangle at z = 0, on edges v1-v0,
                ' v2-v3, v1-v2 and v0-v3.
                Dim 背景色下地用data As New List(Of Single)
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v1.X), CSng(v1.Y), 0), New Point3DUser(CSng(v0.X), CSng(v0.Y), 0), Brushes.White, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v2.X), CSng(v2.Y), 0), New Point3DUser(CSng(v3.X), CSng(v3.Y), 0), Brushes.White, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v1.X), CSng(v1.Y), 0), New Point3DUser(CSng(v2.X), CSng(v2.Y), 0), Brushes.White, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v0.X), CSng(v0.Y), 0), New Point3DUser(CSng(v3.X), CSng(v3.Y), 0), Brushes.White, 1, 0, False))
                ' 距離 is the larger of 2/width and 2/height of the cached viewport, because the
                ' identity transform spans 2 units across it. Example: 800x600 gives max(0.0025,
                ' 0.00333) = 0.00333. The four f色 segments below are the same edges shifted by
                ' this amount in x and y.
                Dim 距離 As Double = Math.Max(2 / Mat4_Viewport(2), 2 / Mat4_Viewport(3))
                '内線

                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v1.X - 距離), CSng(v1.Y + 距離), 0), New Point3DUser(CSng(v0.X + 距離), CSng(v0.Y + 距離), 0), f色, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v2.X - 距離), CSng(v2.Y - 距離), 0), New Point3DUser(CSng(v3.X + 距離), CSng(v3.Y - 距離), 0), f色, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v1.X - 距離), CSng(v1.Y + 距離), 0), New Point3DUser(CSng(v2.X - 距離), CSng(v2.Y - 距離), 0), f色, 1, 0, False))
                背景色下地用data.AddRange(makeLineData_直線(New Point3DUser(CSng(v0.X + 距離), CSng(v0.Y + 距離), 0), New Point3DUser(CSng(v3.X + 距離), CSng(v3.Y - 距離), 0), f色, 1, 0, False))

                ' Both rectangles go out in one call with width 1.
                draw3D直線(背景色下地用data.ToArray, 1)
            End If
        End If
        Mat4_viewProjection = bk_Mat4_viewProjection
        pan = bk_pan
        shaderProg = -1
        ' Depth writes are on again and the test is Less, so model geometry hides by depth while
        ' the background drawn with Always stays behind it.
        GL.DepthMask(True)
        GL.DepthFunc(DepthFunction.Less)

        'ポリゴン表示
        If MainW_CB_Isメッシュ描画.IsChecked Then
            ' The mesh checkbox switches every later polygon fill to outlines, for front and back
            ' faces.
            GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Line) 'Line
        Else
            GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Fill) 'Fill
        End If
        ' A viewport height of 0 means it was never read, so it is fetched from GL once and cached
        ' in Mat4_Viewport.
        If Mat4_Viewport(3) = 0 Then GL.GetInteger(GetPName.Viewport, Mat4_Viewport)
        '光源
        If MainW_CB_Is光源表示.IsChecked Then
            ' A third argument of 1 draws the soft sphere that marks the light as hovered.
            Dim dt1 As New List(Of Single)
            Dim マウスカーソル上に柔らかな球 As Integer = 0
            If マウスが乗ったObj.IsValid Then
                If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.光源 Then
                    マウスカーソル上に柔らかな球 = 1
                End If
            End If
            ' uprojectLIB's matrices are synced before projecting, because _2D投影 uses them.
            uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
            uprojectLIB.Mat4__Viewport = Mat4_Viewport
            ' The sphere size is 20 divided by the screen-x distance between 注視点 and the point
            ' from ハンドルポイント移動(1, 1, -1, False). A larger projected spread gives a smaller value.
            ' Example: 40 px apart gives 0.5.
            Dim p As Double = uprojectLIB._2D投影(注視点, pan).X
            Dim p1 As Double = uprojectLIB._2D投影(ハンドルポイント移動(1, 1, -1, False), pan).X
            dt1.AddRange(球表現配列に(光源位置, CSng((1 / Math.Abs((p1 - p))) * 20), マウスカーソル上に柔らかな球, False).ToArray)
            drawSphere(dt1.ToArray) 'Call
        End If

        '線表示
        Dim i1 As Integer
        ' Nothing to draw, or lines hidden, skips straight to the point pass.
        If 線2D_arr.Count < 1 Then GoTo 画面移動後の再描画
        If MainW_CB_Is線表示.IsChecked = False Then GoTo 画面移動後の再描画
        ' Eight buckets split straight from Bezier and, for each, normal, limited (selected or
        ' block-selected), mouse-over and excluded (DEL). Each bucket is drawn later with its own
        ' width and dash style.
        Dim p限定除外obj As New List(Of Single)
        Dim p限定obj As New List(Of Single)
        Dim p通常obj As New List(Of Single)
        Dim pマウスオーバーobj As New List(Of Single)
        Dim p限定除外obj_ベジエ As New List(Of Single)
        Dim p限定obj_ベジエ As New List(Of Single)
        Dim p通常obj_ベジエ As New List(Of Single)
        Dim pマウスオーバーobj_ベジエ As New List(Of Single)
        Dim bufp As List(Of Single) = Nothing
        Dim p始点 As Point3DUser
        Dim p終点 As Point3DUser
        Dim Col As SolidColorBrush
        '背景色解除   
        Dim bgc As Color
        ' A new Random each frame means block-highlighted lines get new colours on every redraw.
        Dim rand As Random = New Random
        i1 = 0
        ' i1 counts every line, skipped ones included, so it stays equal to the list index that a
        ' hovered line's ID is compared with.
        For Each l As 線2D_class In 線2D_arr
            ' Lines whose start, end or (for Bezier) control index lies outside ハンドルポイント are not
            ' drawn.
            If l.起点Index < 0 OrElse l.起点Index > ハンドルポイント.Count - 1 Then GoTo 次の線
            If l.終点Index < 0 OrElse l.終点Index > ハンドルポイント.Count - 1 Then GoTo 次の線
            If l.type1 = 線2DType1.ベジエ AndAlso
               (l.制御点Index < 0 OrElse l.制御点Index > ハンドルポイント.Count - 1) Then GoTo 次の線
            p始点 = ハンドルポイント(l.起点Index).point_3D
            p終点 = ハンドルポイント(l.終点Index).point_3D

            ' Base colour: locked is gray, otherwise the model or auxiliary line colour from the
            ' settings. DEL green and then selected red override it, so red wins when both are
            ' set.
            If l.IsLocked Then
                Col = Brushes.Gray
            Else
                If l.type2 = 線2DType2.通常 Then
                    Col = 設定０.モデル線_表示色
                Else
                    Col = 設定０.補助線_表示色
                End If
            End If

            ' A hovered line keeps its base colour and only moves to the width-7 bucket. The
            ' selection colours below are not applied to it.
            If (マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.線) And マウスが乗ったObj.ID = i1 Then '線カーソルが乗ってる時
                If l.type1 = 線2DType1.直線 Then
                    bufp = pマウスオーバーobj
                Else
                    bufp = pマウスオーバーobj_ベジエ
                End If
            Else
                If l.IsDELSelect Then Col = Brushes.DarkGreen
                If l.IsSelected Then Col = Brushes.Red
                ' When the background panel exists but is hidden, a block-selected line is marked
                ' Pink. The bucket chosen here is then replaced by the DEL or selected/block
                ' choice below, which picks the same limited bucket unless the line is also DEL.
                If 背景画像TB IsNot Nothing Then
                    If 背景画像TB.IsVisible = False AndAlso l.IsBLKSelect Then
                        '背景色解除なら
                        Col = Brushes.Pink
                        If l.type1 = 線2DType1.直線 Then
                            bufp = p限定obj
                        Else
                            bufp = p限定obj_ベジエ
                        End If
                    End If
                End If

                If l.IsDELSelect Then
                    If l.type1 = 線2DType1.直線 Then
                        bufp = p限定除外obj
                    Else
                        bufp = p限定除外obj_ベジエ
                    End If
                Else
                    If l.IsSelected OrElse l.IsBLKSelect Then
                        If l.type1 = 線2DType1.直線 Then
                            bufp = p限定obj
                        Else
                            bufp = p限定obj_ベジエ
                        End If
                    Else
                        If l.type1 = 線2DType1.直線 Then
                            bufp = p通常obj
                        Else
                            bufp = p通常obj_ベジエ
                        End If
                    End If
                End If
            End If
            ' Is compares references, so only the Pink brush set above triggers this. The marker
            ' is swapped for an opaque random colour built from three random bytes.
            If Col Is Brushes.Pink Then
                Dim bk(2) As Byte
                rand.NextBytes(bk)
                bgc.R = bk(0) : bgc.G = bk(1) : bgc.B = bk(2) : bgc.A = 255
                Col = New SolidColorBrush(bgc)
            End If
            ' Straight lines in the excluded bucket are built as dashed data, and every other
            ' straight line as a solid width-1 segment.
            If l.type1 = 線2DType1.直線 Then
                If bufp Is p限定除外obj Then
                    bufp.AddRange(makeLineData_直線破線(p始点, p終点, Col))
                Else
                    bufp.AddRange(makeLineData_直線(p始点, p終点, Col, 1, 0, False))
                End If
            Else
                If l.制御点Index < 0 OrElse l.制御点Index > ハンドルポイント.Count - 1 Then GoTo 次の線
                ' The control point is the middle argument, between start and end.
                Dim p2D制御点 As Point3DUser = ハンドルポイント(l.制御点Index).point_3D
                ' Both branches build the same data. Excluded curves get their dashed look from
                ' the True passed to drawLineTess for p限定除外obj_ベジエ below.
                If bufp Is p限定除外obj_ベジエ Then
                    bufp.AddRange(makeLineData_ベジエ(p始点, p2D制御点, p終点, Col, 1, 0, False))
                Else
                    bufp.AddRange(makeLineData_ベジエ(p始点, p2D制御点, p終点, Col, 1, 0, False))
                End If
            End If
次の線:
            ' Reached for skipped lines too, keeping i1 aligned with the list index.
            i1 = i1 + 1
        Next
        ' Draw order is normal, limited, hover, then excluded. The widths are 1, 3, 7 and 3. Only
        ' the excluded Bezier call passes True to drawLineTess.
        draw3D直線(p通常obj.ToArray, 1)
        draw3D直線(p限定obj.ToArray, 3)
        draw3D直線(pマウスオーバーobj.ToArray, 7)
        draw3D直線破線(p限定除外obj.ToArray, 3)
        drawLineTess(p通常obj_ベジエ.ToArray, 1, False)
        drawLineTess(p限定obj_ベジエ.ToArray, 3, False)
        drawLineTess(pマウスオーバーobj_ベジエ.ToArray, 7, False)
        drawLineTess(p限定除外obj_ベジエ.ToArray, 3, True)

画面移動後の再描画:

        '点表示（球表示は無い）
        Dim arr_点表示 As New List(Of Tuple(Of Point3DUser, Byte, Integer)) 'Integer=マウスが乗ってる時の色取得
        ' i is the handle-point index stored as the third tuple item. Locked points still advance
        ' it so it stays equal to the list position.
        Dim i As Integer

        If MainW_CB_Is点表示.IsChecked Then
            ' In marked-only mode, every mark is cleared first, then the start, end and control
            ' points of selected lines are marked. So only points of currently selected lines are
            ' shown.
            If MainW_CB_Isマーク線のみ点表示.IsChecked Then
                For Each f In ハンドルポイント
                    f.Isマーク = False
                Next
                For Each l In 線2D_arr
                    If l.IsSelected = False Then Continue For
                    ' Lines with an out-of-range index are skipped, as in the line drawing above.
                    If l.起点Index < 0 OrElse l.起点Index > ハンドルポイント.Count - 1 Then Continue For
                    If l.終点Index < 0 OrElse l.終点Index > ハンドルポイント.Count - 1 Then Continue For
                    If l.type1 = 線2DType1.ベジエ AndAlso
                       (l.制御点Index < 0 OrElse l.制御点Index > ハンドルポイント.Count - 1) Then Continue For
                    ハンドルポイント(l.起点Index).Isマーク = True
                    ハンドルポイント(l.終点Index).Isマーク = True
                    If l.type1 = 線2DType1.ベジエ Then
                        ハンドルポイント(l.制御点Index).Isマーク = True
                    End If
                Next
                i = 0
                ' Locked points are skipped in both modes, so the Byte stored in the tuple is
                ' always 0 here.
                For Each p In ハンドルポイント '機能拡大のため要素計算は一度ここに
                    If p.IsLocked > 0 Then
                        i = i + 1
                        Continue For
                    End If
                    If p.Isマーク = False Then
                        i = i + 1
                        Continue For
                    End If
                    arr_点表示.Add(New Tuple(Of Point3DUser, Byte, Integer)(p.point_3D, p.IsLocked, i))
                    i = i + 1
                Next
            Else
                i = 0
                For Each p In ハンドルポイント '機能拡大のため要素計算は一度ここに
                    If p.IsLocked > 0 Then
                        i = i + 1
                        Continue For
                    End If
                    arr_点表示.Add(New Tuple(Of Point3DUser, Byte, Integer)(p.point_3D, p.IsLocked, i))
                    i = i + 1
                Next
            End If
            ' While a line is being added, the follow point is shown with index -1 so it never
            ' matches a real handle. Its position is the one computed by the rubber-band step
            ' further down in the previous frame.
            If 操作モード = 操作モードType.ベジエ曲線追加 OrElse 操作モード = 操作モードType.直線追加 Then
                arr_点表示.Add(New Tuple(Of Point3DUser, Byte, Integer)(追従ポイント, 0, -1))
            End If
            drawハンドルポイント(arr_点表示, False, 18)
        End If

        'ワイヤーフレーム表示（ポリゴン）   
        '塗り表示（ポリゴン）
        If MainW_CB_Isワイヤーフレーム表示.IsChecked Then GoTo 外形描画
        ' Each t-list is indexed directly by texture number, so textured faces need a number below
        ' OpenGL_最大テクスチャー数. Numbers of 200 or more mean a single colour and go to the flat lists.
        ' Triangles feed the plain lists and quads the 限定 lists, while all-straight faces go to
        ' the 補助 lists.
        Dim t多角形表示 As List(Of List(Of Single)) = New List(Of List(Of Single))()
        Dim t多角形表示補助 As List(Of List(Of Single)) = New List(Of List(Of Single))()
        Dim t限定多角形表示 As List(Of List(Of Single)) = New List(Of List(Of Single))()
        Dim t限定多角形表示補助 As List(Of List(Of Single)) = New List(Of List(Of Single))()

        Dim 多角形表示 As New List(Of Single)
        Dim 多角形表示補助 As New List(Of Single)
        Dim 限定多角形表示 As New List(Of Single)
        Dim 限定多角形表示補助 As New List(Of Single)

        Dim 色1 As Integer
        Dim i3 As Integer

        For i4 As Integer = 0 To OpenGL_最大テクスチャー数 - 1
            t多角形表示.Add(New List(Of Single)())
            t多角形表示補助.Add(New List(Of Single)())
            t限定多角形表示.Add(New List(Of Single)())
            t限定多角形表示補助.Add(New List(Of Single)())
        Next

        色1 = &HFF0000 Or &H8800 Or &HFF
        ' Colours are packed as R*65536 + G*256 + B. This value is &HFF88FF, the hover highlight.
        ' 色1 is not reset for each face, so a later face can carry the value set for an earlier
        ' one.
        i3 = 0
        Dim bl0 As Boolean
        ' i3 is not reset before the Lips pass, so a hovered face ID counts through this list and
        ' then continues into the Lips list. Example: with 5 polygons, the first Lips shape has ID
        ' 5.
        For Each tx As 多角形表現Class In 組み合わせテストClass.多角形表現list
            ' When the force-display panel is visible and names this face's vertex string, the
            ' face is highlighted and drawn even if Is表示 is False.
            If 多角形解除TB IsNot Nothing Then
                If 多角形解除TB.IsVisible Then
                    If 多角形解除TB.多角形強制表示str = tx.頂点str Then
                        bl0 = True
                        GoTo 多角形強制表示
                    End If
                End If
            End If
            If tx.Is表示 = False Then GoTo 次の多角形
            If ((マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面) And マウスが乗ったObj.ID = i3) Then
                色1 = &HFF0000 Or &H8800 Or &HFF
                bl0 = True
            Else
                bl0 = False
                ' Preview hover gives &HF08080. A locked face in lock preview is checked
                ' afterwards, so &H508080 wins when both apply.
                If tx.Isテクスチャー選択中 AndAlso テクスチャー編集TB.Isプレビュー画面MouseOn = True Then
                    色1 = &HF00000 Or &H8000 Or &H80
                    bl0 = True
                End If
                If tx.IsLocked AndAlso テクスチャー編集TB.IsプレビューLock Then
                    色1 = &H500000 Or &H8000 Or &H80
                    bl0 = True
                End If
            End If
多角形強制表示:

            ' Only faces with 3 or 4 corners produce data, and any other corner count is left out.
            If tx.角数 = 3 Then
                If tx.Is全て直線 Then
                    If tx.テクスチャー番号 < 200 Then
                        bufp = 直線多角形から頂点配列に(tx, 色1, False, bl0, True)
                        If bufp IsNot Nothing Then
                            t多角形表示補助(tx.テクスチャー番号).AddRange(bufp)
                        End If
                    Else
                        Dim 単色 As Color = tx.テクスチャー単色.Color
                        ' Example: R=10, G=20, B=30 packs to 655360 + 5120 + 30 = 660510. A
                        ' highlighted face uses 色1 instead.
                        Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                        If bl0 Then 単色値 = 色1
                        bufp = 直線多角形から頂点配列に(tx, 単色値, False, bl0, False)
                        If bufp IsNot Nothing Then
                            多角形表示補助.AddRange(bufp)
                        End If
                    End If
                Else
                    If tx.テクスチャー番号 < 200 Then
                        bufp = 多角形から頂点配列に(tx, 色1, False, bl0, True)
                        If bufp IsNot Nothing Then
                            t多角形表示(tx.テクスチャー番号).AddRange(bufp)
                        End If
                    Else
                        Dim 単色 As Color = tx.テクスチャー単色.Color
                        Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                        If bl0 Then 単色値 = 色1
                        bufp = 多角形から頂点配列に(tx, 単色値, True, bl0, False)
                        If bufp IsNot Nothing Then
                            多角形表示.AddRange(bufp)
                        End If
                    End If
                End If
            End If

            ' Quads follow the same split as triangles but feed the 限定 lists, which are drawn with
            ' drawrect and drawQuadPolygon.
            If tx.角数 = 4 Then
                If tx.Is全て直線 Then
                    If tx.テクスチャー番号 < 200 Then
                        bufp = 直線多角形から頂点配列に(tx, 色1, False, bl0, True) '_________________4点
                        If bufp IsNot Nothing Then
                            t限定多角形表示補助(tx.テクスチャー番号).AddRange(bufp)
                        End If
                    Else
                        Dim 単色 As Color = tx.テクスチャー単色.Color
                        Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                        If bl0 Then 単色値 = 色1
                        bufp = 直線多角形から頂点配列に(tx, 単色値, False, bl0, False) '_________________4点
                        If bufp IsNot Nothing Then
                            限定多角形表示補助.AddRange(bufp)
                        End If
                    End If
                Else
                    If tx.テクスチャー番号 < 200 Then
                        bufp = 多角形から頂点配列に(tx, 色1, False, bl0, True) '_________________4点
                        If bufp IsNot Nothing Then
                            t限定多角形表示(tx.テクスチャー番号).AddRange(bufp)
                        End If
                    Else
                        Dim 単色 As Color = tx.テクスチャー単色.Color
                        Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                        If bl0 Then 単色値 = 色1
                        bufp = 多角形から頂点配列に(tx, 単色値, True, bl0, False) '_________________4点
                        If bufp IsNot Nothing Then
                            限定多角形表示.AddRange(bufp)
                        End If
                    End If
                End If

            End If
次の多角形:
            i3 = i3 + 1
        Next

        ' Each textured batch passes i1 + 1 as its texture argument, while the single-colour batch
        ' passes 1. The flat-list calls run even when their lists are empty.
        For i1 = 0 To t多角形表示.Count - 1
            If t多角形表示(i1).Count > 0 Then
                drawtri(t多角形表示(i1).ToArray, i1 + 1)
            End If
        Next

        drawtri(多角形表示.ToArray, 1)

        For i1 = 0 To t限定多角形表示.Count - 1
            If t限定多角形表示(i1).Count > 0 Then
                drawrect(t限定多角形表示(i1).ToArray, i1 + 1)
            End If
        Next

        drawrect(限定多角形表示.ToArray, 1)

        For i1 = 0 To t多角形表示補助.Count - 1
            If t多角形表示補助(i1).Count > 0 Then
                drawtriPolygon(t多角形表示補助(i1).ToArray, i1 + 1)
            End If
        Next

        drawtriPolygon(多角形表示補助.ToArray, 1)

        For i1 = 0 To t限定多角形表示補助.Count - 1
            If t限定多角形表示補助(i1).Count > 0 Then
                drawQuadPolygon(t限定多角形表示補助(i1).ToArray, i1 + 1)
            End If
        Next

        drawQuadPolygon(限定多角形表示補助.ToArray, 1)

        ' The excluded-face overlay runs only when a face is hovered and its ID除外 is non-empty.
        ' Otherwise it jumps to the Lips pass.
        If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
            If マウスが乗ったObj.ID除外 <> "" Then GoTo 除外表示1
        End If
        GoTo 除外表示2
除外表示1:
        ' All lists are emptied and rebuilt, and only the excluded face whose vertex string equals
        ' ID除外 is added. It is drawn over the normal pass in &HFFFF44.
        If 組み合わせテストClass.多角形表現list_被除外.Count > 0 Then
            t多角形表示補助.Clear()
            t多角形表示.Clear()
            多角形表示補助.Clear()
            多角形表示.Clear()
            t限定多角形表示補助.Clear()
            限定多角形表示補助.Clear()
            t限定多角形表示.Clear()
            限定多角形表示.Clear()

            For i4 As Integer = 0 To OpenGL_最大テクスチャー数 - 1
                t多角形表示補助.Add(New List(Of Single)())
                t多角形表示.Add(New List(Of Single)())
                t限定多角形表示補助.Add(New List(Of Single)())
                t限定多角形表示.Add(New List(Of Single)())
            Next

            色1 = &HFF0000 Or &HFF00 Or &H44
            ' bl0 is always True for the faces that get past the check below, so solid faces also
            ' take the highlight colour.
            For Each tx As 多角形表現Class In 組み合わせテストClass.多角形表現list_被除外
                If マウスが乗ったObj.ID除外 = tx.頂点str Then
                    bl0 = True
                Else
                    Continue For
                End If

                If tx.角数 = 3 Then
                    If tx.Is全て直線 Then
                        If tx.テクスチャー番号 < 200 Then
                            bufp = 直線多角形から頂点配列に(tx, 色1, False, bl0, True)
                            If bufp IsNot Nothing Then
                                t多角形表示補助(tx.テクスチャー番号).AddRange(bufp)
                            End If
                        Else
                            Dim 単色 As Color = tx.テクスチャー単色.Color
                            Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                            If bl0 Then 単色値 = 色1
                            bufp = 直線多角形から頂点配列に(tx, 単色値, False, bl0, False)
                            If bufp IsNot Nothing Then
                                多角形表示補助.AddRange(bufp)
                            End If
                        End If
                    Else
                        If tx.テクスチャー番号 < 200 Then
                            bufp = 多角形から頂点配列に(tx, 色1, False, bl0, True)
                            If bufp IsNot Nothing Then
                                t多角形表示(tx.テクスチャー番号).AddRange(bufp)
                            End If
                        Else
                            Dim 単色 As Color = tx.テクスチャー単色.Color
                            Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                            If bl0 Then 単色値 = 色1
                            bufp = 多角形から頂点配列に(tx, 単色値, True, bl0, False)
                            If bufp IsNot Nothing Then
                                多角形表示.AddRange(bufp)
                            End If
                        End If
                    End If
                End If

                If tx.角数 = 4 Then
                    If tx.Is全て直線 Then
                        If tx.テクスチャー番号 < 200 Then
                            bufp = 直線多角形から頂点配列に(tx, 色1, False, bl0, True)    '_________________4点
                            If bufp IsNot Nothing Then
                                t限定多角形表示補助(tx.テクスチャー番号).AddRange(bufp)
                            End If
                        Else
                            Dim 単色 As Color = tx.テクスチャー単色.Color
                            Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                            If bl0 Then 単色値 = 色1
                            bufp = 直線多角形から頂点配列に(tx, 単色値, False, bl0, False)  '_________________4点

                            If bufp IsNot Nothing Then
                                限定多角形表示補助.AddRange(bufp)
                            End If
                        End If

                    Else
                        If tx.テクスチャー番号 < 200 Then
                            bufp = 多角形から頂点配列に(tx, 色1, False, bl0, True)

                            If bufp IsNot Nothing Then
                                t限定多角形表示(tx.テクスチャー番号).AddRange(bufp)
                            End If
                        Else
                            Dim 単色 As Color = tx.テクスチャー単色.Color
                            Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                            If bl0 Then 単色値 = 色1
                            bufp = 多角形から頂点配列に(tx, 単色値, True, bl0, False)
                            If bufp IsNot Nothing Then
                                限定多角形表示.AddRange(bufp)
                            End If
                        End If
                    End If
                End If

            Next

            For i1 = 0 To t多角形表示.Count - 1
                If t多角形表示(i1).Count > 0 Then
                    drawtri(t多角形表示(i1).ToArray, i1 + 1)
                End If
            Next

            drawtri(多角形表示.ToArray, 1)

            For i1 = 0 To t限定多角形表示.Count - 1
                If t限定多角形表示(i1).Count > 0 Then
                    drawrect(t限定多角形表示(i1).ToArray, i1 + 1)
                End If
            Next

            drawrect(限定多角形表示.ToArray, 1)

            For i1 = 0 To t多角形表示補助.Count - 1
                If t多角形表示補助(i1).Count > 0 Then
                    drawtriPolygon(t多角形表示補助(i1).ToArray, i1 + 1)
                End If
            Next

            drawtriPolygon(多角形表示補助.ToArray, 1)

            For i1 = 0 To t限定多角形表示補助.Count - 1
                If t限定多角形表示補助(i1).Count > 0 Then
                    drawQuadPolygon(t限定多角形表示補助(i1).ToArray, i1 + 1)
                End If
            Next

            drawQuadPolygon(限定多角形表示補助.ToArray, 1)
        End If

除外表示2:
        ' The Lips pass reuses t多角形表示 and 多角形表示 after resetting them. Every Lips shape is drawn
        ' with drawrect, whatever its corner count.
        t多角形表示.Clear()
        多角形表示.Clear()
        For i4 As Integer = 0 To OpenGL_最大テクスチャー数 - 1
            t多角形表示.Add(New List(Of Single)())
        Next

        ' Forced display, hiding and highlighting follow the same rules as the polygon pass above.
        For Each tx As Lips型表現Class In 組み合わせテストClass.Lips形表現list
            If 多角形解除TB IsNot Nothing Then
                If 多角形解除TB.IsVisible Then
                    If 多角形解除TB.多角形強制表示str = tx.頂点str Then
                        bl0 = True
                        GoTo 多角形強制表示2
                    End If
                End If
            End If
            If tx.Is表示 = False Then GoTo 次のLips

            ' i3 continues from the polygon pass, so this ID comparison uses the combined index.
            If ((マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面) And マウスが乗ったObj.ID = i3) Then
                色1 = &HFF0000 Or &H8800 Or &HFF
                bl0 = True
            Else
                bl0 = False
                If tx.Isテクスチャー選択中 AndAlso テクスチャー編集TB.Isプレビュー画面MouseOn = True Then
                    色1 = &HF00000 Or &H8000 Or &H80
                    bl0 = True
                End If
                If tx.IsLocked AndAlso テクスチャー編集TB.IsプレビューLock Then
                    色1 = &H500000 Or &H8000 Or &H80
                    bl0 = True
                End If
            End If
多角形強制表示2:

            If tx.テクスチャー番号 < 200 Then
                bufp = Lipsから頂点配列に(tx, 色1, False, bl0, True) '_________________4点
                If bufp IsNot Nothing Then
                    t多角形表示(tx.テクスチャー番号).AddRange(bufp)
                End If
            Else
                Dim 単色 As Color = tx.テクスチャー単色.Color
                Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                If bl0 Then 単色値 = 色1
                bufp = Lipsから頂点配列に(tx, 単色値, True, bl0, False) '_________________4点
                If bufp IsNot Nothing Then
                    多角形表示.AddRange(bufp)
                End If
            End If

次のLips:
            i3 = i3 + 1
        Next
        For i1 = 0 To t多角形表示.Count - 1
            If t多角形表示(i1).Count > 0 Then
                drawrect(t多角形表示(i1).ToArray, i1 + 1)
            End If
        Next
        drawrect(多角形表示.ToArray, 1)

        If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
            If マウスが乗ったObj.ID除外 <> "" Then GoTo 除外表示4
        End If
        GoTo 除外表示3
除外表示4:
        ' Same single-face excluded overlay as for polygons, taken from the excluded Lips list.
        If 組み合わせテストClass.Lips形表現list_被除外.Count > 0 Then
            t多角形表示.Clear()
            多角形表示.Clear()
            For i4 As Integer = 0 To OpenGL_最大テクスチャー数 - 1
                t多角形表示.Add(New List(Of Single)())
            Next

            色1 = &HFF0000 Or &HFF00 Or &H44
            For Each tx As Lips型表現Class In 組み合わせテストClass.Lips形表現list_被除外
                If マウスが乗ったObj.ID除外 = tx.頂点str Then
                    bl0 = True
                Else
                    Continue For
                End If

                If tx.テクスチャー番号 < 200 Then
                    bufp = Lipsから頂点配列に(tx, 色1, False, bl0, True) '_________________4点
                    If bufp IsNot Nothing Then
                        t多角形表示(tx.テクスチャー番号).AddRange(bufp)
                    End If
                Else
                    Dim 単色 As Color = tx.テクスチャー単色.Color
                    Dim 単色値 As Integer = 単色.R * 65536 + 単色.G * 256 + 単色.B
                    If bl0 Then 単色値 = 色1
                    bufp = Lipsから頂点配列に(tx, 単色値, True, bl0, False) '_________________4点
                    If bufp IsNot Nothing Then
                        多角形表示.AddRange(bufp)
                    End If
                End If
            Next
            For i1 = 0 To t多角形表示.Count - 1
                If t多角形表示(i1).Count > 0 Then
                    drawrect(t多角形表示(i1).ToArray, i1 + 1)
                End If
            Next
            drawrect(多角形表示.ToArray, 1)
        End If
        GoTo 除外表示3
外形描画:

除外表示3:
        ' linedata is reused as scratch for every guide-line draw below, and each block clears it
        ' first.
        Dim linedata As New List(Of Point3DUser)
        ' While the SVG output panel exists, the circular handles and axes are left out of the
        ' frame.
        If SVG出力TB IsNot Nothing Then GoTo ScreenShot描画前
        If 円形HPTB IsNot Nothing Then
            If 円形HPTB.Visibility = Visibility.Visible Then 円形ハンドルポイント管理.円形ハンドル描画(False)
        End If
        If MainW_CB_Is軸描画.IsChecked Then
            軸描画()
        End If

ScreenShot描画前:

        ' For each valid Bezier line, a guide segment goes from the midpoint of its start and end
        ' to its control point, in OrangeRed.
        If MainW_CB_Is点表示.IsChecked Then
            linedata.Clear()
            For Each l As 線2D_class In 線2D_arr
                If l.type1 <> 線2DType1.ベジエ Then Continue For
                If l.起点Index < 0 OrElse l.起点Index > ハンドルポイント.Count - 1 Then Continue For
                If l.終点Index < 0 OrElse l.終点Index > ハンドルポイント.Count - 1 Then Continue For
                If l.制御点Index < 0 OrElse l.制御点Index > ハンドルポイント.Count - 1 Then Continue For
                linedata.Add(get中間点3D(ハンドルポイント(l.起点Index).point_3D, ハンドルポイント(l.終点Index).point_3D))
                linedata.Add(ハンドルポイント(l.制御点Index).point_3D)
            Next
            drawLine3D_col4(linedata, False, 0, True, Brushes.OrangeRed, 1, 0.8, False)
        End If

        ' Rubber-band line from the start handle to the mouse. An invalid start index resets the
        ' mode to normal and leaves the method at once.
        If 操作モード = 操作モードType.直線追加 OrElse 操作モード = 操作モードType.ベジエ曲線追加 Then
            Dim p As System.Drawing.Point = マウスポイント_前
            Dim p3d As Point3DUser
            If 追加線起点HP < 0 OrElse 追加線起点HP > ハンドルポイント.Count - 1 Then
                操作モード = 操作モードType.ノーマル
                Exit Sub
            End If
            p3d = ハンドルポイント(追加線起点HP).point_3D
            uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
            uprojectLIB.Mat4__Viewport = Mat4_Viewport
            Dim p2 As Windows.Point = uprojectLIB._2D投影(p3d, pan)
            ' Shift snaps the smaller screen offset to the start point. Example: start (100,100)
            ' and mouse (130,104) give |dx| 30 > |dy| 4, so Y becomes 100 and the band is
            ' horizontal.
            If System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.LeftShift) OrElse System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.RightShift) Then
                If Math.Abs(p2.X - p.X) < Math.Abs(p2.Y - p.Y) Then
                    p.X = CInt(p2.X)
                Else
                    p.Y = CInt(p2.Y)
                End If
            End If
            ' p4 is the screen position of the start moved 10 units, so pixel offsets scale to
            ' model units. Example: if 10 units span 50 px and the mouse is 25 px right, x1 =
            ' 25*10/50 = 5. A near-zero x span ends the method.
            Dim p4 As Windows.Point = uprojectLIB._2D投影(ハンドルポイント移動(10, 10, 追加線起点HP, False), pan)
            If Math.Abs(p4.X - p2.X) < 0.00001 Then Exit Sub
            Dim x1 As Single = CSng((p.X - p2.X) * 10 / (p4.X - p2.X))
            Dim y1 As Single = CSng((p.Y - p2.Y) * 10 / (p4.Y - p2.Y))
            追従ポイント = ハンドルポイント移動(x1, y1, 追加線起点HP, False)
            linedata.Clear()
            linedata.Add(p3d)
            linedata.Add(追従ポイント)

            drawLine3D_col4(linedata, False, 0, False, Brushes.DarkRed, 2, 1, False)
        End If

        ' Points are taken in pairs (i1, i1 + 1), so the list needs an even count.
        For i1 = 0 To 直線描画用端点座標.Count - 1 Step 2
            linedata.Clear()
            linedata.Add(直線描画用端点座標(i1))
            linedata.Add(直線描画用端点座標(i1 + 1))
            ' The fourth argument is True only while the hovered ID equals 13984.
            drawLine3D_col4(linedata, False, 0, If(マウスが乗ったObj.ID = 13984, True, False), Brushes.BlueViolet, 1, 1, False)
        Next

        'ハイライト表示（ハンドルポイント）
        linedata.Clear()
        ' Each highlight takes 8 floats: x, y, z, r, g, b, alpha 1 and 7. An empty set gives
        ' nhi(-1), an empty array.
        For Each p In 点ハイライト表示集合
            linedata.Add(p.Item1)
        Next
        Dim r, g1, b1 As Single
        Dim nhi(8 * 点ハイライト表示集合.Count - 1) As Single

        For i1 = 0 To 点ハイライト表示集合.Count - 1
            nhi(i1 * 8 + 0) = linedata(i1).x
            nhi(i1 * 8 + 1) = linedata(i1).y
            nhi(i1 * 8 + 2) = linedata(i1).z
            ' Item2 = 0 gives blue (0, 0, 0.9), and any other value gives violet (0.6, 0, 0.9).
            If 点ハイライト表示集合(i1).Item2 = 0 Then
                r = 0 : g1 = 0 : b1 = 0.9
            Else
                r = 0.6 : g1 = 0 : b1 = 0.9
            End If
            nhi(i1 * 8 + 3) = r
            nhi(i1 * 8 + 4) = g1
            nhi(i1 * 8 + 5) = b1
            nhi(i1 * 8 + 6) = 1 '透明度
            nhi(i1 * 8 + 7) = 7
        Next
        Dim bfl1 As Boolean = False
        ' The ortho checkbox state is passed to the circle drawer.
        If MainW_CB_IsOrtho.IsChecked Then bfl1 = True
        drawCircle3D_col4(nhi, False, 10, bfl1, False)

        If 組み合わせテストClass.三角形ポリゴンarr.Count > 0 Then
            draw三角形ポリゴン(組み合わせテストClass.三角形ポリゴンarr)
        End If
        ' The camera and pan are set aside again so the selection rectangle and SVG preview use
        ' screen-space coordinates. Depth testing is off for them.
        bk_Mat4_viewProjection = Mat4_viewProjection
        bk_pan = pan
        Mat4_viewProjection = Matrix4.Identity
        pan = New Point(0, 0)
        GL.DepthFunc(DepthFunction.Always) '常に描画
        Dim 破線座標 As List(Of Windows.Point) = 破線描画用線座標
        ' The first two points are opposite corners, and four edges are built from them. Example:
        ' (10,20) and (50,80) give the edges (10,20)-(50,20), (10,20)-(10,80), (50,20)-(50,80) and
        ' (10,80)-(50,80).
        If 破線座標.Count > 1 Then
            Dim bp As New List(Of Single)
            _point2List代入(bp, 破線座標(0), New Point(破線座標(1).X, 破線座標(0).Y))
            _point2List代入(bp, 破線座標(0), New Point(破線座標(0).X, 破線座標(1).Y))
            _point2List代入(bp, New Point(破線座標(1).X, 破線座標(0).Y), New Point(破線座標(1).X, 破線座標(1).Y))
            _point2List代入(bp, New Point(破線座標(0).X, 破線座標(1).Y), New Point(破線座標(1).X, 破線座標(1).Y))
            drawLine2D_col4破線(bp.ToArray, 1)
        End If
        If SVG出力TB IsNot Nothing Then
            If SVG出力TB.Visibility = Visibility.Visible Then SVG出力TB.PV_drawobj()
        End If

        ' Restores the model camera and pan, so later hit tests and the next frame see the real
        ' transform.
        Mat4_viewProjection = bk_Mat4_viewProjection
        pan = bk_pan

        ' The time includes SwapBuffers. Zero elapsed milliseconds make the division infinite,
        ' which is shown as ∞.
        glc.SwapBuffers()
        描画速度fps = 1 / (sw2.ElapsedMilliseconds / 1000)
        Dim ss As String
        If Double.IsInfinity(描画速度fps) Then
            ss = "∞"
        Else
            ' CInt rounds half to even. Example: 16 ms gives 62.5, shown as 62.
            ss = CInt(描画速度fps).ToString()
        End If
        sw2.Stop()
        ' Right-aligns to width 5, so the label reads "   62fps".
        ss = String.Format("{0, 5}", ss)
        MainW_LB14.Header = String.Format("{0}fps", ss)

        ' Shows the limit message from the start of the frame, or clears it when no limit was
        ' reached.
        MainW_LB性能限界情報.Content = 性能限界Mstr
    End Sub

End Class
