''' <summary>
''' Keeps a ring of circular handle points that sit around the model's handle points, and drags
''' nearby handle points along when one ring point moves. 円形ハンドル追加 places 3 to 10 points on a
''' horizontal circle, sized from the handle points' extents. 円形HPTB_影響線init runs before a drag: it
''' picks the unlocked handle points close to the chosen ring point and caches their start positions
''' and weights. HP移動 then moves them from those cached positions, and 影響線表示 and 影響線表示2 build the
''' line pairs that 円形ハンドル描画 draws. All of this state is in shared properties, so the two lists
''' built in init must stay index-aligned until the next init.
''' </summary>
Public Class 円形ハンドルポイント管理

    Public Shared Property 円形ハンドルポイント情報List As New List(Of 円形ハンドルポイント管理_0)
    Public Shared Property 連動移動対象HP As New List(Of Integer)
    ''' <summary>
    ''' Each entry holds a handle point's position before the move, its distance to the clicked ring
    ''' point, and its weight. Entry i belongs to 連動移動対象HP(i).
    ''' </summary>
    Public Shared Property 連動移動前HP座標 As New List(Of Tuple(Of Point3DUser, Single, Single))
    ''' <summary>
    ''' Holds a flat list of line endpoints read two at a time, so its count must stay even.
    ''' </summary>
    Public Shared Property 移動影響線 As New List(Of Point3DUser)
    Public Shared Property 移動影響線2 As New List(Of Point3DUser)
    Public Shared Property 円形HP_ドラッグ開始点 = New Point3DUser(999990, 0, 0)
    ''' <summary>
    ''' A value of -1 means no ring point is marked, and no index can match it when colouring.
    ''' </summary>
    Public Shared Property 最後にポイントした点 As Integer = -1
    Public Shared Property 最後にポイントした点座標 As Point3DUser

    ''' <summary>
    ''' The min and max bound the point count in 円形ハンドル追加.
    ''' </summary>
    Public Shared Property ハンドル分割数min As Integer = 3
    Public Shared Property ハンドル分割数max As Integer = 10
    Public Shared Property ハンドル分割数初期値 As Integer = 4

    Public Shared Property ハンドルymax As Single
    Public Shared Property ハンドルymin As Single
    Public Shared Property ハンドルR As Single
    Public Shared Property ハンドル仮想R As Single
    ''' <summary>
    ''' Scales the Hermite tangents when the subdivided ring is drawn. 円形ハンドル追加 sets it from the
    ''' point count.
    ''' </summary>
    Public Shared Property 円広がり具合 As Single = 1

    Public Shared Function 円形ハンドルポイント移動(x方向 As Single, y方向 As Single, id As Integer, isPoint移動 As Boolean) As Point3DUser

        ' A negative id returns the origin and changes nothing.
        If id < 0 Then Return New Point3DUser(0, 0, 0)

        Dim 元の座標 = 円形ハンドルポイント情報List(id).point3D
        Dim 新しい座標 As Point3DUser

        ' Both screen-aligned axes are normalised first, so x方向 and y方向 are world distances along
        ' them. For example, x方向=2 with a horizontal axis of (1,0,0) moves the point +2 in x.
        Dim v3垂直方向ベクトル = New OpenTK.Vector3(GP.垂直方向ベクトル.x, GP.垂直方向ベクトル.y, GP.垂直方向ベクトル.z)
        v3垂直方向ベクトル.NormalizeFast()
        v3垂直方向ベクトル *= y方向

        Dim v3水平方向ベクトル = New OpenTK.Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
        v3水平方向ベクトル.NormalizeFast()
        v3水平方向ベクトル *= x方向

        新しい座標 = New Point3DUser(元の座標.x + v3水平方向ベクトル.X + v3垂直方向ベクトル.X, 元の座標.y + v3水平方向ベクトル.Y + v3垂直方向ベクトル.Y, 元の座標.z + v3水平方向ベクトル.Z + v3垂直方向ベクトル.Z)

        ' When isPoint移動 is False, the result is only a preview and the stored point stays
        ' unchanged.
        If (id > -1 AndAlso isPoint移動) Then
            円形ハンドルポイント情報List(id).point3D = 新しい座標
        End If

        Return 新しい座標

    End Function
    Public Shared Sub HP移動(po3移動前 As Point3DUser, po3移動後 As Point3DUser)

        If GP.円形HPTB IsNot Nothing Then
            ' While the toolbar's BT_opacity is above 0.9, dragging does not move the linked
            ' points.
            If GP.円形HPTB.BT_opacity > 0.9 Then Return
        End If

        Dim v3全体移動 = New OpenTK.Vector3(po3移動後.x - po3移動前.x, po3移動後.y - po3移動前.y, po3移動後.z - po3移動前.z)

        ' Each point starts from its cached pre-drag position, not its current one, so repeated
        ' calls with the same start point do not pile up.
        For i As Integer = 0 To 連動移動対象HP.Count - 1
            Dim HP As Integer = 連動移動対象HP(i)

            Dim Po3キャッシュhp移動前 As Point3DUser = 連動移動前HP座標(i).Item1
            Dim n影響度 As Single = 連動移動前HP座標(i).Item3
            ' The weight gets +0.1, is capped at 1, and then gets w²·2·(1−w)² added. For example,
            ' a stored 0.4 becomes 0.5 and then 0.5+0.25·2·0.25=0.625.
            n影響度 += 0.1
            If n影響度 > 1 Then n影響度 = 1

            n影響度 += n影響度 ^ 2 * 2 * (1 - n影響度) ^ 2

            Dim v3移動 = New OpenTK.Vector3(v3全体移動.X * n影響度, v3全体移動.Y * n影響度, v3全体移動.Z * n影響度)

            Dim po3新座標 = New Point3DUser(Po3キャッシュhp移動前.x + v3移動.X, Po3キャッシュhp移動前.y + v3移動.Y, Po3キャッシュhp移動前.z + v3移動.Z)

            GP.ハンドルポイント(HP).point_3D = po3新座標
        Next

    End Sub
    Public Shared Sub 影響線表示(id As Integer)
        移動影響線.Clear()

        ' id is used only for the bounds check. The lines pair each cached start position with
        ' that point's current position.
        If 円形ハンドルポイント情報List.Count - 1 < id Then Return

        Dim c = 0
        For Each HPid In 連動移動対象HP

            移動影響線.Add(連動移動前HP座標(c).Item1)
            移動影響線.Add(GP.ハンドルポイント(HPid).point_3D)
            c += 1
        Next

    End Sub
    Public Shared Sub 影響線表示2(id As Integer)

        移動影響線.Clear()

        If 円形ハンドルポイント情報List.Count - 1 < id Then Return

        ' Draws a line from each cached start position to the ring point id.
        Dim po3 = 円形ハンドルポイント情報List(id).point3D

        For Each li In 連動移動前HP座標
            移動影響線.Add(li.Item1)
            移動影響線.Add(po3)
        Next

    End Sub
    Public Shared Function get円形HP中心() As Point3DUser

        Dim lx As New List(Of Double)
        Dim ly As New List(Of Double)
        Dim lz As New List(Of Double)

        For Each HP In 円形ハンドルポイント情報List

            Dim po As Point3DUser = HP.point3D
            lx.Add(po.x)
            ly.Add(po.y)
            lz.Add(po.z)

        Next

        ' Takes the plain average of the ring points. With an empty ring, LINQ Average throws.
        Return New Point3DUser(lx.Average(), ly.Average(), lz.Average())

    End Function
    Public Shared Sub 円形ハンドル描画(IsID埋め込み As Boolean)
        Dim idd As Integer
        Dim i2 As Integer
        Dim po As Point3DUser
        Dim po0 As Point3DUser
        Dim po1 As Point3DUser

        Dim aryCirclePoints As New List(Of Single)

        Dim i = 0
        For Each HP In 円形ハンドルポイント情報List

            po = HP.point3D
            aryCirclePoints.Add(po.x)
            aryCirclePoints.Add(po.y)
            aryCirclePoints.Add(po.z)

            If IsID埋め込み Then
                ' In the ID pass, each point's colour is its index added to a fixed base and split
                ' into three byte channels scaled to 0–1. The trailing 7 is the point size.
                idd = &HF00000 + i
                aryCirclePoints.Add(((idd >> 16) And 255) / 255)
                aryCirclePoints.Add(((idd >> 8) And 255) / 255)
                aryCirclePoints.Add((idd And 255) / 255)
                aryCirclePoints.Add(1)
                aryCirclePoints.Add(7)
            Else
                idd = &HFF8000
                ' In the normal pass, point 0 gets its own colour. A hovered point takes priority
                ' over the last-pointed one, and the size is 4.
                If i = 0 Then idd = &H704200

                If マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.円形ハンドルポイント And マウスが乗ったObj.ID = i Then
                    idd = &HFFD1A1
                Else
                    If (i = 最後にポイントした点) Then idd = &HC40040
                End If

                aryCirclePoints.Add(((idd >> 16) And 255) / 255)
                aryCirclePoints.Add(((idd >> 8) And 255) / 255)
                aryCirclePoints.Add((idd And 255) / 255)
                aryCirclePoints.Add(1)
                aryCirclePoints.Add(4)

            End If

            i += 1
        Next

        Dim IsOrth = False
        If GP.MainW_CB_IsOrtho.IsChecked Then IsOrth = True

        GP.drawCircle3D_col4(aryCirclePoints.ToArray, IsID埋め込み, 14, IsOrth, False)

        ' The ID pass draws only the points. Curves and lines are skipped.
        If IsID埋め込み Then Return

        Dim PointCL As New List(Of Point3DUser)

        Dim lv3hermite As New List(Of OpenTK.Vector3)

        Dim po3中心点 As Point3DUser = get円形HP中心()

        ' Builds 2n points for n ring points. Each ring point is followed by the midpoint to its
        ' neighbour, pushed out from the centre to the average of the two neighbours' radii.
        For li = 0 To 円形ハンドルポイント情報List.Count - 1
            If li = 円形ハンドルポイント情報List.Count - 1 Then
                i2 = 0
            Else
                i2 = li + 1
            End If

            po0 = 円形ハンドルポイント情報List(li).point3D
            po1 = 円形ハンドルポイント情報List(i2).point3D

            PointCL.Add(po0)

            Dim v3_0 = New OpenTK.Vector3(po0.x - po3中心点.x, po0.y - po3中心点.y, po0.z - po3中心点.z)
            Dim v3_1 = New OpenTK.Vector3(po1.x - po3中心点.x, po1.y - po3中心点.y, po1.z - po3中心点.z)

            Dim dlength As Single = (v3_0.LengthFast + v3_1.LengthFast) / 2

            Dim po3 As Point3DUser = GP.get中間点3D(po0, po1)
            Dim v3 As New OpenTK.Vector3(po3.x - po3中心点.x, po3.y - po3中心点.y, po3.z - po3中心点.z)
            v3.NormalizeFast()
            v3 *= dlength
            Dim po3h As New Point3DUser(po3中心点.x + v3.X, po3中心点.y + v3.Y, po3中心点.z + v3.Z)

            PointCL.Add(po3h)

        Next

        ' For each point, the neighbour vector is scaled to m0/cos(angle). The scaled vector's
        ' component along po0's radius then equals m0, so (tip − po0) is perpendicular to the
        ' radius, which makes it the ring's tangent. For example, radius 1 with points 45° apart
        ' gives m1=1/0.707≈1.414.
        For li = 0 To PointCL.Count - 1
            If li = PointCL.Count - 1 Then
                i2 = 0
            Else
                i2 = li + 1
            End If

            po0 = PointCL(li)
            po1 = PointCL(i2)

            Dim v3_0 = New OpenTK.Vector3(po0.x - po3中心点.x, po0.y - po3中心点.y, po0.z - po3中心点.z)
            Dim v3_1 = New OpenTK.Vector3(po1.x - po3中心点.x, po1.y - po3中心点.y, po1.z - po3中心点.z)
            Dim v3_0_ = New OpenTK.Vector3(v3_0.X, v3_0.Y, v3_0.Z)
            Dim v3_1_ = New OpenTK.Vector3(v3_1.X, v3_1.Y, v3_1.Z)
            v3_0_.NormalizeFast()
            v3_1_.NormalizeFast()

            Dim c As Single = OpenTK.Vector3.Dot(v3_0_, v3_1_)
            Dim angle As Double = Math.Acos(c)
            Dim m0 As Double = v3_0.Length
            Dim m1 As Double = m0 / Math.Cos(angle)
            v3_1 *= m1 / v3_1.Length

            Dim nx As Single = po3中心点.x + v3_1.X
            Dim ny As Single = po3中心点.y + v3_1.Y
            Dim nz As Single = po3中心点.z + v3_1.Z

            Dim v3hermite0 = New OpenTK.Vector3(nx - po0.x, ny - po0.y, nz - po0.z)
            v3hermite0.NormalizeFast()

            lv3hermite.Add(v3hermite0)

        Next

        If GP.円形HPTB IsNot Nothing Then
            If GP.円形HPTB.CB細分点表示.IsChecked Then

                Dim i2エルミート分割 As Integer
                ' Four or fewer ring points get 4 subdivisions per segment. Larger rings get 3.
                Select Case 円形ハンドルポイント情報List.Count
                    Case 0 To 4
                        i2エルミート分割 = 4
                    Case Else
                        i2エルミート分割 = 3
                End Select

                Dim laryCircle_point2 As New List(Of Single)

                For li = 0 To lv3hermite.Count - 1

                    If li = lv3hermite.Count - 1 Then
                        i2 = 0
                    Else
                        i2 = li + 1
                    End If

                    po0 = PointCL(li)
                    po1 = PointCL(i2)

                    ' Each segment joins consecutive points in PointCL, using their unit tangents
                    ' scaled by 円広がり具合.
                    Dim hermite0 = lv3hermite(li) * 円広がり具合
                    Dim hermite1 = lv3hermite(i2) * 円広がり具合

                    laryCircle_point2.AddRange(GP.drawエルミート2(po0, po1, hermite0, hermite1, 2, i2エルミート分割))

                Next
                GP.drawエルミート1(laryCircle_point2.ToArray)

            End If
        End If

        Dim 影響線点 As New List(Of Point3DUser)
        影響線点.Clear()

        If 移動影響線.Count > 0 Then

            ' Reads the endpoints two at a time, so it relies on the even count that 影響線表示 and
            ' 影響線表示2 produce.
            For li = 0 To 移動影響線.Count - 1 Step 2
                影響線点.Add(移動影響線(li))
                影響線点.Add(移動影響線(li + 1))
            Next

            GP.drawLine3D_col4(影響線点, False, 0, False, 設定０.円形HP連結線色, 2, 設定０.getブロックto不透明度(設定０.ブロックctrl_不透明度5分割値), False)

            If GP.円形HPTB IsNot Nothing Then If GP.円形HPTB.HP前後移動状態 > 0 Then 移動影響線.Clear()
        End If

        影響線点.Clear()
        For li = 0 To 移動影響線2.Count - 1 Step 2
            影響線点.Add(移動影響線2(li))
            影響線点.Add(移動影響線2(li + 1))
        Next

        GP.drawLine3D_col4(影響線点, False, 0, False, System.Windows.Media.Brushes.Blue, 1, 0.3, False)

        If GP.円形HPTB IsNot Nothing Then If GP.円形HPTB.HP前後移動状態 > 0 Then 移動影響線.Clear()

    End Sub
    Public Shared Sub 円形HPTB_影響線init(id As Integer)

        If GP.円形HPTB Is Nothing Then Return
        If id < 0 OrElse 円形ハンドルポイント情報List.Count - 1 < id Then Return

        Dim lenD As Single
        Dim po3click = 円形ハンドルポイント情報List(id).point3D
        Dim po3中心 = New Point3DUser(0, 0, 0)
        ' Disable_control_Change is set around the slider reset, so the change handlers ignore
        ' this programmatic change.
        GP.円形HPTB.Disable_control_Change = True
        GP.円形HPTB.sli_HP前後移動.Value = 0
        GP.円形HPTB.Disable_control_Change = False

        GP.円形HPTB.円形HP中心 = get円形HP中心()
        po3中心 = GP.円形HPTB.円形HP中心

        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport

        Dim poO As System.Windows.Point = uprojectLIB._2D投影(po3中心, GP.pan)
        Dim pO1 As System.Windows.Point = uprojectLIB._2D投影(po3click, GP.pan)

        ' This is the reciprocal of the screen distance, in pixels, between the projected centre
        ' and the clicked point. At 50 px, the slider range becomes ±200/50 = ±4.
        Dim n1pixel生成D = Math.Abs(1 / GP.getlength2D(poO, pO1))

        GP.円形HPTB.sli_HP前後移動.Minimum = -n1pixel生成D * 200
        GP.円形HPTB.sli_HP前後移動.Maximum = n1pixel生成D * 200

        連動移動対象HP.Clear()
        連動移動前HP座標.Clear()
        Dim cache_連動移動前HP座標 As New List(Of Tuple(Of Point3DUser, Single))
        Dim maxlen As Single = Single.MinValue
        Dim i = 0

        Dim 選択線の距離 = CSng(GP.円形HPTB.sli_選択線の距離.Value)

        ' i counts every handle point, including locked and out-of-range ones, so each stored
        ' index matches GP.ハンドルポイント.
        For Each po In GP.ハンドルポイント

            If po.IsLocked > 0 Then
            Else
                lenD = GP.getlength3D(po3click, po.point_3D)
                If lenD > 選択線の距離 Then
                    i += 1
                    Continue For ' 手動簡易選択
                End If
                If lenD > maxlen Then maxlen = lenD
                連動移動対象HP.Add(i)

                cache_連動移動前HP座標.Add(Tuple.Create(po.point_3D, lenD))
            End If

            'select_HP近辺の点を取得
            i += 1
        Next

        ' maxlen is widened by 1.5 so that the farthest selected point keeps a non-zero weight.
        maxlen = maxlen * 1.5
        '距離情報を影響度に変換
        Dim csin_1 As Single
        Dim cin_1max As Single = Single.MinValue
        For Each tp In cache_連動移動前HP座標
            ' Weight falls linearly with distance. For distances 0, 2 and 4, maxlen is 6, giving
            ' 1.005, 0.672 and 0.338.
            csin_1 = 1 - (tp.Item2 / maxlen) + 0.005
            If csin_1 > cin_1max Then
                cin_1max = csin_1
            End If
            Dim tr = Tuple.Create(tp.Item1, tp.Item2, csin_1)
            連動移動前HP座標.Add(tr)
        Next

        csin_1 = 設定０.getブロックto移動感度(設定０.ブロックctrl_移動感度5分割値)

        '正規化
        For i = 0 To 連動移動前HP座標.Count - 1
            Dim tp = 連動移動前HP座標(i)
            連動移動前HP座標(i) = Tuple.Create(tp.Item1, tp.Item2, CSng(tp.Item3 * (1 / cin_1max) * csin_1 ^ 2))
        Next

    End Sub
    ''' <summary>
    ''' Uses the cubic Hermite basis with t running evenly from 0 to 1 across steps samples, both
    ''' ends included. At t=0.5, h00=h01=0.5, h10=0.125 and h11=-0.125.
    ''' </summary>
    Public Shared Function getHermiteCurvePoints(p0 As Point3DUser, v0 As OpenTK.Vector3, p1 As Point3DUser, v1 As OpenTK.Vector3, steps As Integer) As List(Of Point3DUser)
        Dim points As New List(Of Point3DUser)
        Dim t As Double
        For i As Integer = 0 To steps - 1
            t = CDbl(i) / CDbl(steps - 1)
            Dim tPow2 As Double = t * t
            Dim tPow3 As Double = t * t * t
            Dim CurvePointX As Double
            Dim CurvePointY As Double
            Dim CurvePointZ As Double
            Dim h00 As Double = 2 * tPow3 - 3 * tPow2 + 0 + 1
            Dim h01 As Double = -2 * tPow3 + 3 * tPow2
            Dim h10 As Double = tPow3 - 2 * tPow2 + t
            Dim h11 As Double = tPow3 - tPow2
            CurvePointX = (p0.x * h00) + (p1.x * h01) + (v0.X * h10) + (v1.X * h11)
            CurvePointY = (p0.y * h00) + (p1.y * h01) + (v0.Y * h10) + (v1.Y * h11)
            CurvePointZ = (p0.z * h00) + (p1.z * h01) + (v0.Z * h10) + (v1.Z * h11)

            points.Add(New Point3DUser(CurvePointX, CurvePointY, CurvePointZ))

        Next

        Return points

    End Function
    Public Shared Sub 円形ハンドル追加(i As Integer)
        ' The requested count is clamped to 3–10 before any point is built.
        If i < ハンドル分割数min Then i = ハンドル分割数min
        If i > ハンドル分割数max Then i = ハンドル分割数max

        最後にポイントした点 = -1

        最大値最小値格納()

        'dt+1分割数
        Dim dt As Single = (2 * Math.PI) / i
        円形ハンドルポイント情報List.Clear()
        Dim x As Single
        Dim y As Single
        Dim z As Single

        ' Points are placed on a circle of radius ハンドルR in the XZ plane at height ハンドルymin,
        ' starting at x=0, z=R. The upper bound stops slightly before 2π, so floating-point steps
        ' cannot add a repeat of the first point. For i=4, t takes the values 0, π/2, π and 3π/2.
        For t = 0 To 2 * Math.PI - (dt / 40) Step dt
            x = ハンドルR * Math.Sin(t)
            z = ハンドルR * Math.Cos(t)
            y = ハンドルymin
            円形ハンドルポイント情報List.Add(New 円形ハンドルポイント管理_0(New Point3DUser(x, y, z)))
        Next

        Select Case i
            Case 3
                円広がり具合 = 4.8
            Case 4
                円広がり具合 = 4.3
            Case 5
                円広がり具合 = 2.5
            Case 6
                円広がり具合 = 2
            Case 7
                円広がり具合 = 1.8
            Case 8
                円広がり具合 = 1.6
            Case 9
                円広がり具合 = 1.5
            Case Else
                円広がり具合 = 1.3
        End Select

        円形HPTB表示更新()

    End Sub
    Public Shared Sub 円形HPTB表示更新()

        If GP.円形HPTB Is Nothing Then Return

        ' The slider margin is the larger of the y span and the radius. For ymin 0, ymax 2 and R
        ' 5, the margin is 5, the y slider runs from −10 to 12, and the distance slider maximum is
        ' 22.
        Dim 余白基準 As Single = Math.Abs(ハンドルymax - ハンドルymin)

        If ハンドルR > 余白基準 Then 余白基準 = ハンドルR

        GP.円形HPTB.Disable_control_Change = True
        GP.円形HPTB.sli_y.Minimum = ハンドルymin - 余白基準 * 2
        GP.円形HPTB.sli_y.Maximum = ハンドルymax + 余白基準 * 2
        GP.円形HPTB.sli_選択線の距離.Minimum = 0
        GP.円形HPTB.sli_選択線の距離.Maximum = Math.Abs(GP.円形HPTB.sli_y.Maximum - GP.円形HPTB.sli_y.Minimum)
        GP.円形HPTB.sli_k.Value = 0
        GP.円形HPTB.sli_R.Value = 0

        GP.円形HPTB.sli_y.Value = ハンドルymin

        ' The _old fields are set to the fresh slider values, so later slider changes are measured
        ' from here.
        GP.円形HPTB.sli_y_old = GP.円形HPTB.sli_y.Value
        GP.円形HPTB.sli_R_old = GP.円形HPTB.sli_R.Value

        GP.円形HPTB.Disable_control_Change = False

        GP.円形HPTB.TB1.Text = ハンドル仮想R.ToString("F2")

    End Sub
    Public Shared Sub 最大値最小値格納()
        Dim ly最小 As Single = Single.MaxValue
        Dim ly最大 As Single = Single.MinValue
        Dim lrmax As Single = Single.MinValue
        Dim lr As Single

        ' With no handle points, fixed defaults apply (radius 2, y from 0 to 2). With exactly one,
        ' the radius is 5 and y runs from 0.5 to 2.
        If GP.ハンドルポイント.Count < 1 Then
            lr = 2
            ly最大 = 2
            ly最小 = 0
        ElseIf GP.ハンドルポイント.Count = 1 Then
            lr = 5
            ly最大 = 2
            ly最小 = 0.5
        Else

            For Each HP In GP.ハンドルポイント

                If HP.point_3D.y > ly最大 Then ly最大 = HP.point_3D.y
                If HP.point_3D.y < ly最小 Then ly最小 = HP.point_3D.y

                ' The radius is measured from the Y axis, not from the points' centre, and then
                ' enlarged by 10%. A farthest distance of 10 gives 11.
                lr = Math.Sqrt(HP.point_3D.x ^ 2 + HP.point_3D.z ^ 2)
                If lr > lrmax Then lrmax = lr
            Next
            lr = lrmax * 1.1
        End If

        ハンドルR = lr
        ハンドル仮想R = lr

        ハンドルymax = ly最大
        ハンドルymin = ly最小

    End Sub

End Class
