' Draws every pickable item of the scene with an integer 埋め込みID and carries out the right-click
' edits on lines, faces and the canvas background. The handlers use マウスが乗ったObj.ID as an index into
' 線2D_arr or into the combined face order, so the numbering in drawobj_pre0 and the lookups in the
' handlers must stay in step. All routines share GP's static state: ハンドルポイント, 線2D_arr and the face
' lists in 組み合わせテストClass. Editing handlers record an undo step through undoRedoClass.addNew before
' they change that state. The line edits end with 組み合わせテストClass.三角形四角形抽出(1) so that faces are
' rebuilt from the changed lines. Option Strict Off lets Double coordinates pass into
' System.Drawing.Point, where they are rounded to whole pixels.
Option Strict Off

Imports OpenTK.Graphics.OpenGL


Partial Public Class GP

    ''' <summary>
    ''' Builds one ID frame. While the background-image editor is shown it draws only that frame's
    ''' quad, edges and corners and returns early; otherwise it draws faces, then circular handles,
    ''' handle points and lines.
    ''' </summary>
    Public Shared Sub drawobj_pre0()

        ' Holds one normalized depth per face, polygons first and then Lips entries. This is the
        ' same order 埋め込みID counts in, so 奥行きリスト(埋め込みID) reads the current face's value.
        Dim 奥行きリスト As List(Of Single) = New List(Of Single)

        GL.ClearColor(OpenTK.Graphics.Color4.Black)
        GL.Clear(ClearBufferMask.ColorBufferBit Or ClearBufferMask.DepthBufferBit)

        ' With Less, an item drawn later covers an earlier one only when it is strictly nearer; at
        ' equal depth the first one stays.
        GL.DepthFunc(DepthFunction.Less)

        Dim 埋め込みID As Integer

        ' SVG output changes the rules below. Hidden and locked faces and locked lines are
        ' included, and faces are filtered by depth instead. The background frame, light sphere,
        ' circular handles and handle points are left out.
        Dim SVG出力flag As Boolean = False
        If SVG出力TB IsNot Nothing Then
            If SVG出力TB.Visibility = System.Windows.Visibility.Visible Then SVG出力flag = True
        End If

        If 背景画像TB IsNot Nothing Then
            If 背景画像TB.Visibility = System.Windows.Visibility.Visible AndAlso Not SVG出力flag Then

                ' View-projection and pan are saved and replaced by identity and zero, so the
                ' corner coordinates in v_position_g are drawn as given. Both are restored before
                ' the early exit.
                Dim Mat4_viewProjection_ As OpenTK.Matrix4
                Mat4_viewProjection_ = GP.Mat4_viewProjection
                Dim pan_ As System.Windows.Point = GP.pan
                Mat4_viewProjection = OpenTK.Matrix4.Identity
                pan = New System.Windows.Point(0, 0)
                ' With depth writes off and DepthFunc Always, each part of the frame draws over
                ' whatever came before, whatever its depth.
                GL.DepthMask(False)
                GL.DepthFunc(DepthFunction.Always)
                GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Fill)

                draw2D四角形(GP.v_position_g, GP.v_uv_g, -1)

                埋め込みID = &HFF0000

                ' v_position_g holds the four corners as x,y pairs at indices 0 to 7.
                Dim p0 As System.Windows.Point = New System.Windows.Point(GP.v_position_g(0), GP.v_position_g(1))
                Dim p1 As System.Windows.Point = New System.Windows.Point(GP.v_position_g(2), GP.v_position_g(3))
                Dim p2 As System.Windows.Point = New System.Windows.Point(GP.v_position_g(4), GP.v_position_g(5))
                Dim p3 As System.Windows.Point = New System.Windows.Point(GP.v_position_g(6), GP.v_position_g(7))
                Dim et0 As List(Of Single) = New List(Of Single)
                ' Each edge ID is &HFF0000 plus one bit: 8 for p1–p0, 4 for p2–p3, 2 for p1–p2 and
                ' 1 for p0–p3.
                et0.AddRange(makeLineData_直線(New Point3DUser(p1.X, p1.Y, 0), New Point3DUser(p0.X, p0.Y, 0), System.Windows.Media.Brushes.Black, 1.0!, 埋め込みID + 8, True))
                et0.AddRange(makeLineData_直線(New Point3DUser(p2.X, p2.Y, 0), New Point3DUser(p3.X, p3.Y, 0), System.Windows.Media.Brushes.Black, 1.0!, 埋め込みID + 4, True))
                et0.AddRange(makeLineData_直線(New Point3DUser(p1.X, p1.Y, 0), New Point3DUser(p2.X, p2.Y, 0), System.Windows.Media.Brushes.Black, 1.0!, 埋め込みID + 2, True))
                et0.AddRange(makeLineData_直線(New Point3DUser(p0.X, p0.Y, 0), New Point3DUser(p3.X, p3.Y, 0), System.Windows.Media.Brushes.Black, 1.0!, 埋め込みID + 1, True))
                draw3D直線(et0.ToArray, 7.0!)

                et0.Clear()
                背景画像ハンドルポイント座標設定2(p1, et0, 埋め込みID + 8 + 2)
                背景画像ハンドルポイント座標設定2(p0, et0, 埋め込みID + 8 + 1)
                背景画像ハンドルポイント座標設定2(p2, et0, 埋め込みID + 4 + 2)
                背景画像ハンドルポイント座標設定2(p3, et0, 埋め込みID + 4 + 1)
                drawCircle3D_col4(et0.ToArray, True, 12, True, True)

                Mat4_viewProjection = Mat4_viewProjection_
                pan = pan_

                ' Faces, lines and points get no ID in this frame while the background frame is
                ' being edited.
                Exit Sub
            End If
        End If

        If MainW_CB_Is光源表示.IsChecked AndAlso Not SVG出力flag Then
            Dim ary As List(Of Single) = New List(Of Single)
            uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
            uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
            ' The radius passed is 20 divided by the horizontal screen distance between the
            ' projected 注視点 and the projected result of ハンドルポイント移動(1, 1, -1, False); 40 px gives
            ' 0.5. uprojectLIB's matrices are set first so that _2D投影 works with this frame's
            ' view.
            ary.AddRange(球表現配列に(光源位置, (1 / Math.Abs(uprojectLIB._2D投影(注視点, pan).X - uprojectLIB._2D投影(ハンドルポイント移動(1, 1, -1, False), pan).X)) * 20, 0, True).ToArray)

            drawSphere(ary.ToArray)
        End If

        ' Despite the names, 最手前面 ends as the largest camera distance and 最奥面 as the smallest,
        ' each measured to a face's first vertex only.
        Dim カメラから最奥面の距離 As Single = Single.MaxValue
        Dim カメラから最手前面の距離 As Single = Single.MinValue

        For Each tp In 組み合わせテストClass.多角形表現list
            Dim dist As Single = getlength3D(カメラ位置, ハンドルポイント(tp.頂点(0)).point_3D)

            If dist > カメラから最手前面の距離 Then
                カメラから最手前面の距離 = dist
            End If
            If dist < カメラから最奥面の距離 Then
                カメラから最奥面の距離 = dist
            End If

            奥行きリスト.Add(dist)
        Next
        For Each tp In 組み合わせテストClass.Lips形表現list
            Dim dist As Single = getlength3D(カメラ位置, ハンドルポイント(tp.頂点(0)).point_3D)

            If dist > カメラから最手前面の距離 Then
                カメラから最手前面の距離 = dist
            End If
            If dist < カメラから最奥面の距離 Then
                カメラから最奥面の距離 = dist
            End If

            奥行きリスト.Add(dist)
        Next
        Dim 差し As Single = カメラから最手前面の距離 - カメラから最奥面の距離

        For i As Integer = 0 To 奥行きリスト.Count - 1
            ' (d − min) / (max − min) is squeezed into 0.02 to 0.97. With min 10, max 30 and d 20,
            ' the value 0.5 becomes 0.02 + 0.5 × 0.95 = 0.495.
            Dim dep_na As Single = (奥行きリスト(i) - カメラから最奥面の距離) / 差し
            dep_na = 0.02 + dep_na * (1 - 0.02 - 0.03)
            奥行きリスト(i) = dep_na
        Next

        ' Faces are left out when wireframe is on outside SVG mode, and also whenever 線2D_arr is
        ' empty.
        If MainW_CB_Isワイヤーフレーム表示.IsChecked = True AndAlso Not SVG出力flag Then
        Else
            If 線2D_arr.Count >= 1 Then
                Dim ar3 As List(Of Single) = New List(Of Single)
                Dim ar4 As List(Of Single) = New List(Of Single)
                埋め込みID = 0
                ' 埋め込みID is the face's position in the combined order of polygons first, then
                ' Lips形表現 entries. It advances even for skipped faces, so it stays aligned with
                ' 奥行きリスト and with the index read by uv調整_画面更新.
                For Each 多角形 In 組み合わせテストClass.多角形表現list
                    ' Outside SVG, hidden faces (Is表示 False, as set by 面右クリック＿非表示) and locked
                    ' faces get no ID. In SVG mode, faces whose normalized depth is below the
                    ' 多角形前後 slider value, which are the ones nearer the camera, are dropped.
                    If Not SVG出力flag AndAlso Not 多角形.Is表示 Then
                    ElseIf Not SVG出力flag AndAlso 多角形.IsLocked Then
                    ElseIf SVG出力flag AndAlso 奥行きリスト.Count > 0 AndAlso 奥行きリスト(埋め込みID) < getSli_多角形前後Value Then
                    Else
                        ' Only 3- and 4-cornered polygons are drawn, batched separately for
                        ' drawtri and drawrect. Other corner counts still use up an ID.
                        If 多角形.角数 = 3 Then
                            Dim ary As List(Of Single) = 多角形から頂点配列に(多角形, 埋め込みID, True, False, True)
                            If ary IsNot Nothing Then ar3.AddRange(ary)
                        End If
                        If 多角形.角数 = 4 Then
                            Dim ary As List(Of Single) = 多角形から頂点配列に(多角形, 埋め込みID, True, False, True)
                            If ary IsNot Nothing Then ar4.AddRange(ary)
                        End If
                    End If
                    埋め込みID += 1
                Next
                For Each teList In 組み合わせテストClass.Lips形表現list
                    If Not SVG出力flag AndAlso Not teList.Is表示 Then
                    ElseIf Not SVG出力flag AndAlso teList.IsLocked Then
                    ElseIf SVG出力flag AndAlso 奥行きリスト.Count > 0 AndAlso 奥行きリスト(埋め込みID) < getSli_多角形前後Value Then
                    Else
                        ' Every Lips entry goes into the quad batch.
                        ar4.AddRange(Lipsから頂点配列に(teList, 埋め込みID, True, False, True))
                    End If
                    埋め込みID += 1
                Next

                drawtri(ar3.ToArray, 1.0!)
                drawrect(ar4.ToArray, 1.0!)

            End If
        End If

        If 円形HPTB IsNot Nothing Then
            If 円形HPTB.Visibility = System.Windows.Visibility.Visible AndAlso Not SVG出力flag Then
                円形ハンドルポイント管理.円形ハンドル描画(True)
            End If
        End If

        Dim ar As List(Of Single) = New List(Of Single)
        Dim ar2 As List(Of Single) = New List(Of Single)
        ' Lines are drawn when 線をつかむ is checked, and always in SVG mode.
        If MainW_CB_Is線をつかむ.IsChecked = False AndAlso Not SVG出力flag Then
        Else
            ' Line values are &H100000 plus the line's index in 線2D_arr, because 埋め込みID also
            ' advances for skipped lines.
            埋め込みID = &H100000

            For Each l2d In 線2D_arr
                ' Locked lines are skipped outside SVG. Lines whose start, end or bezier control
                ' index lies past the end of ハンドルポイント are skipped in every mode, so the lookups
                ' below stay in range.
                If Not SVG出力flag AndAlso l2d.IsLocked Then
                ElseIf l2d.起点Index > ハンドルポイント.Count - 1 Then
                ElseIf l2d.終点Index > ハンドルポイント.Count - 1 Then
                ElseIf l2d.type1 = 線2DType1.ベジエ AndAlso l2d.制御点Index > ハンドルポイント.Count - 1 Then
                Else
                    Dim s3dp As Point3DUser = ハンドルポイント(l2d.起点Index).point_3D
                    Dim e3dp As Point3DUser = ハンドルポイント(l2d.終点Index).point_3D
                    Dim c3dp As Point3DUser

                    ' Straight lines collect in ar and beziers in ar2. Both are drawn only at the
                    ' end of the method.
                    If l2d.type1 = 線2DType1.直線 Then
                        ar.AddRange(makeLineData_直線(s3dp, e3dp, Nothing, 1.0!, 埋め込みID, True))
                    Else
                        c3dp = ハンドルポイント(l2d.制御点Index).point_3D

                        ar2.AddRange(makeLineData_ベジエ(s3dp, c3dp, e3dp, Nothing, 1.0!, 埋め込みID, True))
                    End If
                End If
                埋め込みID = 埋め込みID + 1
            Next
        End If
        ' Handle points are drawn only when 点をつかむ is checked and SVG mode is off.
        If MainW_CB_Is点をつかむ.IsChecked = False OrElse SVG出力flag Then
        Else
            Dim tra As List(Of System.Tuple(Of Point3DUser, Byte, Integer)) = New List(Of Tuple(Of Point3DUser, Byte, Integer))()
            Dim toCameraV As OpenTK.Vector3

            ' In orthographic view each marker moves toward the camera by 1% of カメラ距離(), along the
            ' direction from 注視点 to the camera. Under DepthFunction.Less this keeps a marker from
            ' tying with a face or line at the same spot. Perspective view uses no offset.
            If MainW_CB_IsOrtho.IsChecked Then
                toCameraV = New OpenTK.Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z)
                toCameraV.NormalizeFast()
                toCameraV *= カメラ距離() * 0.01
            Else
                toCameraV = New OpenTK.Vector3(0!, 0!, 0!)
            End If

            ' In mark-only mode the flags are cleared, then set for the endpoints and bezier
            ' control points of selected lines, so only those points are drawn.
            If MainW_CB_Isマーク線のみ点表示.IsChecked Then
                For Each hp In ハンドルポイント
                    hp.Isマーク = False
                Next
                For Each l2d In 線2D_arr
                    If l2d.IsSelected Then
                        ハンドルポイント(l2d.起点Index).Isマーク = True
                        ハンドルポイント(l2d.終点Index).Isマーク = True
                        If l2d.type1 = 線2DType1.ベジエ Then ハンドルポイント(l2d.制御点Index).Isマーク = True
                    End If
                Next
                ' c counts every handle point, skipped or not, so each tuple's third item is the
                ' point's index in ハンドルポイント.
                Dim c As Integer = 0
                For Each hp In ハンドルポイント
                    If hp.IsLocked > 0 OrElse Not hp.Isマーク Then
                    Else
                        Dim point As Point3DUser = hp.point_3D
                        tra.Add(Tuple.Create(New Point3DUser(point.x + toCameraV.X, point.y + toCameraV.Y, point.z + toCameraV.Z), CByte(hp.IsLocked), c))
                    End If
                    c += 1
                Next

            Else
                Dim c As Integer = 0
                For Each hp In ハンドルポイント
                    If hp.IsLocked > 0 Then
                    Else
                        Dim point As Point3DUser = hp.point_3D
                        tra.Add(Tuple.Create(New Point3DUser(point.x + toCameraV.X, point.y + toCameraV.Y, point.z + toCameraV.Z), CByte(hp.IsLocked), c))
                    End If
                    c += 1
                Next
            End If
            drawハンドルポイント(tra, True, 14)
        End If
        ' Lines are drawn last, with width 4; beziers go through drawLineTess.
        draw3D直線(ar.ToArray, 4.0!)
        drawLineTess(ar2.ToArray, 4.0!, False)

    End Sub

    ''' <summary>
    ''' Toggles the hovered line between bezier and straight.
    ''' </summary>
    Public Shared Sub 線右クリック＿線種変更()
        Dim theID As Integer = マウスが乗ったObj.ID
        ' The ID indexes 線2D_arr directly; an out-of-range ID does nothing.
        If theID < 0 OrElse theID > 線2D_arr.Count - 1 Then Exit Sub

        Dim l2d As 線2D_class = GP.線2D_arr(theID)
        Dim limit As Integer

        If l2d.type1 = 線2DType1.ベジエ Then
        Else
            ' Only the change from straight to bezier adds a point, so only that direction checks
            ' the limit. A result of 2 means the point limit.
            limit = get限界性能()
            If limit = 2 Then
                System.Windows.Forms.MessageBox.Show("点登録数が限界に達しています。")
                Exit Sub
            End If
        End If
        ' The undo step is recorded before either change.
        undoRedoClass.addNew(0, 2, 4)

        If l2d.type1 = 線2DType1.ベジエ Then
            l2d.type1 = 線2DType1.直線
            ' Only the line's reference to its control point is dropped; the point itself stays in
            ' ハンドルポイント.
            l2d.制御点Index = -1
        Else
            ' The new control point starts at the 3D midpoint of the line.
            Dim 線の中間p3D As Point3DUser = get中間点3D(ハンドルポイント(l2d.起点Index).point_3D, ハンドルポイント(l2d.終点Index).point_3D)
            Dim hp_inc As ハンドルポイントclass = New ハンドルポイントclass(線の中間p3D, 0)
            ' ハンドルポイント_add returns the new index. Only a value above -1 converts the line.
            limit = ハンドルポイント_add(hp_inc)
            If limit > -1 Then
                l2d.制御点Index = limit
                l2d.type1 = 線2DType1.ベジエ
            End If
        End If
        組み合わせテストClass.三角形四角形抽出(1)
    End Sub

    ''' <summary>
    ''' Splits the hovered line at the mouse point and carries texture settings from faces on that
    ''' line over to the faces rebuilt afterwards.
    ''' </summary>
    Public Shared Sub 線右クリック＿線分割()
        Dim msg As String
        Dim limit As Integer
        limit = get限界性能()
        ' The point limit is also reported when two more points would exceed ハンドルポイント最大数.
        If ハンドルポイント.Count + 2 > ハンドルポイント最大数 Then limit = 2

        ' 1 reports the line limit and 2 the point limit. Any other positive value shows an empty
        ' message and still cancels.
        Select Case limit
            Case 1
                msg = "線登録数が限界に達しています。"
            Case 2
                msg = "点登録数が限界に達しています。"
            Case Else
                msg = ""
        End Select
        If limit > 0 Then
            System.Windows.Forms.MessageBox.Show(msg)
            Exit Sub
        End If

        undoRedoClass.addNew(0, 2, 4)

        Dim theID As Integer = マウスが乗ったObj.ID
        Dim l2d As 線2D_class = GP.線2D_arr(theID)

        ' These are the faces that contain both endpoints, so they gain the split point.
        Dim tequad As List(Of 多角形表現Class) = 組み合わせテストClass.多角形表現list.FindAll(Function(ter) ter.頂点.Contains(l2d.起点Index) AndAlso ter.頂点.Contains(l2d.終点Index))
        Dim telips = 組み合わせテストClass.Lips形表現list.FindAll(Function(ter) ter.頂点.Contains(l2d.起点Index) AndAlso ter.頂点.Contains(l2d.終点Index))

        Dim tequad_copy_str As List(Of Tuple(Of String, 多角形表現Class)) = New List(Of Tuple(Of String, 多角形表現Class))
        Dim telip_copy_str As List(Of Tuple(Of String, Lips型表現Class)) = New List(Of Tuple(Of String, Lips型表現Class))
        Dim newPointIndex As Integer
        ' newPointIndex predicts the split point's index before 線分割 adds it. A bezier split
        ' appends three points with the on-curve point last: with 10 points, mid0 is 10, mid1 is
        ' 11 and the split point is 12. A straight split appends one point, at index 10.
        If l2d.type1 = 線2DType1.ベジエ Then
            newPointIndex = ハンドルポイント.Count + 2
        Else
            newPointIndex = ハンドルポイント.Count
        End If

        For Each ter In tequad
            ' The key is the first three vertices plus the new index, sorted, so a rebuilt face
            ' with the split point can be recognized whatever its vertex order.
            Dim sortedVerts() As Integer = {ter.頂点(0), ter.頂点(1), ter.頂点(2), newPointIndex}
            Array.Sort(sortedVerts)

            tequad_copy_str.Add(Tuple.Create(多角形表裏反転Class.頂点配列toString(sortedVerts), ter))
        Next
        For Each telip In telips
            ' Lips keys are the two endpoints plus the new point.
            Dim sortedVerts() As Integer = {l2d.起点Index, l2d.終点Index, newPointIndex}
            Array.Sort(sortedVerts)
            telip_copy_str.Add(Tuple.Create(多角形表裏反転Class.頂点配列toString(sortedVerts), telip))
        Next
        線分割(theID, マウスポイント0)

        'テクスチャー処理その２。線を分割したときに多角形表現に新しい頂点が加わる。頂点の順序をを無視するとすでにその多角形表現となる頂点の多角形情報がある

        For tc As Integer = 0 To 組み合わせテストClass.多角形表現list.Count - 1
            Dim ter = 組み合わせテストClass.多角形表現list(tc)
            ' Matching needs 頂点配列toString(ter.頂点) to equal the sorted key. Polygon keys are tried
            ' first, and Is全て直線 is copied only from a polygon source.
            Dim oldter = tequad_copy_str.Find(Function(a) 多角形表裏反転Class.頂点配列toString(ter.頂点) = a.Item1)
            If oldter IsNot Nothing Then
                Dim sourceFace As 多角形表現Class = oldter.Item2
                ter.テクスチャー関連属性コピー(sourceFace)
                ter.Is全て直線 = sourceFace.Is全て直線
                組み合わせテストClass.多角形表現list(tc) = ter
            Else
                Dim oldtel = telip_copy_str.Find(Function(a) 多角形表裏反転Class.頂点配列toString(ter.頂点) = a.Item1)
                If oldtel IsNot Nothing Then
                    Dim sourceFace As Lips型表現Class = oldtel.Item2
                    ter.テクスチャー関連属性コピー(sourceFace)
                    組み合わせテストClass.多角形表現list(tc) = ter
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Replaces line id with two lines that meet at a new point, placed where the line passes
    ''' nearest 分割ポイント on screen.
    ''' </summary>
    Public Shared Sub 線分割(id As Integer, 分割ポイント As System.Drawing.Point)
        Dim s3dp As Point3DUser
        Dim e3dp As Point3DUser
        Dim c3dp As Point3DUser
        Dim 線分割割合 As Single
        Dim 選択されている As Boolean = False
        Dim l2d As 線2D_class = 線2D_arr(id)

        選択されている = l2d.IsSelected

        ' _2D投影 reads these matrices, so they must be set before the endpoints are projected.
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport

        s3dp = ハンドルポイント(l2d.起点Index).point_3D
        e3dp = ハンドルポイント(l2d.終点Index).point_3D

        Dim n2DSP As System.Windows.Point = uprojectLIB._2D投影(s3dp, GP.pan)
        Dim n2DEP As System.Windows.Point = uprojectLIB._2D投影(e3dp, GP.pan)

        Dim p1 As System.Drawing.Point = New System.Drawing.Point(n2DSP.X, n2DSP.Y)
        Dim p2 As System.Drawing.Point = New System.Drawing.Point(n2DEP.X, n2DEP.Y)
        ' The old line goes before the replacement lines are added through 線2D_arr_Add.
        l2d.線削除()

        If l2d.type1 = 線2DType1.ベジエ Then
            c3dp = ハンドルポイント(l2d.制御点Index).point_3D


            Dim n2DCP As System.Windows.Point = uprojectLIB._2D投影(c3dp, GP.pan)
            Dim p3 As System.Drawing.Point = New System.Drawing.Point(n2DCP.X, n2DCP.Y)
            Dim vp1c As System.Windows.Vector = New System.Windows.Vector(p3.X - p1.X, p3.Y - p1.Y)
            Dim vcp2 As System.Windows.Vector = New System.Windows.Vector(p2.X - p3.X, p2.Y - p3.Y)
            Dim sampleNo As Integer = 0
            Dim minI As Integer = -1
            Dim mindist As Single = Single.MaxValue
            ' Samples the projected quadratic bezier at parameters 0, 0.01 … by interpolating
            ' start→control and control→end, then between those two points. minI counts samples,
            ' so minI / 100 is the parameter of the nearest sample.
            For i As Double = 0 To 1 Step 0.01
                Dim bp1 As System.Drawing.Point = New System.Drawing.Point(p1.X + (vp1c * i).X, p1.Y + (vp1c * i).Y)
                Dim bp2 As System.Drawing.Point = New System.Drawing.Point(p3.X + (vcp2 * i).X, p3.Y + (vcp2 * i).Y)
                Dim lv As System.Windows.Vector = New System.Windows.Vector(bp2.X - bp1.X, bp2.Y - bp1.Y)
                Dim curvePoint As System.Drawing.Point = New System.Drawing.Point(bp1.X + (lv * i).X, bp1.Y + (lv * i).Y)
                Dim sampleDist As Single = GetDistance2D(分割ポイント, curvePoint)
                If sampleDist < mindist Then
                    mindist = sampleDist
                    minI = sampleNo
                End If
                sampleNo += 1
            Next
            線分割割合 = minI / 100.0
            Dim vs As Point3DUser = ハンドルポイント(l2d.起点Index).point_3D
            Dim ve As Point3DUser = ハンドルポイント(l2d.終点Index).point_3D
            ' De Casteljau split in 3D: mid0 lies on start–control, mid1 on control–end, and mid2
            ' on mid0–mid1, which is on the curve. At 0.5 with start (0,0,0), control (2,2,0) and
            ' end (4,0,0), this gives mid0 (1,1,0), mid1 (3,1,0) and mid2 (2,1,0).
            Dim vb0 As OpenTK.Vector3 = New OpenTK.Vector3(c3dp.x - vs.x, c3dp.y - vs.y, c3dp.z - vs.z)
            Dim vb1 As OpenTK.Vector3 = New OpenTK.Vector3(ve.x - c3dp.x, ve.y - c3dp.y, ve.z - c3dp.z)
            vb0 *= 線分割割合
            vb1 *= 線分割割合
            Dim mid0 As Point3DUser = New Point3DUser(vs.x + vb0.X, vs.y + vb0.Y, vs.z + vb0.Z)
            Dim mid1 As Point3DUser = New Point3DUser(c3dp.x + vb1.X, c3dp.y + vb1.Y, c3dp.z + vb1.Z)

            Dim vmid0 As OpenTK.Vector3 = New OpenTK.Vector3(mid1.x - mid0.x, mid1.y - mid0.y, mid1.z - mid0.z)
            vmid0 *= 線分割割合
            Dim mid2 As Point3DUser = New Point3DUser(mid0.x + vmid0.X, mid0.y + vmid0.Y, mid0.z + vmid0.Z)
            Dim hp_inc As ハンドルポイントclass = New ハンドルポイントclass(mid0, 0)
            ハンドルポイント_add(hp_inc)
            hp_inc = New ハンドルポイントclass(mid1, 0)
            ハンドルポイント_add(hp_inc)
            hp_inc = New ハンドルポイントclass(mid2, 0)
            ハンドルポイント_add(hp_inc)

            ' After three appends, nid is mid2, nid−2 is mid0 and nid−1 is mid1. l1 runs
            ' start→mid2 with control mid0, and l2 runs mid2→end with control mid1, together
            ' tracing the original curve.
            Dim nid As Integer = ハンドルポイント.Count - 1
            Dim l1 As 線2D_class = New 線2D_class(l2d.起点Index, nid - 2, nid, 線2DType1.ベジエ, 線2DType2.通常)
            Dim l2 As 線2D_class = New 線2D_class(nid, nid - 1, l2d.終点Index, 線2DType1.ベジエ, 線2DType2.通常)
            l1.IsSelected = 選択されている
            l2.IsSelected = 選択されている

            線2D_arr_Add(l1)
            線2D_arr_Add(l2)
        Else
            線分割割合 = GetDistance2D(分割ポイント, p1) / GetDistance2D(p1, p2)

            ' The ratio is the click's screen distance from the projected start over the projected
            ' length. For example, 30 px over 120 px gives 0.25, which places the new point a
            ' quarter of the way from start to end in 3D.
            Dim vs As Point3DUser = ハンドルポイント(l2d.起点Index).point_3D
            Dim ve As Point3DUser = ハンドルポイント(l2d.終点Index).point_3D
            Dim vb As OpenTK.Vector3 = New OpenTK.Vector3(ve.x - vs.x, ve.y - vs.y, ve.z - vs.z)
            vb *= 線分割割合
            Dim mid As Point3DUser = New Point3DUser(vs.x + vb.X, vs.y + vb.Y, vs.z + vb.Z)

            Dim hp_inc As ハンドルポイントclass = New ハンドルポイントclass(mid, 0)
            ハンドルポイント_add(hp_inc)
            Dim nid As Integer = ハンドルポイント.Count - 1
            Dim l1 As 線2D_class = New 線2D_class(l2d.起点Index, 0, nid, 線2DType1.直線, 線2DType2.通常)
            Dim l2 As 線2D_class = New 線2D_class(nid, 0, l2d.終点Index, 線2DType1.直線, 線2DType2.通常)
            l1.IsSelected = 選択されている
            l2.IsSelected = 選択されている

            線2D_arr_Add(l1)
            線2D_arr_Add(l2)
        End If

        組み合わせテストClass.三角形四角形抽出(1)
    End Sub
    ''' <summary>
    ''' Returns the new index, or -1 when the list is full or the line is degenerate or a duplicate.
    ''' Unlike the Sub overload, it does not check indices against ハンドルポイント; dummy1 only selects
    ''' this overload.
    ''' </summary>
    Public Shared Function 線2D_arr_Add(ByRef cl1 As 線2D_class, dummy1 As Single) As Integer
        If 線2D_arr.Count > 線最大数 Then
            Return -1
        End If

        ' Endpoints are put in ascending order so the duplicate checks find a line given in either
        ' direction. Because cl1 is ByRef, the caller sees the swap.
        If cl1.起点Index > cl1.終点Index Then
            Dim temp As Integer = cl1.起点Index
            cl1.起点Index = cl1.終点Index
            cl1.終点Index = temp
        End If

        Dim t0i As Integer = cl1.起点Index
        Dim t1i As Integer = cl1.終点Index
        Dim cpid As Integer = cl1.制御点Index

        If t0i = t1i Then
            Return -1
        Else
            If cl1.type1 = 線2DType1.ベジエ Then
                ' A bezier is a duplicate when Is同じベジエ matches. A straight line is a duplicate
                ' when an existing line with a negative control index has the same ordered
                ' endpoints.
                If 線2D_arr.Exists(Function(cha1) cha1.Is同じベジエ(t0i, t1i, cpid)) Then Return -1
            Else
                If 線2D_arr.Exists(Function(cha1) (Not cha1.制御点Index >= 0) AndAlso cha1.起点Index = t0i AndAlso cha1.終点Index = t1i) Then Return -1
            End If
        End If

        線2D_arr.Add(cl1)
        Return 線2D_arr.Count - 1
    End Function
    ''' <summary>
    ''' Does the same checks as the Function but returns nothing. It also validates indices and
    ''' reports error 1 for the start, 2 for the end and 3 for a bezier control, adding nothing.
    ''' </summary>
    Public Shared Sub 線2D_arr_Add(ByRef cl1 As 線2D_class)
        Dim errNo As Integer = 0
        If 線2D_arr.Count > 線最大数 Then
            Exit Sub
        End If
        Dim ERRflag As Boolean = False
        If cl1.起点Index < 0 OrElse cl1.起点Index > ハンドルポイント.Count - 1 Then
            ERRflag = True
            errNo = 1
        ElseIf cl1.終点Index < 0 OrElse cl1.終点Index > ハンドルポイント.Count - 1 Then
            ERRflag = True
            errNo = 2
        ElseIf cl1.type1 = 線2DType1.ベジエ AndAlso (cl1.制御点Index < 0 OrElse cl1.制御点Index > ハンドルポイント.Count - 1) Then
            ERRflag = True
            errNo = 3
        End If
        If ERRflag Then
            System.Windows.Forms.MessageBox.Show($"線2D_arr_Add Error {errNo}")
            Exit Sub
        End If
        If cl1.起点Index > cl1.終点Index Then
            Dim temp As Integer = cl1.起点Index
            cl1.起点Index = cl1.終点Index
            cl1.終点Index = temp
        End If

        Dim t0i As Integer = cl1.起点Index
        Dim t1i As Integer = cl1.終点Index
        Dim cpid As Integer = cl1.制御点Index

        If t0i = t1i Then
            Exit Sub
        Else
            If cl1.type1 = 線2DType1.ベジエ Then
                If 線2D_arr.Exists(Function(cha1) cha1.Is同じベジエ(t0i, t1i, cpid)) Then Exit Sub
            Else
                If 線2D_arr.Exists(Function(cha1) (Not cha1.制御点Index >= 0) AndAlso cha1.起点Index = t0i AndAlso cha1.終点Index = t1i) Then Exit Sub
            End If
        End If

        線2D_arr.Add(cl1)
    End Sub
    ''' <summary>
    ''' The texture-selection flag is cleared on every face first, so only the hovered face ends up
    ''' marked.
    ''' </summary>
    Public Shared Sub 面右クリック＿Tex編集()
        Dim nselectId As Integer = マウスが乗ったObj.ID
        For Each teq In 組み合わせテストClass.多角形表現list
            teq.Isテクスチャー選択中 = False
        Next
        For Each teL In 組み合わせテストClass.Lips形表現list
            teL.Isテクスチャー選択中 = False
        Next

        uv調整_画面更新(nselectId)
    End Sub
    ''' <summary>
    ''' Moves 注視点 back to the origin, then updates the camera and redraws.
    ''' </summary>
    Public Shared Sub キャンバス背景右クリック＿注視点解除()
        注視点 = New Point3DUser(0, 0, 0)
        カメラ位置上下回転_注視点中心(0)

        視点移動()
        drawobj()
    End Sub
    ''' <summary>
    ''' i is the combined face index: with 5 polygons, i = 7 marks Lips形表現list(2). The slider is
    ''' filled from 選択された多角形(), not from i.
    ''' </summary>
    Public Shared Sub uv調整_画面更新(ByVal i As Integer)
        If i < 組み合わせテストClass.多角形表現list.Count Then
            組み合わせテストClass.多角形表現list(i).Isテクスチャー選択中 = True
        Else
            組み合わせテストClass.Lips形表現list(i - 組み合わせテストClass.多角形表現list.Count).Isテクスチャー選択中 = True
        End If
        テクスチャー編集TB.setSlider(マウスが乗ったObj.選択された多角形())
        テクスチャー編集TB.SetVisible()
    End Sub

    Public Shared Sub 面右クリック＿面除外()
        Dim 対象多角形 As 多角形基本Class

        対象多角形 = マウスが乗ったObj.選択された多角形()
        If 対象多角形 Is Nothing Then Exit Sub

        Dim mstr As String = 対象多角形.頂点str
        ' A face whose 頂点str is empty cannot be recorded in 除外多角形hash, so nothing changes.
        If mstr = "" Then Exit Sub

        ' Previously excluded faces are first returned to the main lists. Then the new key is
        ' added and 除外多角形処理 runs over the combined set.
        undoRedoClass.addNew(4)
        組み合わせテストClass.Lips形表現list.AddRange(組み合わせテストClass.Lips形表現list_被除外)
        組み合わせテストClass.多角形表現list.AddRange(組み合わせテストClass.多角形表現list_被除外)
        除外多角形hash.Add(mstr)
        組み合わせテストClass.除外多角形処理()

        組み合わせテストClass.多角形情報統合.Clear()

        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.多角形表現list)
        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.Lips形表現list)

        組み合わせテストClass.面接続情報設定()
        If 多角形解除TB IsNot Nothing Then 多角形解除TB.多角形解除SetItemSource()

    End Sub
    ''' <summary>
    ''' Hands the flip to MainWindow.表裏反転.
    ''' </summary>
    Public Shared Sub 面右クリック＿表裏反転()
        MainWindow.表裏反転()
    End Sub

    Public Shared Sub 面右クリック＿非表示()
        Dim 対象多角形 As 多角形基本Class

        対象多角形 = マウスが乗ったObj.選択された多角形()
        If 対象多角形 Is Nothing Then Exit Sub

        undoRedoClass.addNew(4)
        対象多角形.Is表示 = False
        If 多角形解除TB IsNot Nothing Then 多角形解除TB.多角形解除SetItemSource()

    End Sub
End Class
