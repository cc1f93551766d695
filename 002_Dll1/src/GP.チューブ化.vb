' Part of the shared GP class. It covers camera and light movement, axis drawing, and turning a
' selected straight line or quadratic Bézier into a tube wireframe in the shared ハンドルポイント and
' 線2D_arr lists. Each tube is a chain of square rings. Four corner points sit at 0/90/180/270°
' around the curve's tangent, and four control points sit at 45/135/225/315°, pushed 1.286×
' further out. Ring Béziers join each pair of neighbouring corners, and lengthwise lines or
' Béziers join matching corners of neighbouring rings. Each ring's sorted indices are added to
' 除外多角形hash as a comma string, and 除外多角形_toarray/_fromarray convert such strings to and from four
' packed Int32 values.
Imports OpenTK

Partial Public Class GP

    ''' <summary>
    ''' Rotates the camera about the gaze point around the horizontal axis, then rebuilds the up and
    ''' horizontal vectors. The old up vector stops being perpendicular to the new view, so it aims
    ''' from the camera through 注視点 plus the old up and walks sqrt(1 + distance²) along that ray.
    ''' With the camera 10 units away, that is √101 ≈ 10.05. The offset from the gaze point to that
    ''' spot becomes the new up vector, and horizontal is up turned 90° about the view direction.
    ''' The scene is redrawn only for a nonzero angle.
    ''' </summary>
    Public Shared Sub カメラ位置上下回転_注視点中心(角度 As Single)
        カメラ位置 = 任意方向の軸で回転_注視点中心(カメラ位置, 水平方向ベクトル, 角度, 注視点)

        Dim d1 As New Vector3d(GP.注視点.x - カメラ位置.x, 注視点.y - カメラ位置.y, GP.注視点.z - カメラ位置.z)
        Dim カメラ上方向仮 = New Point3DUser(注視点.x + 垂直方向ベクトル.x, 注視点.y + 垂直方向ベクトル.y, 注視点.z + 垂直方向ベクトル.z)
        Dim d3 As New Vector3d(カメラ上方向仮.x - カメラ位置.x, カメラ上方向仮.y - カメラ位置.y, カメラ上方向仮.z - カメラ位置.z)

        Dim d As Single = 1 '←任意の長さで
        Dim d5 As Single = CSng(Math.Sqrt(Math.Pow(d, 2) + Math.Pow(d1.Length, 2)))
        d3 = d3 * (d5 / d3.Length) '任意の長さをかける

        Dim d6 As New Point3DUser(CSng(カメラ位置.x + d3.X), CSng(カメラ位置.y + d3.Y), CSng(カメラ位置.z + d3.Z))

        垂直方向ベクトル = New Point3DUser(
            d6.x - 注視点.x, d6.y - 注視点.y, d6.z - 注視点.z).normalizeFast()
        Dim カメラ方向 = New Point3DUser(
            注視点.x - カメラ位置.x, 注視点.y - カメラ位置.y, 注視点.z - カメラ位置.z).normalizeFast()
        水平方向ベクトル = 任意方向の軸で回転(垂直方向ベクトル, カメラ方向, 90F).normalizeFast()

        視点移動()
        If 角度 <> 0.0 Then drawobj()

    End Sub
    ''' <summary>
    ''' Offsets the light by x方向 units along the screen-horizontal vector and y方向 units along the
    ''' vertical vector, both normalised first. For example, (2, 0) moves it two units to the right.
    ''' The result is always returned, but 光源位置 is overwritten only when isPoint移動 is True, so
    ''' callers can preview a move.
    ''' </summary>
    Public Shared Function 光源移動(x方向 As Single, y方向 As Single, isPoint移動 As Boolean) As Point3DUser

        Dim v1 = 光源位置

        Dim v3 = New Vector3(垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z)
        v3.NormalizeFast()
        v3 *= y方向
        Dim v4 = New Vector3(水平方向ベクトル.x, 水平方向ベクトル.y, 水平方向ベクトル.z)
        v4.NormalizeFast()
        v4 *= x方向

        Dim v5 = New Point3DUser(v1.x + v4.X + v3.X, v1.y + v4.Y + v3.Y, v1.z + v4.Z + v3.Z)

        If isPoint移動 Then
            光源位置 = v5
        End If

        Return v5


    End Function
    ''' <summary>
    ''' Returns True only when id appears in no 辺list of 多角形表現list or Lips形表現list.
    ''' </summary>
    Public Shared Function Is孤立線(id As Integer) As Boolean

        If 組み合わせテストClass.多角形表現list.Exists(Function(x2) x2.辺list.Exists(Function(x3) x3 = id)) Then
            Return False
        ElseIf 組み合わせテストClass.Lips形表現list.Exists(Function(x2) x2.辺list.Exists(Function(x3) x3 = id)) Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Clears the handle points and makes MainWindow the owner of the three tool windows.
    ''' </summary>
    Public Shared Sub init00()

        ハンドルポイント_clear()

        背景画像TB.Owner = CType(MainWindow, Windows.Window)
        顔投影TB.Owner = CType(MainWindow, Windows.Window)
        テクスチャー編集TB.Owner = CType(MainWindow, Windows.Window)

    End Sub
    ''' <summary>
    ''' Draws the X (orange-red), Y (green) and Z (blue) axes from the origin with a length that
    ''' keeps them a constant on-screen size. w is the projected length of a 2-unit segment along
    ''' the horizontal vector, so i = 2·width / w is the world length whose projection equals width.
    ''' If w = 50 and width = 100, the axes are 4 units long.
    ''' </summary>
    Private Shared Sub 軸描画()
        Dim ar1 = New List(Of Point3DUser)
        Dim x軸 = New Vector3(水平方向ベクトル.x, 水平方向ベクトル.y, 水平方向ベクトル.z)
        x軸.NormalizeFast()

        Dim v1 = uprojectLIB._2D投影(New Point3DUser(0.0F, 0.0F, 0.0F), pan)
        Dim w As Single = getlength2D(v1, uprojectLIB._2D投影(New Point3DUser(x軸.X * 2, x軸.Y * 2, x軸.Z * 2), pan))

        Dim width As Double = Mat4_Viewport(2) / 4
        Dim i = (2 * width) / w

        ar1.Clear()
        ar1.Add(New Point3DUser(CSng(i), 0.0F, 0.0F))
        ar1.Add(New Point3DUser(0.0F, 0.0F, 0.0F))
        drawLine3D_col4(ar1, False, 0, False, New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(255, 66, 0)), 1, 1.0F, False)
        ar1.Clear()
        ar1.Add(New Point3DUser(0.0F, CSng(i), 0.0F))
        ar1.Add(New Point3DUser(0.0F, 0.0F, 0.0F))
        drawLine3D_col4(ar1, False, 0, False, New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(96, 255, 0)), 1, 1.0F, False)
        ar1.Clear()
        ar1.Add(New Point3DUser(0.0F, 0.0F, CSng(i)))
        ar1.Add(New Point3DUser(0.0F, 0.0F, 0.0F))
        drawLine3D_col4(ar1, False, 0, False, New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(0, 18, 187)), 1, 1.0F, False)

    End Sub
    ''' <summary>
    ''' Builds a tube around selected straight line id, tapering linearly from 起点太さ to 終点太さ. It
    ''' returns True when it does nothing or gives up, and False on success.
    ''' </summary>
    Public Shared Function 直線をチューブ状に(id As Integer, 起点太さ As Single, 終点太さ As Single, 元の線を残す As Boolean) As Boolean
        Dim 対象線 = 線2D_arr(id)
        If 対象線.type1 <> 線2DType1.直線 Then Return True
        If 対象線.IsSelected = False Then Return True

        Dim p1 = ハンドルポイント(対象線.起点Index).point_3D
        Dim p2 = ハンドルポイント(対象線.終点Index).point_3D
        Dim hlist_co = ハンドルポイント.Count
        Dim ar2 As List(Of Integer())
        ar2 = New List(Of Integer())

        Dim v1 = New OpenTK.Vector3(p2.x - p1.x, p2.y - p1.y, p2.z - p1.z)
        v1.NormalizeFast()
        Dim p1_p2_dir = New Point3DUser(v1.X, v1.Y, v1.Z)
        Dim uri_ar1 As New List(Of Integer)
        Dim ar_list1 As New List(Of Integer)

        Dim v3 = New Vector3(p1.x - カメラ位置.x, p1.y - カメラ位置.y, p1.z - カメラ位置.z)
        Dim v4 = New Vector3(p2.x - カメラ位置.x, p2.y - カメラ位置.y, p2.z - カメラ位置.z)
        v3.NormalizeFast()
        v4.NormalizeFast()

        Dim p0Pp0p1Pp1 As OpenTK.Vector3

        ' When both endpoints lie almost on one sight ray (cosine above 0.95), a triangle through
        ' the camera would be nearly degenerate. In that case 水平方向ベクトル is passed as the third
        ' point instead, so the ring's starting radius still has a usable direction.
        If Vector3.Dot(v3, v4) > 0.95 Then
            p0Pp0p1Pp1 = get三角形法線(水平方向ベクトル, p1, p2)
        Else
            p0Pp0p1Pp1 = get三角形法線(カメラ位置, p1, p2)
        End If
        p0Pp0p1Pp1.NormalizeFast()
        ' Both ends thinner than 0.01 means there is no tube. An end below 0.01 alone collapses
        ' its ring to the centre point.
        If 終点太さ < 0.01 AndAlso 起点太さ < 0.01 Then Return True

        Dim dir1286 = p0Pp0p1Pp1 * 1.286F
        Dim dir1 = p0Pp0p1Pp1 * 起点太さ
        If 起点太さ < 0.01 Then dir1 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)
        Dim dir2 As OpenTK.Vector3
        Dim p3 As Point3DUser
        Dim uri As Integer
        Dim hpc As ハンドルポイントclass

        ' The bound 271 yields exactly 0, 90, 180 and 270. ハンドルポイント_add returns -1 on failure, and
        ' a ring without all four corners aborts the build.
        For i = 0 To 271 Step 90
            p3 = 任意方向の軸で回転(New Point3DUser(dir1.X, dir1.Y, dir1.Z), p1_p2_dir, i)
            hpc = New ハンドルポイントclass(New Point3DUser(p1.x + p3.x, p1.y + p3.y, p1.z + p3.z), 0)
            uri = ハンドルポイント_add(hpc)
            If uri > -1 Then
                uri_ar1.Add(uri)
                ar_list1.Add(uri)
            End If
        Next
        If ar_list1.Count <> 4 Then Return True
        ar2.Add(ar_list1.ToArray)

        dir2 = dir1286 * 起点太さ
        If 起点太さ < 0.01 Then dir2 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)
        ' The bound 361 yields 45, 135, 225 and 315. These control points land halfway between
        ' neighbouring corners, 1.286× further out, to bow the ring's Bézier edges.
        For i = 45 To 361 Step 90
            p3 = 任意方向の軸で回転(New Point3DUser(dir2.X, dir2.Y, dir2.Z), p1_p2_dir, i)
            hpc = New ハンドルポイントclass(New Point3DUser(p1.x + p3.x, p1.y + p3.y, p1.z + p3.z), 0)
            uri = ハンドルポイント_add(hpc)
            If uri > -1 Then
                uri_ar1.Add(uri)
            End If
        Next

        ' At this point uri_ar1 holds start corners at 0–3 and start controls at 4–7. The end ring
        ' appends corners 8–11 and controls 12–15, and the fixed indices below rely on that
        ' layout.
        If uri_ar1.Count Mod 4 <> 0 Then Return True
        ar_list1.Clear()

        dir1 = p0Pp0p1Pp1 * 終点太さ
        If 終点太さ < 0.01 Then dir1 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)
        For i = 0 To 271 Step 90
            p3 = 任意方向の軸で回転(New Point3DUser(dir1.X, dir1.Y, dir1.Z), p1_p2_dir, i)
            hpc = New ハンドルポイントclass(New Point3DUser(p2.x + p3.x, p2.y + p3.y, p2.z + p3.z), 0)
            uri = ハンドルポイント_add(hpc)
            If uri > -1 Then
                uri_ar1.Add(uri)
                ar_list1.Add(uri)
            End If
        Next


        If ar_list1.Count <> 4 Then Return True
        ar2.Add(ar_list1.ToArray)

        dir2 = dir1286 * 終点太さ
        If 終点太さ < 0.01 Then dir2 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)
        For i = 45 To 361 Step 90
            p3 = 任意方向の軸で回転(New Point3DUser(dir2.X, dir2.Y, dir2.Z), p1_p2_dir, i)
            hpc = New ハンドルポイントclass(New Point3DUser(p2.x + p3.x, p2.y + p3.y, p2.z + p3.z), 0)
            uri = ハンドルポイント_add(hpc)
            If uri > -1 Then uri_ar1.Add(uri)
        Next

        If uri_ar1.Count Mod 4 <> 0 Then Return True
        ' Each ring edge runs from corner k to corner k+1 through control k+4, and the last edge
        ' wraps from corner 3 back to corner 0.
        Dim s1 = New 線2D_class(uri_ar1(0), uri_ar1(4), uri_ar1(1), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(1), uri_ar1(5), uri_ar1(2), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(2), uri_ar1(6), uri_ar1(3), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(3), uri_ar1(7), uri_ar1(0), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)

        s1 = New 線2D_class(uri_ar1(8), uri_ar1(12), uri_ar1(9), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(9), uri_ar1(13), uri_ar1(10), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(10), uri_ar1(14), uri_ar1(11), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(11), uri_ar1(15), uri_ar1(8), 線2DType1.ベジエ, 線2DType2.補助線)
        線2D_arr_Add(s1)

        ' Lengthwise edges are straight lines (control index -1) from each start corner to the
        ' matching end corner.
        s1 = New 線2D_class(uri_ar1(0), -1, uri_ar1(8), 線2DType1.直線, 線2DType2.通常)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(1), -1, uri_ar1(9), 線2DType1.直線, 線2DType2.通常)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(2), -1, uri_ar1(10), 線2DType1.直線, 線2DType2.通常)
        線2D_arr_Add(s1)
        s1 = New 線2D_class(uri_ar1(3), -1, uri_ar1(11), 線2DType1.直線, 線2DType2.通常)
        線2D_arr_Add(s1)

        ' Links the first new handle point that some line uses back to the original start point
        ' with one straight helper line. Exit For stops after that single link.
        If 元の線を残す = True Then
            Dim nid As Integer = ハンドルポイント.Count
            If hlist_co <> nid Then
                For index = hlist_co To nid - 1
                    If 線2D_arr.Exists(Function(l2) l2.点index_共有している(index)) Then

                        s1 = New 線2D_class(index, -1, 対象線.起点Index, 線2DType1.直線, 線2DType2.補助線)
                        線2D_arr_Add(s1)
                        Exit For
                    End If

                Next
            End If
        End If

        ' Sorting makes the hash key independent of ring order. A ring is skipped when its
        ' smallest and largest indices match, meaning all four are the same point.
        For Each c In ar2
            Array.Sort(c)
            If (c(0) = c(3)) Then
            Else
                除外多角形hash.Add(String.Format("{0},{1},{2},{3}", c(0), c(1), c(2), c(3)))
            End If

        Next

        Return False

    End Function
    ''' <summary>
    ''' Bézier version of the tube builder, with the same True/False result. Rings are placed along
    ''' the curve at evenly spaced samples, and every inner ring gets a midpoint ring of control
    ''' points back toward the previous one.
    ''' </summary>
    Public Shared Function ベジエをチューブ状に(id As Integer, 起点太さ As Single, 終点太さ As Single, 元の線を残す As Boolean) As Boolean
        Dim sabun As Integer
        Dim i01 As Integer
        Dim i02 As Integer

        Dim 対象線 = 線2D_arr(id)
        If 対象線.type1 <> 線2DType1.ベジエ Then Return True
        If 対象線.IsSelected = False Then Return True

        Dim p1 = ハンドルポイント(対象線.起点Index).point_3D
        Dim pc = ハンドルポイント(対象線.制御点Index).point_3D
        Dim p2 = ハンドルポイント(対象線.終点Index).point_3D

        Dim ar2 As List(Of Integer())
        Dim hlist_co = ハンドルポイント.Count

        ar2 = New List(Of Integer())

        Dim v1 = New OpenTK.Vector3(p1.x - pc.x, p1.y - pc.y, p1.z - pc.z)
        Dim v2 = New OpenTK.Vector3(p2.x - pc.x, p2.y - pc.y, p2.z - pc.z)
        v1.NormalizeFast()
        v2.NormalizeFast()

        If 終点太さ < 0.01 AndAlso 起点太さ < 0.01 Then Return True 'なにもない

        ' This is the angle in degrees between the two control arms, pc→p1 and pc→p2. Near 180 the
        ' curve is almost straight, and small values mean a sharp bend.
        Dim 開始角度0から180 = CType(180 * (Math.Acos(Vector3.Dot(v1, v2)) / 3.14), Integer)

        Dim 結果分割数 As Integer = 4
        Dim hairetu As New List(Of Single)
        Dim surange_list_path As New List(Of Integer)
        Dim p_list1 As New List(Of Point3DUser)
        Dim sabun_float As Single
        Dim tempf As Single
        Dim temp_index1 As Integer
        ' Segment count is 16 below 45°, 6 below 60°, 1 above 175°, and 4 otherwise. A 90° bend
        ' keeps 4 segments, giving sabun = 16 and 17 samples.
        Select Case 開始角度0から180
            Case Is < 45 : 結果分割数 = 16
            Case Is < 60 : 結果分割数 = 6
            Case Is > 175 : 結果分割数 = 1
        End Select

        ' A near-straight curve gets two samples, t = 0 and 1, and the two end thicknesses.
        If 結果分割数 = 1 Then
            sabun = 1
            p_list1 = ベジエ細分割3d(p1, pc, p2, sabun)
            hairetu.Add(起点太さ)
            hairetu.Add(終点太さ)
        Else
            sabun = 結果分割数 * 4
            ' There is one thickness per sample, changing linearly. With start 1, end 0.5 and
            ' sabun 16, each step is −0.03125.
            sabun_float = -(起点太さ - 終点太さ) / sabun
            tempf = 起点太さ


            p_list1 = ベジエ細分割3d(p1, pc, p2, sabun)
            For i01 = 0 To p_list1.Count - 1
                hairetu.Add(tempf)
                tempf += sabun_float
            Next

        End If

        Dim uri_ar1 As New List(Of Integer)
        Dim uri_ar2 As New List(Of Integer)

        Dim ang90List As New List(Of Integer)

        ' The loop visits f01 = 0, 1/結果分割数, …, 1, and the 1.001 bound tolerates floating-point
        ' drift. Because sabun = 4·結果分割数, i02 lands on every fourth sample. With 4 segments, it
        ' visits samples 0, 4, 8, 12 and 16.
        Dim 等倍 As Single = 1 / 結果分割数

        Dim dir1 As OpenTK.Vector3
        Dim dir1a As OpenTK.Vector3 'dir1 直交軸
        Dim dir1b As OpenTK.Vector3
        Dim p3 As Point3DUser
        Dim uri As Integer
        Dim hpc As ハンドルポイントclass
        Dim s1 As 線2D_class

        '等間隔に取得するために単位変換
        For f01 As Single = 0 To 1.001F Step 等倍
            surange_list_path.Clear()
            i02 = CInt(Math.Floor(sabun * f01))
            tempf = hairetu(i02)

            ' The first ring uses a forward difference to sample 1, and later rings use a backward
            ' difference from sample i02−1. A quadratic Bézier lies in the plane of p1, pc and p2,
            ' so the triangle normal with pc is perpendicular to that plane and to the tangent.
            ' That normal serves as the ring's starting radius.
            If f01 = 0 Then
                '始点
                i02 = 0
                temp_index1 = 1
                dir1 = New OpenTK.Vector3(p_list1(temp_index1).x - p_list1(i02).x,
                                                  p_list1(temp_index1).y - p_list1(i02).y,
                                                  p_list1(temp_index1).z - p_list1(i02).z)
                dir1a = get三角形法線(pc, p_list1(temp_index1), p_list1(i02))
            Else

                temp_index1 = i02 - 1
                dir1 = New OpenTK.Vector3(p_list1(i02).x - p_list1(temp_index1).x,
                                                  p_list1(i02).y - p_list1(temp_index1).y,
                                                  p_list1(i02).z - p_list1(temp_index1).z)
                dir1a = get三角形法線(pc, p_list1(i02), p_list1(temp_index1))
            End If
            dir1.NormalizeFast()
            dir1a.NormalizeFast()
            Dim p1p2_dir As New Point3DUser(dir1.X, dir1.Y, dir1.Z)
            dir1b = dir1a * tempf
            dir1 = dir1b

            ang90List.Clear()

            If tempf < 0.01 Then dir1 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)

            ' These are the four ring corners around sample i02, rotated about its tangent.
            For i03 = 0 To 270 Step 90
                p3 = 任意方向の軸で回転(New Point3DUser(dir1.X, dir1.Y, dir1.Z), p1p2_dir, i03)
                hpc = New ハンドルポイントclass(New Point3DUser(p_list1(i02).x + p3.x, p_list1(i02).y + p3.y, p_list1(i02).z + p3.z), 0)
                uri = ハンドルポイント_add(hpc)
                If uri > -1 Then
                    surange_list_path.Add(uri)
                    ang90List.Add(uri)
                End If
            Next
            If ang90List.Count <> 4 Then Return True
            ar2.Add(ang90List.ToArray)

            dir1 = dir1b * 1.286F

            If tempf < 0.01 Then dir1 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)

            For i03 = 45 To 360 Step 90
                p3 = 任意方向の軸で回転(New Point3DUser(dir1.X, dir1.Y, dir1.Z), p1p2_dir, i03)
                hpc = New ハンドルポイントclass(New Point3DUser(p_list1(i02).x + p3.x, p_list1(i02).y + p3.y, p_list1(i02).z + p3.z), 0)
                uri = ハンドルポイント_add(hpc)

                ' uri_ar1Add appends to surange_list_path, not uri_ar1, so controls follow the
                ' corners at positions 4–7 for the ring edges below.
                If uri > -1 Then uri_ar1Add(surange_list_path, uri)

            Next
            If surange_list_path.Count Mod 4 <> 0 Then Return True

            s1 = New 線2D_class(surange_list_path(0), surange_list_path(4), surange_list_path(1), 線2DType1.ベジエ, 線2DType2.補助線)
            線2D_arr_Add(s1)
            s1 = New 線2D_class(surange_list_path(1), surange_list_path(5), surange_list_path(2), 線2DType1.ベジエ, 線2DType2.補助線)
            線2D_arr_Add(s1)
            s1 = New 線2D_class(surange_list_path(2), surange_list_path(6), surange_list_path(3), 線2DType1.ベジエ, 線2DType2.補助線)
            線2D_arr_Add(s1)
            s1 = New 線2D_class(surange_list_path(3), surange_list_path(7), surange_list_path(0), 線2DType1.ベジエ, 線2DType2.補助線)
            線2D_arr_Add(s1)

            ' uri_ar1 keeps only each ring's corners, four per ring in order, for the lengthwise
            ' connections built after the loop.
            uri_ar1.Add(surange_list_path(0))
            uri_ar1.Add(surange_list_path(1))
            uri_ar1.Add(surange_list_path(2))
            uri_ar1.Add(surange_list_path(3))
            surange_list_path.Clear()

            ' Every ring after the first adds four lengthwise control points at the sample halfway
            ' back to the previous ring. With 4 segments and f01 = 0.25, that is floor(16·0.125) =
            ' sample 2. The radius is 0.95× the thickness above 0.2 and 1.286× below, rotated
            ' about the current ring's tangent. The points are stored in uri_ar2 in creation
            ' order.
            If f01 > 0 Then
                i02 = CInt(Math.Floor(sabun * (f01 - 1 / 結果分割数 / 2)))
                tempf = hairetu(i02)
                If tempf > 0.2 Then
                    dir1 = dir1a * tempf * 0.95F
                Else
                    dir1 = dir1a * tempf * 1.286F
                End If
                If tempf < 0.01 Then dir1 = New OpenTK.Vector3(0.0F, 0.0F, 0.0F)
                Dim p_center = p_list1(i02)
                For i03 = 0 To 270 Step 90
                    p3 = 任意方向の軸で回転(New Point3DUser(dir1.X, dir1.Y, dir1.Z), p1p2_dir, i03)
                    hpc = New ハンドルポイントclass(New Point3DUser(p_center.x + p3.x, p_center.y + p3.y, p_center.z + p3.z), 0)
                    uri = ハンドルポイント_add(hpc)
                    If uri > -1 Then
                        surange_list_path.Add(uri)
                        uri_ar2.Add(uri)
                    End If
                Next
                If surange_list_path.Count Mod 4 <> 0 Then Return True
            End If

        Next

        ' This is the number of rings created.
        i01 = CInt(uri_ar1.Count / 4)
        Dim index As Integer = 4
        Dim c1 = 0

        ' One segment yields straight lengthwise lines from ring 0 to ring 1. Otherwise, corner k
        ' of ring n−1 is joined to corner k of ring n through the next uri_ar2 point. c1 advances
        ' once per corner, matching the order in which uri_ar2 was filled.
        If 結果分割数 = 1 Then
            For i02 = 0 To 3
                s1 = New 線2D_class(uri_ar1(index - 4 + i02), -1, uri_ar1(index + i02), 線2DType1.直線, 線2DType2.通常)
                線2D_arr_Add(s1)
            Next
            index += 4
        Else
            For i03 = 1 To i01 - 1
                For i02 = 0 To 3
                    s1 = New 線2D_class(uri_ar1(index - 4 + i02), uri_ar2(c1), uri_ar1(index + i02), 線2DType1.ベジエ, 線2DType2.通常)
                    線2D_arr_Add(s1)
                    c1 += 1
                Next
                index += 4
            Next
        End If

        ' Keeps the original curve attached by linking the first used new handle point to its
        ' start point, as in the straight case.
        If 元の線を残す = True Then
            Dim nid As Integer = ハンドルポイント.Count
            If hlist_co <> nid Then
                For i01 = hlist_co To nid - 1
                    If 線2D_arr.Exists(Function(l2) l2.点index_共有している(i01)) Then

                        s1 = New 線2D_class(i01, -1, 対象線.起点Index, 線2DType1.直線, 線2DType2.補助線)
                        線2D_arr_Add(s1)
                        Exit For
                    End If

                Next
            End If
        End If

        ' Rings whose four indices are all the same are not recorded. The others are stored as
        ' sorted comma strings.
        For Each c In ar2
            Array.Sort(c)
            If (c(0) = c(3)) Then
            Else
                除外多角形hash.Add(String.Format("{0},{1},{2},{3}", c(0), c(1), c(2), c(3)))
            End If

        Next

        Return False

    End Function
    ''' <summary>
    ''' Appends to whatever list is passed in. The Bézier builder passes surange_list_path.
    ''' </summary>
    Private Shared Sub uri_ar1Add(list As List(Of Integer), value As Integer)
        list.Add(value)
    End Sub
    ''' <summary>
    ''' Parses up to four comma-separated indices into 16 bytes, written as consecutive Int32
    ''' values. A part that is not an integer becomes -1, a missing third or fourth becomes -1, and
    ''' anything past the fourth is ignored. For example, "3,7,9" stores 3, 7, 9 and -1. Input with
    ''' fewer than two parts returns the array without writing anything.
    ''' </summary>
    Public Shared Function 除外多角形_toarray(ByRef s As String) As Byte()
        Dim v1 = s.Split(","c)
        Dim l1 As New List(Of Integer)
        Dim temp1 As Integer
        Dim ar1(16 - 1) As Byte
        If v1.Length < 2 Then Return ar1
        Dim i As Integer
        For i = 0 To (v1.Length) - 1
            Dim u As Integer
            If Int32.TryParse(v1(i), u) = True Then
            Else
                u = -1
            End If

            l1.Add(u)

        Next

        temp1 = l1(0)
        Array.Copy(BitConverter.GetBytes(temp1), 0, ar1, 0, 4)

        temp1 = l1(1)
        Array.Copy(BitConverter.GetBytes(temp1), 0, ar1, 4, 4)

        If v1.Length > 2 Then
            temp1 = l1(2)
        Else
            temp1 = -1
        End If

        Array.Copy(BitConverter.GetBytes(temp1), 0, ar1, 8, 4)

        If v1.Length > 3 Then
            temp1 = l1(3)
        Else
            temp1 = -1
        End If

        Array.Copy(BitConverter.GetBytes(temp1), 0, ar1, 12, 4)

        Return ar1

    End Function
    ''' <summary>
    ''' Reverses 除外多角形_toarray. It returns "" if either of the first two values is negative, and
    ''' drops a trailing -1. For example, 3, 7, 9, -1 gives "3,7,9". The array needs at least 16
    ''' bytes.
    ''' </summary>
    Public Shared Function 除外多角形_fromarray(ByRef c() As Byte) As String
        Dim a1 = BitConverter.ToInt32(c, 0)
        Dim a2 = BitConverter.ToInt32(c, 4)
        Dim a3 = BitConverter.ToInt32(c, 8)
        Dim a4 = BitConverter.ToInt32(c, 12)

        If a1 < 0 OrElse a2 < 0 Then Return ""
        If a4 > -1 Then Return String.Format("{0},{1},{2},{3}", a1, a2, a3, a4)
        If a3 > -1 Then Return String.Format("{0},{1},{2}", a1, a2, a3)

        Return String.Format("{0},{1}", a1, a2)

    End Function
    ''' <summary>
    ''' Samples the quadratic Bézier at t = 0, 1/分割数, …, 1, returning 分割数+1 points. The limit is
    ''' half a step past 1, so accumulated float error cannot drop t = 1. With 分割数 = 4, it samples t
    ''' = 0, 0.25, 0.5, 0.75 and 1.
    ''' </summary>
    Public Shared Function ベジエ細分割3d(ps As Point3DUser, pc As Point3DUser, pe As Point3DUser, 分割数 As Integer) As List(Of Point3DUser)
        Dim hairetu As New List(Of Point3DUser)
        Dim f1 As Single = 1 + 0.5 / 分割数
        Dim f2 As Single = 1 / 分割数
        For i2 = 0 To f1 Step f2
            hairetu.Add(ベジエ細分割3d2(ps, pc, pe, i2))
        Next

        Return hairetu
    End Function
    ''' <summary>
    ''' Evaluates by repeated interpolation. It moves the fraction 分割点 along ps→pc and pc→pe, then
    ''' the same fraction between those two points. At 0.5 this gives 0.25·ps + 0.5·pc + 0.25·pe.
    ''' </summary>
    Public Shared Function ベジエ細分割3d2(ps As Point3DUser, pc As Point3DUser, pe As Point3DUser, 分割点 As Single) As Point3DUser
        Dim p1 = New Vector3(pc.x - ps.x, pc.y - ps.y, pc.z - ps.z)
        Dim p2 = New Vector3(pe.x - pc.x, pe.y - pc.y, pe.z - pc.z)

        Dim v1 = p1 * 分割点
        Dim v2 = p2 * 分割点
        Dim p4 = New Point3DUser(ps.x + v1.X, ps.y + v1.Y, ps.z + v1.Z)
        Dim p5 = New Point3DUser(pc.x + v2.X, pc.y + v2.Y, pc.z + v2.Z)

        Dim p0 = New Vector3(p5.x - p4.x, p5.y - p4.y, p5.z - p4.z)
        p0 *= 分割点
        Dim p3 = New Point3DUser(p4.x + p0.X, p4.y + p0.Y, p4.z + p0.Z)

        Return p3

    End Function
    ''' <summary>
    ''' Clamps both points to ±0.999 when they fall outside [-1, 1]. It then appends eight floats in
    ''' the order start, start, end, start.
    ''' </summary>
    Public Shared Sub 破線座標格納(ByRef ar1 As List(Of Single), v始点 As Windows.Point, v終点 As Windows.Point)
        If v始点.X > 1 Then v始点.X = 0.999
        If v始点.Y > 1 Then v始点.Y = 0.999
        If v始点.X < -1 Then v始点.X = -0.999
        If v始点.Y < -1 Then v始点.Y = -0.999
        If v終点.X > 1 Then v終点.X = 0.999
        If v終点.Y > 1 Then v終点.Y = 0.999
        If v終点.X < -1 Then v終点.X = -0.999
        If v終点.Y < -1 Then v終点.Y = -0.999

        ar1.Add(CSng(v始点.X))
        ar1.Add(CSng(v始点.Y))
        ar1.Add(CSng(v始点.X))
        ar1.Add(CSng(v始点.Y))
        ar1.Add(CSng(v終点.X))
        ar1.Add(CSng(v終点.Y))
        ar1.Add(CSng(v始点.X))
        ar1.Add(CSng(v始点.Y))
    End Sub
    ''' <summary>
    ''' Appends eight floats per point: x, y and z = 0, then the id packed into colour, then alpha 1
    ''' and a final 5. Bits 16–23 of the id go to red, 8–15 to green and 0–7 to blue, each divided
    ''' by 255. For example, id &amp;H010203 becomes 1/255, 2/255 and 3/255. ByVal passes only the
    ''' list reference, so the caller's list grows.
    ''' </summary>
    Public Shared Sub 背景画像ハンドルポイント座標設定2(ByVal po2 As Windows.Point, ByVal ar1 As List(Of Single), ByVal id As Integer)
        ''ハンドルポイント(原点シフト、ウィドウorグローバル座標、原点座標)を
        ''汎用2D座標に変換

        ar1.Add(CSng(po2.X))
        ar1.Add(CSng(po2.Y))
        ar1.Add(0.0F)

        ar1.Add(CSng((id >> 16 And &HFF) / 255))
        ar1.Add(CSng((id >> 8 And &HFF) / 255))
        ar1.Add(CSng((id And &HFF) / 255))
        ar1.Add(1.0F)

        ar1.Add(5)

    End Sub
    ''' <summary>
    ''' Records an undo entry before deleting the line under the mouse, so the entry is captured
    ''' before the deletion.
    ''' </summary>
    Public Shared Sub 線右クリック＿線削除()
        Dim v1 = マウスが乗ったObj.ID
        undoRedoClass.addNew({2, 4})

        線2D_arr(v1).線削除()

    End Sub
End Class
