' Handles editor actions on the shared GP state: starting straight-line or Bézier addition from
' the hovered handle point, opening coordinate editing, moving the look-at point, marking lines
' and fitting the view to all handle points. 表示Fit changes 表示倍率 step by step and places カメラ位置
' along the camera–target direction. After each step it calls 視点移動 and then Is幅高さ70P以内, which
' checks whether the projected points fit on screen. It then pans until their screen centroid is
' near the viewport centre. Projection needs uprojectLIB's matrices to be copied from
' Mat4_viewProjection and Mat4_Viewport first.
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Media3D
Imports OpenTK

Partial Public Class GP

#Region " ベジエ曲線　直線　追加追加"

#Region "ベジエ曲線　追加"
    ''' <summary>
    ''' Refuses to start when get限界性能 reports that a limit has been exceeded (1 for lines, 2 for
    ''' points). Otherwise it records the hovered object's ID as the start handle point and switches
    ''' the operation mode, so the line itself is created later by whatever handles that mode.
    ''' </summary>
    Public Shared Sub ベジエ曲線追加()
        Dim s1 As String
        Dim i1 As Integer = get限界性能()
        If i1 > 0 Then
            Select Case i1
                Case 1
                    s1 = "線登録数が限界に達しています。"
                Case 2
                    s1 = "点登録数が限界に達しています。"
                Case Else
                    s1 = ""
            End Select
            System.Windows.Forms.MessageBox.Show(s1)
            Exit Sub
        End If

        追加線起点HP = マウスが乗ったObj.ID
        操作モード = 操作モードType.ベジエ曲線追加
    End Sub
#End Region

#Region "直線　追加"
    ''' <summary>
    ''' Same capacity gate and start-point capture as ベジエ曲線追加, but enters the straight-line mode
    ''' instead.
    ''' </summary>
    Public Shared Sub 直線追加()
        Dim s1 As String
        Dim i1 As Integer = get限界性能()
        If i1 > 0 Then
            Select Case i1
                Case 1
                    s1 = "線登録数が限界に達しています。"
                Case 2
                    s1 = "点登録数が限界に達しています。"
                Case Else
                    s1 = ""
            End Select
            System.Windows.Forms.MessageBox.Show(s1)
            Exit Sub
        End If

        追加線起点HP = マウスが乗ったObj.ID
        操作モード = 操作モードType.直線追加
    End Sub
#End Region
#End Region


#Region "座標値編集"
    Public Shared Sub 座標値編集()
        Dim obID = マウスが乗ったObj.ID
        ' Any ID outside the handle-point list, including a negative one, leaves all state
        ' unchanged.
        If obID < 0 OrElse obID > ハンドルポイント.Count - 1 Then Exit Sub
        Dim point1 = ハンドルポイント(obID).point_3D
        最後にクリックされた点 = obID
        IsIn座標値編集 = True
        座標編集中HPID = obID
        ' The text box receives the point as three comma-separated values with three decimals, for
        ' example "1.500 , 0.000 , -2.250".
        MainW_座標値編集.Focus()
        MainW_座標値編集.Text = String.Format("{0:F3} , {1:F3} , {2:f3}", point1.x, point1.y, point1.z)
    End Sub
#End Region

#Region "注視点移動"
    Public Shared Sub 注視点に設定()
        Dim obID = マウスが乗ったObj.ID
        If obID < 0 OrElse obID > ハンドルポイント.Count - 1 Then Exit Sub
        Dim point1 = ハンドルポイント(obID).point_3D
        注視点指定(point1)
        ' Redraws right away so that the new look-at point is visible.
        drawobj()
    End Sub
#End Region

#Region "線　右クリック＿ON/OFF"
    Public Shared Sub 線右クリック＿マークON()
        Dim obID = マウスが乗ったObj.ID
        ' Records a BLK選択 undo entry before the selection flag changes.
        undoRedoClass.addNew({CInt(Gdata.EventNo.BLK選択)})
        線2D_arr(obID).IsSelected = True
    End Sub

    Public Shared Sub 線右クリック＿マークOFF()
        Dim obID = マウスが乗ったObj.ID
        undoRedoClass.addNew({CInt(Gdata.EventNo.BLK選択)})
        線2D_arr(obID).IsSelected = False
    End Sub

#End Region

#Region "表示Fit"
    Public Shared Sub 表示Fit()
        ' Fewer than two handle points have no extent to fit.
        If ハンドルポイント.Count < 2 Then Exit Sub


        Dim IsDoLightMove = False

        Dim point2d As System.Windows.Point

        Dim ボリュームsuu As Double
        Dim ボリュームsuu2 As Double
        Dim vec3 As Vector3
        Dim prevCam As Point3DUser
        Dim IsSizing As Boolean
        prevCam = カメラ位置

        ' If Shift is held, light display is switched on and the light is repositioned once
        ' fitting is done.
        If Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.RightShift) Then
            MainW_CB_Is光源表示.IsChecked = True
            IsDoLightMove = True
        End If

        Dim resBool As Tuple(Of Boolean, System.Windows.Point)
        Dim resBool2 As Tuple(Of Boolean, System.Windows.Point)
        resBool = Is幅高さ70P以内()

        If resBool.Item1 = False Then
            ' The points do not fit yet, so the camera moves out. Each pass scales 表示倍率 and puts
            ' the camera at distance ズーム時距離初期値 × 表示倍率 from 注視点 in its current direction. The pass
            ' ends once the points fit.
            Do 'サイズ比較
                表示倍率 *= const接近倍率変化度 '１以上/  縮小中 /未満


                vec3 = New Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z)
                vec3.NormalizeFast()
                vec3 *= ズーム時距離初期値 * 表示倍率


                カメラ位置 = New Point3DUser(注視点.x + vec3.X, 注視点.y + vec3.Y, 注視点.z + vec3.Z)

                視点移動()
                resBool2 = Is幅高さ70P以内()
                If resBool2.Item1 Then
                    Exit Do
                End If


                ' Stops zooming out beyond a camera distance of 10000. The last camera position is
                ' restored, the factor is scaled back, and IsSizing is set so that panning is
                ' skipped.
                If カメラ距離() > 10000 Then
                    カメラ位置 = prevCam
                    表示倍率 *= 0.7692308F
                    視点移動()
                    IsSizing = True
                    Exit Do
                End If

                prevCam = カメラ位置
            Loop
        Else
            ' The points already fit, so the camera moves in by ×0.7692308 per pass. With
            ' ズーム時距離初期値 = 100 and 表示倍率 = 1, the first pass moves the camera from 100 to about
            ' 76.92. When a pass breaks the fit, that step is undone, which leaves the closest
            ' distance that still fits.
            Do 'サイズ比較
                表示倍率 *= 0.7692308F


                vec3 = New Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z)
                vec3.NormalizeFast()
                vec3 *= ズーム時距離初期値 * 表示倍率

                カメラ位置 = New Point3DUser(注視点.x + vec3.X, 注視点.y + vec3.Y, 注視点.z + vec3.Z)

                視点移動()

                resBool2 = Is幅高さ70P以内()

                If resBool2.Item1 = False Then
                    カメラ位置 = prevCam
                    表示倍率 *= const接近倍率変化度
                    視点移動()
                    Exit Do
                End If

                ' A camera distance below 1 also ends the approach, after the same step-back.
                If カメラ距離() < 1 Then
                    カメラ位置 = prevCam
                    表示倍率 *= const接近倍率変化度
                    視点移動()
                    IsSizing = True
                    Exit Do
                End If

                prevCam = カメラ位置
            Loop
        End If

        表示倍率反映()

        If Not IsSizing Then
            ' Starts from the centroid returned by the first fit test and converts it to a
            ' viewport-relative offset. Each pass moves pan.X by 0.1 against the offset's sign
            ' until the offset falls below 0.06.
            point2d = getPan座標(resBool.Item2)
            ボリュームsuu = point2d.X


            If Math.Abs(ボリュームsuu) > 0.05 Then
                Do
                    pan = New System.Windows.Point(pan.X - 0.1 * Math.Sign(ボリュームsuu), pan.Y)
                    視点移動()
                    resBool = Is幅高さ70P以内()
                    point2d = getPan座標(resBool.Item2)

                    ボリュームsuu = point2d.X
                    If Math.Abs(ボリュームsuu) < 0.06 Then Exit Do
                Loop
            End If

            ボリュームsuu2 = point2d.Y


            ' The vertical pass works the same way, except that pan.Y moves with the offset's
            ' sign.
            If Math.Abs(ボリュームsuu2) > 0.05 Then
                Do
                    pan = New System.Windows.Point(pan.X, pan.Y + 0.1 * Math.Sign(ボリュームsuu2))
                    視点移動()
                    resBool = Is幅高さ70P以内()
                    point2d = getPan座標(resBool.Item2)

                    ボリュームsuu2 = point2d.Y
                    If Math.Abs(ボリュームsuu2) < 0.06 Then Exit Do


                Loop
            End If
        End If


        If IsDoLightMove Then
            ' Places the light on the camera-to-target line at three times that distance from the
            ' camera, which puts it beyond the look-at point.
            vec3 = New Vector3(注視点.x - カメラ位置.x, 注視点.y - カメラ位置.y, 注視点.z - カメラ位置.z)
            vec3 *= 3 '光源表示は距離に影響される
            光源位置 = New Point3DUser(vec3.X + カメラ位置.x, vec3.Y + カメラ位置.y, vec3.Z + カメラ位置.z)

            uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
            uprojectLIB.Mat4__Viewport = Mat4_Viewport

            Dim system_LightPointTemp As System.Windows.Point
            system_LightPointTemp = uprojectLIB._2D投影(光源位置, pan)

            Dim lightPointTemp2 As System.Windows.Point
            Dim s1 As Double
            Dim a1 As Double

            ' Projects the point returned by 光源移動(1,1,False) to measure how many screen pixels one
            ' unit of light movement covers. For example, a light at X=200 whose moved point lands
            ' at 250 gives s1=50 and a1=4. 光源移動距離 is then shifted by these amounts.
            lightPointTemp2 = uprojectLIB._2D投影(光源移動(1.0F, 1.0F, False), pan)

            s1 = Math.Abs(lightPointTemp2.X - system_LightPointTemp.X) / 1 'LightMove比スタート1であること

            a1 = Math.Abs(system_LightPointTemp.X) / s1
            '----------------------
            Dim s2 As Double
            Dim a2 As Double
            s2 = Math.Abs(lightPointTemp2.Y - system_LightPointTemp.Y) / 1 'LightMove比スタート1であること
            a2 = Math.Abs(system_LightPointTemp.Y) / s2

            光源移動(CSng(光源移動距離.X - a1), CSng(光源移動距離.Y + a2), True)
        End If
    End Sub

    ''' <summary>
    ''' Projects every handle point with the current matrices and pan, rounding each to whole
    ''' pixels. The spread in X and Y is divided by the viewport width (index 2) and height (index
    ''' 3). For example, X values from 100 to 750 in a 1000-wide viewport give 0.65. The result is
    ''' true only when both ratios are below 0.7, and the average pixel position is returned
    ''' alongside it.
    ''' </summary>
    Public Shared Function Is幅高さ70P以内() As Tuple(Of Boolean, System.Windows.Point)
        Dim ans As Boolean
        Dim list1 As New List(Of Integer)
        Dim list2 As New List(Of Integer)

        uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = Mat4_Viewport

        For Each hp In ハンドルポイント
            Dim kei = uprojectLIB._2D投影(hp.point_3D, pan)
            list1.Add(CInt(kei.X))
            list2.Add(CInt(kei.Y))
        Next
        Dim w As Single
        Dim h As Single

        w = CSng((list1.Max - list1.Min) / Mat4_Viewport(2))
        h = CSng((list2.Max - list2.Min) / Mat4_Viewport(3))


        If w < 0.7 AndAlso h < 0.7 Then
            ans = True
        Else
            ans = False
        End If

        Dim point2 As New System.Windows.Point(list1.Average, list2.Average)

        Return Tuple.Create(ans, point2)
    End Function

    ''' <summary>
    ''' Maps a pixel position to an offset from the viewport centre in half-viewport units. For
    ''' example, X=600 in an 800-wide viewport gives (600−400)/400 = 0.5.
    ''' </summary>
    Public Shared Function getPan座標(po2 As System.Windows.Point) As System.Windows.Point

        ' A zero-sized viewport returns the centre, which avoids dividing by zero.
        If Mat4_Viewport(2) = 0 OrElse Mat4_Viewport(3) = 0 Then Return New System.Windows.Point(0, 0)

        Dim x = (po2.X - Mat4_Viewport(2) / 2) / (Mat4_Viewport(2) / 2)
        Dim y = (po2.Y - Mat4_Viewport(3) / 2) / (Mat4_Viewport(3) / 2)
        Return New System.Windows.Point(x, y)

    End Function

#End Region

#Region "時間軸"
    ''' <summary>
    ''' Encodes the text as Shift_JIS and appends a single zero byte as a terminator. The ByRef
    ''' argument is left unchanged.
    ''' </summary>
    Public Shared Function strTobytes(ByRef s As String) As List(Of Byte)
        Dim byteArray As Byte() = Encoding.GetEncoding("shift_jis").GetBytes(s)
        Dim byteList = New List(Of Byte)(byteArray)
        byteList.Add(CByte(0))
        Return byteList
    End Function

#End Region


    Public Shared Sub 表示倍率反映()
        Dim v1 As Single
        ' The slider shows the negative logarithm of 表示倍率 with base const接近倍率変化度, so 表示倍率 =
        ' const接近倍率変化度^-2 gives 2. The flag is raised only around this assignment, so handlers
        ' that check it can tell that the change came from here.
        v1 = CSng(-Math.Log(CDbl(表示倍率), const接近倍率変化度))
        MainW_Disable_slider_ValueChanged = True
        MainW_slider_zoom.Value = v1
        MainW_Disable_slider_ValueChanged = False
    End Sub

    ''' <summary>
    ''' Rebuilds ブロック選択された点 from block-selected lines and sets ブロック選択重心 to the average of their
    ''' start–end midpoints. For example, midpoints (0,0,0) and (2,0,0) give (1,0,0). Shared
    ''' endpoints are added once per line, and with no usable line the centroid falls back to 注視点.
    ''' </summary>
    Public Shared Sub ブロック重心求積()
        Dim i As Integer
        Dim tsuSumx As Double
        Dim tsuSumy As Double
        Dim tsuSumz As Double

        Dim tmpPoint As Point3DUser


        ブロック選択された点.Clear()
        For Each kei In 線2D_arr
            If kei.IsBLKSelect = False Then Continue For

            If kei.起点Index > ハンドルポイント.Count - 1 Then
                Continue For
            End If
            If kei.終点Index > ハンドルポイント.Count - 1 Then
                Continue For
            End If

            ブロック選択された点.Add(kei.起点Index)
            ' If a Bézier line's control index is out of range, its start index has already been
            ' added, but its end index and midpoint are not.
            If kei.type1 = 線2DType1.ベジエ Then
                If kei.制御点Index > ハンドルポイント.Count - 1 Then
                    Continue For
                End If
                ブロック選択された点.Add(kei.制御点Index)
            End If
            ブロック選択された点.Add(kei.終点Index)
            tmpPoint =
                get中間点3D(ハンドルポイント(kei.起点Index).point_3D, ハンドルポイント(kei.終点Index).point_3D)
            tsuSumx += tmpPoint.x
            tsuSumy += tmpPoint.y
            tsuSumz += tmpPoint.z
            i += 1


        Next

        If i = 0 Then
            ブロック選択重心 = 注視点
        Else
            ブロック選択重心 = New Point3DUser(CSng(tsuSumx / i), CSng(tsuSumy / i), CSng(tsuSumz / i))
        End If

    End Sub

    ''' <summary>
    ''' Makes 垂直方向ベクトル perpendicular to the view direction. The point 10 units up from the target is
    ''' pushed along the camera ray to length fcLen/cos θ, which puts it on the plane through 注視点
    ''' facing the camera. 水平方向ベクトル is the new vertical rotated 90 degrees about the view direction.
    ''' The returned text gives three pairwise angles in degrees.
    ''' </summary>
    Private Shared Function 垂直方向ベクトル直交化() As String

        Dim vec3 As New Vector3(垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z)
        vec3.Normalize()
        vec3 *= 10
        Dim Point3DUserTemp2 As New Point3DUser(注視点.x + vec3.X, 注視点.y + vec3.Y, 注視点.z + vec3.Z)

        '注視点とカメラ距離
        Dim fcLen = getlength3D(カメラ位置, 注視点)


        '注視点と垂直指定点　角度
        Dim v1 As New Vector3(注視点.x - カメラ位置.x, 注視点.y - カメラ位置.y, 注視点.z - カメラ位置.z) '注視点方向
        Dim v2 As New Vector3(Point3DUserTemp2.x - カメラ位置.x, Point3DUserTemp2.y - カメラ位置.y, Point3DUserTemp2.z - カメラ位置.z) '垂直方向
        v1.Normalize()
        v2.Normalize()
        Dim TempAngle_Rad = CSng(Math.Abs(Math.Acos(CDbl(Vector3.Dot(v1, v2)))))

        Dim b1 = fcLen / Math.Cos(TempAngle_Rad)

        v2 *= CSng(b1)

        Point3DUserTemp2 = New Point3DUser(カメラ位置.x + v2.X, カメラ位置.y + v2.Y, カメラ位置.z + v2.Z)

        垂直方向ベクトル = New Point3DUser(Point3DUserTemp2.x - 注視点.x, Point3DUserTemp2.y - 注視点.y,
                                    Point3DUserTemp2.z - 注視点.z).normalizeFast

        vec3 = New Vector3(垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z)
        Dim p1 = New Point3DUser(注視点.x - カメラ位置.x, 注視点.y - カメラ位置.y, 注視点.z - カメラ位置.z).normalizeFast
        水平方向ベクトル = 任意方向の軸で回転(垂直方向ベクトル, p1, 90).normalizeFast

        Dim v3 As New Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z) '注視点方向
        Dim v4 As New Vector3(垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) '垂直方向
        Dim v5 As New Vector3(水平方向ベクトル.x, 水平方向ベクトル.y, 水平方向ベクトル.z) '水平方向

        v3.NormalizeFast()
        v4.NormalizeFast()
        v5.NormalizeFast()


        Dim z1 = CSng(Math.Abs(180 * (Math.Acos(CDbl(Vector3.Dot(v3, v4))) / Math.PI)))
        Dim x1 = CSng(Math.Abs(180 * (Math.Acos(CDbl(Vector3.Dot(v3, v5))) / Math.PI)))
        Dim z2 = CSng(Math.Abs(180 * (Math.Acos(CDbl(Vector3.Dot(v4, v5))) / Math.PI)))

        Dim s = String.Format("　軸方向修正後　{0:F3} , {1:F3} , {2:F3}", z1, x1, z2)


        Return s


    End Function

    Public Shared Function unittest1_3軸直交(ByRef st As String) As Integer
        Return 0
    End Function




    Public Shared Function get限界性能() As Integer

        ' Lines are checked before points. Both checks use a strict greater-than, so a count equal
        ' to its maximum still returns 0.
        If 線2D_arr.Count > 線最大数 Then
            Return 1 '上限到達　線
        ElseIf ハンドルポイント.Count > ハンドルポイント最大数 Then
            Return 2 '上限到達　点
        Else
            Return 0
        End If
    End Function

End Class
