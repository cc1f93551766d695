' Handles the viewing setup for the shared GP state. It builds view and projection matrices from
' カメラ位置, 注視点 and 垂直方向ベクトル, in either perspective or orthographic mode, and zooms so the point
' under the cursor stays put by adjusting pan. It also binds a shader program and looks up that
' program's vertex attribute locations into the shared AttribLocation_* fields. The rest are
' geometry helpers: axis rotations, normals, midpoints and lengths. Any change to the camera must
' go through 視点移動 before matrices are copied into uprojectLIB, because _2D投影 projects with
' whatever uprojectLIB holds.
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.Windows

Partial Public Class GP
    ''' <summary>
    ''' Moves the camera to a fixed distance from 注視点 along its current viewing direction, then
    ''' shifts pan so the 3D point that was under the cursor projects back onto the previous mouse
    ''' position. The point is sampled before the camera moves, so it is the point under the cursor
    ''' in the old view.
    ''' </summary>
    Public Shared Sub カーソル基準ズーム()
        Dim t = カーソル下の注視面座標()
        Dim po3 = t.Item2
        Dim v = New Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z)
        v.NormalizeFast()

        Dim cam As Point3DUser = カメラ位置
        ' The new distance is ズーム時距離初期値 * 表示倍率. For example, values of 10 and 2 put the camera 20
        ' units from 注視点 along v.
        cam.x = 注視点.x + v.X * ズーム時距離初期値 * 表示倍率
        cam.y = 注視点.y + v.Y * ズーム時距離初期値 * 表示倍率
        cam.z = 注視点.z + v.Z * ズーム時距離初期値 * 表示倍率
        カメラ位置 = cam
        視点移動()

        ' 視点移動 has just rebuilt Mat4_viewProjection. Copying it into uprojectLIB makes the next
        ' projection use the new view rather than the stale one.
        uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = Mat4_Viewport

        Dim マウスPan座標 = getPan座標(New Windows.Point(マウスポイント_前.X, マウスポイント_前.Y))

        ' This is where the remembered point lands on screen after the zoom, expressed in the same
        ' pan coordinates as the mouse position.
        Dim tt3 = getPan座標(uprojectLIB._2D投影(po3, pan))


        Dim rr As New Windows.Point(pan.X, pan.Y)
        ' The gap between the mouse and the projected point is added to pan. For example, mouse
        ' (100, 50) and projected (90, 60) give dx = 10 and dy = -10, so pan.X grows by 10 and
        ' pan.Y also grows by 10, because Y is subtracted.
        Dim dx = マウスPan座標.X - tt3.X
        Dim dy = マウスPan座標.Y - tt3.Y

        rr.X += dx
        rr.Y -= dy

        pan = rr

        ' Redraws once, after both the camera and pan have changed.
        drawobj()
    End Sub

    ''' <summary>
    ''' The argument is a program handle matched against the shared shaderProg_* ids. Each case
    ''' first looks up the attribute locations, then binds the program, and only then calls
    ''' SetMatrix. An unknown id falls into Case Else and changes nothing, so the previous program
    ''' stays bound.
    ''' </summary>
    Public Shared Sub UseProgram(ByVal i As Integer)

        Select Case i
            Case shaderProg_2DTexture
                shader_init_2DTexture(i)
                GL.UseProgram(shaderProg_2DTexture)
                SetMatrix()
            Case shaderProg_三角形曲面
                shader_init_三角形曲面(i)
                GL.UseProgram(shaderProg_三角形曲面)
                SetMatrix()
                ' Each patch of the triangle-surface program takes 6 vertices, so vertex buffers
                ' drawn with it must come in groups of 6.
                GL.PatchParameter(PatchParameterInt.PatchVertices, 6)

            Case shaderProg_四角形曲面
                ' The quad-surface program reuses the triangle-surface attribute lookup (position,
                ' id, pt, pt_2) but takes 8 vertices per patch.
                shader_init_三角形曲面(i)
                GL.UseProgram(shaderProg_四角形曲面)
                SetMatrix()
                GL.PatchParameter(PatchParameterInt.PatchVertices, 8)


            Case shaderProg_球
                shader_init_球(i)
                GL.UseProgram(shaderProg_球)
                SetMatrix()
                ' For the sphere program, each single vertex forms its own patch.
                GL.PatchParameter(PatchParameterInt.PatchVertices, 1)
            Case shaderProg_三四角形1
                shader_init_四角形1(i)
                GL.UseProgram(shaderProg_三四角形1)
                SetMatrix()
            Case shaderProg_LineObj
                shader_init_Line(i)
                GL.UseProgram(shaderProg_LineObj)
                SetMatrix()
            Case shaderProg_Circle
                shader_init_Circle(i)
                GL.UseProgram(shaderProg_Circle)
                SetMatrix()
            Case shaderProg_三角形ポリゴン
                shader_init_三角形ポリゴン(i)
                GL.UseProgram(shaderProg_三角形ポリゴン)
                SetMatrix()
            Case shaderProg_Tess曲線
                shader_init_Tess曲線(i)
                GL.UseProgram(shaderProg_Tess曲線)
                SetMatrix()
                ' Curve patches for the tessellated curve program take 3 vertices each.
                GL.PatchParameter(PatchParameterInt.PatchVertices, 3)
            Case shaderProg_LineObj破線
                shader_init_Line破線(i)
                GL.UseProgram(shaderProg_LineObj破線)
                SetMatrix()
            Case shaderProg_直線破線3d
                shader_init_Line破線3d(i)
                GL.UseProgram(shaderProg_直線破線3d)
                SetMatrix()
            Case shaderProg__エルミート曲線
                shader_init_エルミート曲線(i)
                GL.UseProgram(shaderProg__エルミート曲線)
                SetMatrix()
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' All shader_init_* routines share one pattern. They reset the locations to -1, query them by
    ''' name, and, if any is negative (GetAttribLocation returns -1 for a missing or inactive
    ''' attribute), print a debug message and return without updating shaderProg. Locations that
    ''' were found stay stored even when the routine bails out.
    ''' </summary>
    Private Shared Sub shader_init_2DTexture(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_uv = -1

        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "a_position")
        AttribLocation_uv = GL.GetAttribLocation(プログラム番号, "uv")

        If AttribLocation_頂点 < 0 OrElse AttribLocation_uv < 0 Then
            Debug.Print("頂点,uv　の変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))

            Exit Sub
        End If
        ' shaderProg changes only when every required attribute was found.
        shaderProg = プログラム番号

    End Sub
    Private Shared Sub shader_init_Circle(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_color = -1
        AttribLocation_半径 = -1

        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "color")
        ' The circle program needs three attributes; radius goes into AttribLocation_半径.
        AttribLocation_半径 = GL.GetAttribLocation(プログラム番号, "radius")
        If AttribLocation_頂点 < 0 OrElse AttribLocation_color < 0 OrElse (AttribLocation_半径 < 0) Then
            Debug.Print("position,color　及び　radiusの変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))

            Exit Sub
        End If
        shaderProg = プログラム番号

    End Sub
    Private Shared Sub shader_init_球(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1


        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")

        AttribLocation_color = -1

        ' For the sphere program, the shader's "id" attribute is stored in AttribLocation_color,
        ' so code that feeds that field supplies ids here, not colours.
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "id")

        If AttribLocation_頂点 < 0 OrElse AttribLocation_color < 0 Then
            Debug.Print("a_position , id  の変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))

            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    Private Shared Sub shader_init_三角形曲面(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1


        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")

        AttribLocation_color = -1

        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "id")
        AttribLocation_various = -1
        ' pt and pt_2 go into the general-purpose AttribLocation_various and
        ' AttribLocation_various2 fields.
        AttribLocation_various = GL.GetAttribLocation(プログラム番号, "pt")
        AttribLocation_various2 = -1
        AttribLocation_various2 = GL.GetAttribLocation(プログラム番号, "pt_2")

        If AttribLocation_頂点 < 0 OrElse AttribLocation_color < 0 OrElse AttribLocation_various < 0 OrElse AttribLocation_various2 < 0 Then
            Debug.Print("a_position , id ,pt ,pt_2 の変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))

            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub

    Private Shared Sub shader_init_四角形1(ByVal プログラム番号 As Integer)


        '取得した変数の設定
        AttribLocation_頂点 = -1
        AttribLocation_テクスチャーxy = -1
        AttribLocation_various = -1
        AttribLocation_normal = -1

        '変数の取得
        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        ' For this program, texpos goes into AttribLocation_テクスチャーxy and id into
        ' AttribLocation_various, a different field than the sphere program uses for id.
        AttribLocation_テクスチャーxy = GL.GetAttribLocation(プログラム番号, "texpos")
        AttribLocation_various = GL.GetAttribLocation(プログラム番号, "id")
        AttribLocation_normal = GL.GetAttribLocation(プログラム番号, "normal")


        If AttribLocation_頂点 < 0 OrElse AttribLocation_テクスチャーxy < 0 OrElse AttribLocation_various < 0 OrElse AttribLocation_normal < 0 Then
            Debug.Print("position　他　の変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    Private Shared Sub shader_init_Line(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_color = -1

        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "color")


        If AttribLocation_頂点 < 0 OrElse AttribLocation_color < 0 Then
            Debug.Print("position　及び　colorの変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    ''' <summary>
    ''' The triangle-polygon program requires only the position attribute.
    ''' </summary>
    Private Shared Sub shader_init_三角形ポリゴン(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        If AttribLocation_頂点 < 0 Then
            Debug.Print("position　の変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    Private Shared Sub shader_init_Line破線3d(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_pos2 = -1
        AttribLocation_color = -1
        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        ' The 3D dashed-line program takes a second endpoint in position2 alongside position and
        ' color.
        AttribLocation_pos2 = GL.GetAttribLocation(プログラム番号, "position2")
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "color")

        If AttribLocation_頂点 < 0 OrElse AttribLocation_pos2 < 0 OrElse AttribLocation_color < 0 Then


            Debug.Print("shader_init_Line破線3d position　及び　colorの変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    Private Shared Sub shader_init_Line破線(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_pos2 = -1
        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        AttribLocation_pos2 = GL.GetAttribLocation(プログラム番号, "position2")


        ' Only position and position2 are required here; no colour attribute is looked up.
        If AttribLocation_頂点 < 0 OrElse AttribLocation_pos2 < 0 Then
            Debug.Print("position　及び　colorの変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub

    ''' <summary>
    ''' The Hermite-curve program needs seven attributes: start and next point, colour, radius,
    ''' start and end tangent vectors, and a division count. The flag collects failures from all
    ''' three checks, so any single missing attribute stops the update.
    ''' </summary>
    Public Shared Sub shader_init_エルミート曲線(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_頂点2 = -1
        AttribLocation_color = -1
        AttribLocation_半径 = -1
        AttribLocation_vec1 = -1
        AttribLocation_vec2 = -1
        AttribLocation_分割数 = -1


        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position0")
        AttribLocation_頂点2 = GL.GetAttribLocation(プログラム番号, "position_next")
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "color")
        AttribLocation_半径 = GL.GetAttribLocation(プログラム番号, "radius")
        AttribLocation_vec1 = GL.GetAttribLocation(プログラム番号, "position_vec_s")
        AttribLocation_vec2 = GL.GetAttribLocation(プログラム番号, "position_vec_e")
        AttribLocation_分割数 = GL.GetAttribLocation(プログラム番号, "bunkatu")

        Dim flag As Boolean
        flag = False
        If AttribLocation_頂点 < 0 OrElse AttribLocation_頂点2 < 0 OrElse AttribLocation_color < 0 Then
            flag = True
        End If
        If AttribLocation_半径 < 0 OrElse AttribLocation_vec1 < 0 OrElse AttribLocation_vec2 < 0 Then
            flag = True
        End If

        If AttribLocation_分割数 < 0 Then
            flag = True
        End If
        If flag Then


            Debug.Print("shader_init_エルミート曲線 変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))
            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub

    ''' <summary>
    ''' The tessellated curve program needs position and color.
    ''' </summary>
    Public Shared Sub shader_init_Tess曲線(ByVal プログラム番号 As Integer)

        AttribLocation_頂点 = -1
        AttribLocation_color = -1

        AttribLocation_頂点 = GL.GetAttribLocation(プログラム番号, "position")
        AttribLocation_color = GL.GetAttribLocation(プログラム番号, "color")


        If AttribLocation_頂点 < 0 OrElse AttribLocation_color < 0 Then
            Debug.Print("position　及び　colorの変数設定はできませんでした。" & vbCrLf & "プログラム番号=" & CStr(プログラム番号))


            Exit Sub
        End If
        shaderProg = プログラム番号
    End Sub
    ''' <summary>
    ''' Returns the base point shifted by x方向 along the unit horizontal vector and by y方向 along the
    ''' unit vertical vector. A negative id uses 注視点 as the base and never moves a handle. For
    ''' example, base (0,0,0), 水平 (2,0,0), 垂直 (0,0,5), x = 1 and y = 3 give (1,0,3); lengths don't
    ''' matter because both vectors are normalized.
    ''' </summary>
    Public Shared Function ハンドルポイント移動(ByVal x方向 As Single, ByVal y方向 As Single, ByVal id As Integer, ByVal isPoint移動 As Boolean) As Point3DUser


        Dim po31 As Point3DUser
        If id < 0 Then
            po31 = 注視点
        Else
            po31 = ハンドルポイント(id).point_3D
        End If

        Dim plist As Point3DUser
        Dim v1 As New Vector3(垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z)
        v1.NormalizeFast()
        v1 *= y方向
        Dim v2 As New Vector3(水平方向ベクトル.x, 水平方向ベクトル.y, 水平方向ベクトル.z)
        v2.NormalizeFast()
        v2 *= x方向

        plist = New Point3DUser(po31.x + v2.X + v1.X, po31.y + v2.Y + v1.Y, po31.z + v2.Z + v1.Z)
        If id > -1 Then
            ' The handle is reassigned and redrawn only when isPoint移動 is True; otherwise the
            ' result is just computed and returned.
            If isPoint移動 Then
                Dim h = ハンドルポイント(id)
                h.point_3D = plist
                drawobj()
            End If

        End If

        Return plist
    End Function

    ''' <summary>
    ''' LengthFast gives an approximate length, which is enough for the small-distance check in
    ''' 視点移動.
    ''' </summary>
    Public Shared Function カメラ距離() As Single

        Dim v As New Vector3(カメラ位置.x - 注視点.x, カメラ位置.y - 注視点.y, カメラ位置.z - 注視点.z)

        Return v.LengthFast
    End Function

    Public Shared Sub SetPerspective()

        ' Only an exact 0 is replaced with the initial value. The field of view is in radians,
        ' with the near plane at 0.01 and the far plane at 10000.
        If PerspectiveFovy = 0.0 Then
            PerspectiveFovy = PerspectiveFovy初期値
        End If

        projectionMatrix = Matrix4.CreatePerspectiveFieldOfView(PerspectiveFovy, Perspective縦横比率, 0.01, 10000)
    End Sub
    Public Shared Sub 視点移動forPerspective()

        ' OpenTK composes with row vectors, so the view matrix comes first and the projection
        ' second.
        Mat4_viewProjection = Matrix4.LookAt(カメラ位置.x, カメラ位置.y, カメラ位置.z,
            注視点.x, 注視点.y, 注視点.z,
            垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) * projectionMatrix

    End Sub


    Public Shared Sub 視点移動forOrtho_o()

        ' The perspective pass uses a fixed fovy of 1.425 radians only to measure screen scale.
        ' PerspectiveFovy keeps the user's value for the next perspective view.
        projectionMatrix = Matrix4.CreatePerspectiveFieldOfView(1.425F, Perspective縦横比率, 0.01, 10000)

        ' This temporary perspective view is built only so that _2D投影 can measure how many pixels
        ' one world unit covers at 注視点.
        Mat4_viewProjection = Matrix4.LookAt(カメラ位置.x, カメラ位置.y, カメラ位置.z,
                                    注視点.x, 注視点.y, 注視点.z,
                                    垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) * projectionMatrix

        uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = Mat4_Viewport

        Dim t1 = uprojectLIB._2D投影(New Point3DUser(注視点.x, 注視点.y, 注視点.z), pan)

        ' Projects the point offset one unit along the horizontal vector from 注視点. Its pixel
        ' distance from t1 measures the scale.
        Dim t2 = uprojectLIB._2D投影(ハンドルポイント移動(1, 0, -1, isPoint移動:=False), pan)

        ' A gap under 0.01 pixels falls back to a ratio of 1 instead of dividing by a near-zero
        ' length.
        Dim dd = getlength2D(t1, t2)
        Dim 比率 As Single

        If dd < 0.01 Then
            比率 = 1
        Else
            比率 = 1 / getlength2D(t1, t2)
        End If

        ' Elements 2 and 3 of Mat4_Viewport serve as the pixel width and height. With 50 pixels
        ' per unit and an 800-pixel width, w = 800 / 50 = 16 world units, so the orthographic view
        ' keeps the scale the perspective view had at 注視点.
        Dim w = 比率 * Mat4_Viewport(2)
        Dim h = 比率 * Mat4_Viewport(3)

        ' The depth range runs from -10000 to 10000, so geometry behind the eye along the view
        ' axis is also inside the orthographic volume.
        projectionMatrix = Matrix4.CreateOrthographic(w, h, -10000.0, 10000.0)

        Mat4_viewProjection = Matrix4.LookAt(カメラ位置.x, カメラ位置.y, カメラ位置.z,
                            注視点.x, 注視点.y, 注視点.z,
                            垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) * projectionMatrix

    End Sub
    ''' <summary>
    ''' Computes the same orthographic scale as 視点移動forOrtho_o and also writes the resulting width
    ''' and height to MainW_TB_視点. 視点移動 calls the _o variant, not this one.
    ''' </summary>
    Public Shared Sub 視点移動forOrtho()

        projectionMatrix = Matrix4.CreatePerspectiveFieldOfView(1.425F, Perspective縦横比率, 0.01, 10000)

        Mat4_viewProjection = Matrix4.LookAt(カメラ位置.x, カメラ位置.y, カメラ位置.z,
                                    注視点.x, 注視点.y, 注視点.z,
                                    垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) * projectionMatrix

        uprojectLIB.Mat4__viewProjection = Mat4_viewProjection

        uprojectLIB.Mat4__Viewport = Mat4_Viewport

        Dim t1 = uprojectLIB._2D投影(New Point3DUser(注視点.x, 注視点.y, 注視点.z), pan)

        Dim t2 = uprojectLIB._2D投影(ハンドルポイント移動(1, 0, -1, isPoint移動:=False), pan)

        Dim dd = getlength2D(t1, t2)
        Dim 比率 As Single

        If dd < 0.01 Then
            比率 = 1
        Else
            比率 = 1 / getlength2D(t1, t2)
        End If

        Dim w = 比率 * Mat4_Viewport(2)
        Dim h = 比率 * Mat4_Viewport(3)

        projectionMatrix = Matrix4.CreateOrthographic(w, h, -10000.0, 10000.0)

        Mat4_viewProjection = Matrix4.LookAt(カメラ位置.x, カメラ位置.y, カメラ位置.z,
                            注視点.x, 注視点.y, 注視点.z,
                            垂直方向ベクトル.x, 垂直方向ベクトル.y, 垂直方向ベクトル.z) * projectionMatrix

        MainW_TB_視点.Text = "表示画面幅 " & CInt(w) & "  表示画面高さ " & CInt(h)
    End Sub
    Public Shared Sub 視点移動()
        ' When the camera sits within 0.001 of 注視点, x is nudged by 0.001 so LookAt gets a non-zero
        ' viewing direction.
        If カメラ距離() < 0.001 Then
            カメラ位置 = New Point3DUser(カメラ位置.x + 0.001, カメラ位置.y, カメラ位置.z)
        End If

        ' IsChecked is nullable, so an unset checkbox (Nothing) takes the perspective branch. The
        ' fovy slider is disabled in orthographic mode because that projection never reads
        ' PerspectiveFovy.
        If MainW_CB_IsOrtho.IsChecked = True Then
            MainW_sli_fovy.IsEnabled = False
            視点移動forOrtho_o()
        Else
            MainW_sli_fovy.IsEnabled = True
            SetPerspective()
            視点移動forPerspective()
        End If
    End Sub

    Public Shared Sub 水平垂直Vec更新()

        カメラ位置上下回転_注視点中心(0)

    End Sub

    ''' <summary>
    ''' Builds the rotation matrix for an angle in degrees about an axis through the origin; the
    ''' axis is normalized first. For axis (0,0,1) at 90 degrees, cos = 0 and sin = 1, so M11 = 0,
    ''' M12 = -1, M21 = 1, M22 = 0 and M33 = 1.
    ''' </summary>
    Public Shared Function 任意方向の軸で回転(回転前座標 As Point3DUser, 軸方向 As Point3DUser, 回転角度 As Single) As Point3DUser

        Dim matY As Matrix3

        ' VB arrays declared with (3) hold four elements; only indices 0 to 2 are filled, and
        ' index 3 stays 0.
        Dim Xp3(3) As Single, Xp4(3) As Single 'クォータニオン
        Dim Output(3) As Single


        Dim v As New Vector3(軸方向.x, 軸方向.y, 軸方向.z)
        v.NormalizeFast()
        Dim rad As Single = CSng(Math.PI * (回転角度 / 180))



        Xp4(0) = 回転前座標.x
        Xp4(1) = 回転前座標.y
        Xp4(2) = 回転前座標.z

        Xp3(0) = v.X
        Xp3(1) = v.Y
        Xp3(2) = v.Z

        Dim cos = CSng(Math.Cos(rad))
        Dim sin = CSng(Math.Sin(rad))
        Dim x = Xp3(0)
        Dim y = Xp3(1)
        Dim z = Xp3(2)
        Dim xx As Single
        xx = 1.0F - cos
        matY.M11 = x * x * xx + cos
        matY.M12 = x * y * xx - z * sin
        matY.M13 = x * z * xx + y * sin

        matY.M21 = x * y * xx + z * sin
        matY.M22 = y * y * xx + cos
        matY.M23 = y * z * xx - x * sin

        matY.M31 = x * z * xx - y * sin
        matY.M32 = y * z * xx + x * sin
        matY.M33 = z * z * xx + cos

        Output = uprojectLIB.mult_matrix_vec31(matY, Xp4)

        Return New Point3DUser(Output(0), Output(1), Output(2))
    End Function

    ''' <summary>
    ''' Unlike the Point3DUser overload, this one does not normalize the axis, so callers must pass
    ''' a unit vector for a pure rotation.
    ''' </summary>
    Public Shared Function 任意方向の軸で回転(回転前座標 As Point3DUser, 軸方向 As Vector3, 回転角度 As Single) As Vector3

        Dim Output As Vector3
        Dim matY As Matrix3

        Dim Xp3(3) As Single, Xp4(3) As Single 'クォータニオン
        Dim PY() As Single


        Dim rad As Single = CSng(Math.PI * (回転角度 / 180))


        Xp4(0) = 回転前座標.x
        Xp4(1) = 回転前座標.y
        Xp4(2) = 回転前座標.z

        Xp3(0) = 軸方向.X
        Xp3(1) = 軸方向.Y
        Xp3(2) = 軸方向.Z

        Dim cos = CSng(Math.Cos(rad))
        Dim sin = CSng(Math.Sin(rad))
        Dim x = Xp3(0)
        Dim y = Xp3(1)
        Dim z = Xp3(2)
        Dim xx As Single
        xx = 1.0F - cos
        matY.M11 = x * x * xx + cos
        matY.M12 = x * y * xx - z * sin
        matY.M13 = x * z * xx + y * sin

        matY.M21 = x * y * xx + z * sin
        matY.M22 = y * y * xx + cos
        matY.M23 = y * z * xx - x * sin

        matY.M31 = x * z * xx - y * sin
        matY.M32 = y * z * xx + x * sin
        matY.M33 = z * z * xx + cos

        PY = uprojectLIB.mult_matrix_vec31(matY, Xp4)

        Output = New Vector3(PY(0), PY(1), PY(2))

        Return Output
    End Function

    ''' <summary>
    ''' The axis passes through the 注視点 argument, which shadows the shared field. The point is
    ''' shifted so that pivot sits at the origin, rotated, and shifted back.
    ''' </summary>
    Public Shared Function 任意方向の軸で回転_注視点中心(回転前座標 As Point3DUser, 軸方向 As Point3DUser, 回転角度 As Single, 注視点 As Point3DUser) As Point3DUser

        Dim matY As Matrix3

        Dim Xp3(3) As Single, Xp4(3) As Single 'クォータニオン
        Dim Output(3) As Single


        Dim v As New Vector3(軸方向.x, 軸方向.y, 軸方向.z)
        v.NormalizeFast()
        Dim rad As Single = CSng(Math.PI * (回転角度 / 180))


        Xp4(0) = 回転前座標.x - 注視点.x
        Xp4(1) = 回転前座標.y - 注視点.y
        Xp4(2) = 回転前座標.z - 注視点.z

        Xp3(0) = v.X
        Xp3(1) = v.Y
        Xp3(2) = v.Z

        Dim cos = CSng(Math.Cos(rad))
        Dim sin = CSng(Math.Sin(rad))
        Dim x = Xp3(0)
        Dim y = Xp3(1)
        Dim z = Xp3(2)
        Dim xx As Single
        xx = 1.0F - cos
        matY.M11 = x * x * xx + cos
        matY.M12 = x * y * xx - z * sin
        matY.M13 = x * z * xx + y * sin

        matY.M21 = x * y * xx + z * sin
        matY.M22 = y * y * xx + cos
        matY.M23 = y * z * xx - x * sin

        matY.M31 = x * z * xx - y * sin
        matY.M32 = y * z * xx + x * sin
        matY.M33 = z * z * xx + cos

        Output = uprojectLIB.mult_matrix_vec31(matY, Xp4)

        Return New Point3DUser(Output(0) + 注視点.x, Output(1) + 注視点.y, Output(2) + 注視点.z)
    End Function
    Public Shared Function 任意方向の軸で回転2(回転前座標 As Point3DUser, 軸方向 As Point3DUser, 回転角度 As Single, 注視点 As Point3DUser) As Point3DUser

        Dim matY As Matrix3

        Dim Xp3(3) As Single, Xp4(3) As Single 'クォータニオン
        Dim Output(3) As Single


        Dim v As New Vector3(軸方向.x, 軸方向.y, 軸方向.z)

        ' The axis is the direction from 注視点 to the point given as 軸方向, which replaces the value
        ' set just above. For example, 注視点 (1,1,1) and 軸方向 (1,1,3) rotate about the Z direction
        ' through (1,1,1).
        v = New Vector3(軸方向.x - 注視点.x, 軸方向.y - 注視点.y, 軸方向.z - 注視点.z)

        v.NormalizeFast()
        Dim rad As Single = CSng(Math.PI * (回転角度 / 180))


        Xp4(0) = 回転前座標.x - 注視点.x
        Xp4(1) = 回転前座標.y - 注視点.y
        Xp4(2) = 回転前座標.z - 注視点.z

        Xp3(0) = v.X
        Xp3(1) = v.Y
        Xp3(2) = v.Z

        Dim cos = CSng(Math.Cos(rad))
        Dim sin = CSng(Math.Sin(rad))
        Dim x = Xp3(0)
        Dim y = Xp3(1)
        Dim z = Xp3(2)
        Dim xx As Single
        xx = 1.0F - cos
        matY.M11 = x * x * xx + cos
        matY.M12 = x * y * xx - z * sin
        matY.M13 = x * z * xx + y * sin

        matY.M21 = x * y * xx + z * sin
        matY.M22 = y * y * xx + cos
        matY.M23 = y * z * xx - x * sin

        matY.M31 = x * z * xx - y * sin
        matY.M32 = y * z * xx + x * sin
        matY.M33 = z * z * xx + cos

        Output = uprojectLIB.mult_matrix_vec31(matY, Xp4)

        Return New Point3DUser(Output(0) + 注視点.x, Output(1) + 注視点.y, Output(2) + 注視点.z)
    End Function

    ''' <summary>
    ''' WPF Quaternion takes its angle in degrees. RotateAt appends each rotation about 回転中心, and
    ''' WPF uses row vectors, so the point is turned about Z, then X, then Y; changing that order
    ''' changes the result.
    ''' </summary>
    Public Shared Function Point3DUser回転2(po3 As Point3DUser, 回転x As Integer, 回転y As Integer, 回転z As Integer, 回転中心 As Point3DUser) As Point3DUser

        Dim rx = New System.Windows.Media.Media3D.Quaternion(New System.Windows.Media.Media3D.Vector3D(1, 0, 0), 回転x)
        Dim ry = New System.Windows.Media.Media3D.Quaternion(New System.Windows.Media.Media3D.Vector3D(0, 1, 0), 回転y)
        Dim rz = New System.Windows.Media.Media3D.Quaternion(New System.Windows.Media.Media3D.Vector3D(0, 0, 1), 回転z)
        Dim m = System.Windows.Media.Media3D.Matrix3D.Identity
        m.RotateAt(rz, 回転中心.convertto)
        m.RotateAt(rx, 回転中心.convertto)
        m.RotateAt(ry, 回転中心.convertto)
        Dim pR = System.Windows.Media.Media3D.Point3D.Multiply(po3.convertto, m)
        Return New Point3DUser(pR.X, pR.Y, pR.Z)
    End Function
    ''' <summary>
    ''' The normal is (po33 - po31) × (po32 - po31), normalized, so swapping po32 and po33 flips it.
    ''' For po31 = 0, po32 = (1,0,0) and po33 = (0,1,0), the result is (0,0,-1).
    ''' </summary>
    Public Shared Function get三角形法線(po31 As Point3DUser, po32 As Point3DUser, po33 As Point3DUser) As Vector3

        Dim v3 As Vector3, v1 As Vector3, v2 As Vector3

        v1 = New Vector3(po33.x - po31.x, po33.y - po31.y, po33.z - po31.z)
        v2 = New Vector3(po32.x - po31.x, po32.y - po31.y, po32.z - po31.z)

        v3 = Vector3.Cross(v1, v2)
        v3.NormalizeFast()

        Return v3
    End Function
    ''' <summary>
    ''' Averages the normals of triangles (1,3,4) and (1,2,3), both taken with the same winding as
    ''' get三角形法線. Halving the sum does not change the direction after NormalizeFast.
    ''' </summary>
    Public Shared Function get四角形法線(po31 As Point3DUser, po32 As Point3DUser, po33 As Point3DUser, po34 As Point3DUser) As Vector3

        Dim v3 As Vector3, v1 As Vector3, v2 As Vector3, v4 As Vector3

        v1 = New Vector3(po34.x - po31.x, po34.y - po31.y, po34.z - po31.z)
        v2 = New Vector3(po33.x - po31.x, po33.y - po31.y, po33.z - po31.z)

        v3 = Vector3.Cross(v1, v2)

        v1 = New Vector3(po33.x - po31.x, po33.y - po31.y, po33.z - po31.z)
        v2 = New Vector3(po32.x - po31.x, po32.y - po31.y, po32.z - po31.z)

        v4 = Vector3.Cross(v1, v2)

        v3 = (v3 + v4) / 2
        v3.NormalizeFast()

        Return v3
    End Function
    Public Shared Function get中間点2D(p1 As Windows.Point, p2 As Windows.Point) As Windows.Point

        Dim x = (p1.X + p2.X) / 2
        Dim y = (p1.Y + p2.Y) / 2

        Return New Windows.Point(x, y)
    End Function
    Public Shared Function get中間点3D(p1 As Point3DUser, p2 As Point3DUser) As Point3DUser

        Dim x = (p1.x + p2.x) / 2
        Dim y = (p1.y + p2.y) / 2
        Dim z = (p1.z + p2.z) / 2

        Return New Point3DUser(x, y, z)
    End Function

    ''' <summary>
    ''' LengthFast is OpenTK's approximate length, so results carry a small relative error.
    ''' </summary>
    Public Shared Function getlength3D(p1 As Point3DUser, p2 As Point3DUser) As Single

        Dim v As New Vector3(p2.x - p1.x, p2.y - p1.y, p2.z - p1.z)

        Return v.LengthFast
    End Function

    Public Shared Function getlength2D(p1 As Windows.Point, p2 As Windows.Point) As Single

        Dim v As New Vector2(p2.X - p1.X, p2.Y - p1.Y)

        Return v.LengthFast
    End Function
End Class
