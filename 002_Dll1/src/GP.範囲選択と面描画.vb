' Implements rectangle selection of lines and a set of immediate OpenGL draw helpers. The two
' selection routines read two corners from 破線描画用線座標, project each line's endpoints, and flag
' matching lines through IsDELSelect. They then redraw and clear the corners, so each call expects
' exactly one fresh pair. Each draw helper switches shaderProg only when it differs, uploads its
' float array into a new VAO/VBO, and describes the interleaved layout with attribute pointers. It
' then issues one DrawArrays and deletes both objects, so no GPU buffer outlives the call.
' drawエルミート2 builds the 18-float records that drawエルミート1 consumes.
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.Windows
Imports Dll_1.uprojectLIB

Partial Public Class GP

    ''' <summary>
    ''' Stores the target in the shared 注視点 before calling the camera routine with 0, so that
    ''' routine sees the new target; swapping the two lines would run it against the old one.
    ''' </summary>
    Public Shared Sub 注視点指定(ByRef target As Point3DUser)
        注視点 = target
        カメラ位置上下回転_注視点中心(0)
    End Sub

    ''' <summary>
    ''' Flags every line with at least one unlocked endpoint inside the dragged rectangle.
    ''' </summary>
    Public Shared Sub 範囲に掛かる線を選択()

        ' Needs at least two entries in 破線描画用線座標; Item(0) and Item(1) throw otherwise. The corners
        ' are in the -1..1 range that the pixel conversion below assumes.
        Dim ax As Windows.Point = 破線描画用線座標.Item(0)
        Dim bx As Windows.Point = 破線描画用線座標.Item(1)

        ' Maps -1..1 to window pixels and flips Y, since window Y grows downward. With a viewport
        ' of 800x600 and ax = (0.5, 0.5), Ww1 = 800*1.5/2 = 600 and Wh1 = 600 - 600*1.5/2 = 150.
        Dim Ww1 As Double = Mat4_Viewport(2) * ((ax.X) + 1) / 2
        Dim Wh1 As Double = Mat4_Viewport(3) - Mat4_Viewport(3) * ((ax.Y) + 1) / 2

        Dim Ww2 As Double = Mat4_Viewport(2) * ((bx.X) + 1) / 2
        Dim Wh2 As Double = Mat4_Viewport(3) - Mat4_Viewport(3) * ((bx.Y) + 1) / 2

        ' Rect built from two points normalises the corner order, so a drag in any direction
        ' yields the same rectangle.
        Dim RECTxy As New Rect(New Windows.Point(Ww1, Wh1), New Windows.Point(Ww2, Wh2))

        Dim IN_arr As New List(Of 線2D_class)

        ' The matrices are copied into the double-underscore fields before any endpoint is
        ' projected in the loop.
        Mat4__viewProjection = Mat4_viewProjection
        Mat4__Viewport = Mat4_Viewport

        For Each va As 線2D_class In 線2D_arr
            ' Lines whose indices point past the end of ハンドルポイント are skipped instead of throwing;
            ' negative indices are not checked.
            If va.起点Index > ハンドルポイント.Count - 1 Then Continue For
            If va.終点Index > ハンドルポイント.Count - 1 Then Continue For
            Dim v1 As ハンドルポイントclass = ハンドルポイント(va.起点Index)
            Dim v2 As ハンドルポイントclass = ハンドルポイント(va.終点Index)
            Dim v1_2d As Windows.Point = uprojectLIB._2D投影(v1.point_3D, pan)
            Dim v2_2d As Windows.Point = uprojectLIB._2D投影(v2.point_3D, pan)

            Dim Is1 As Boolean = False
            Dim Is2 As Boolean = False
            ' A point counts only when it is inside and IsLocked is below 1, so locked points
            ' never select a line.
            If RECTxy.Contains(v1_2d) AndAlso v1.IsLocked < 1 Then Is1 = True
            If RECTxy.Contains(v2_2d) AndAlso v2.IsLocked < 1 Then Is2 = True

            ' Or makes one qualifying endpoint enough, which is what separates this routine from
            ' 範囲に含まれる線を選択.
            If (Is1 Or Is2) Then
                IN_arr.Add(va)
            End If
        Next

        ' An undo entry is pushed only when something will change, and before the flags are set.
        ' An empty selection leaves the undo history untouched but still redraws and clears the
        ' corners.
        If IN_arr.Count > 0 Then
            undoRedoClass.addNew({0, 2})
            For Each n1 As 線2D_class In IN_arr
                n1.IsDELSelect = True
            Next
        End If

        drawobj()

        破線描画用線座標.Clear()

    End Sub

    ''' <summary>
    ''' Flags only lines whose two endpoints are both unlocked and inside the rectangle; otherwise
    ''' identical to 範囲に掛かる線を選択.
    ''' </summary>
    Public Shared Sub 範囲に含まれる線を選択()

        Dim ax As Windows.Point = 破線描画用線座標.Item(0)
        Dim bx As Windows.Point = 破線描画用線座標.Item(1)

        Dim Ww1 As Double = Mat4_Viewport(2) * ((ax.X) + 1) / 2
        Dim Wh1 As Double = Mat4_Viewport(3) - Mat4_Viewport(3) * ((ax.Y) + 1) / 2

        Dim Ww2 As Double = Mat4_Viewport(2) * ((bx.X) + 1) / 2
        Dim Wh2 As Double = Mat4_Viewport(3) - Mat4_Viewport(3) * ((bx.Y) + 1) / 2

        Dim RECTxy As New Rect(New Windows.Point(Ww1, Wh1), New Windows.Point(Ww2, Wh2))

        Dim IN_arr As New List(Of 線2D_class)

        Mat4__viewProjection = Mat4_viewProjection
        Mat4__Viewport = Mat4_Viewport

        For Each va As 線2D_class In 線2D_arr
            If va.起点Index > ハンドルポイント.Count - 1 Then Continue For
            If va.終点Index > ハンドルポイント.Count - 1 Then Continue For
            Dim v1 As ハンドルポイントclass = ハンドルポイント(va.起点Index)
            Dim v2 As ハンドルポイントclass = ハンドルポイント(va.終点Index)
            Dim v1_2d As Windows.Point = uprojectLIB._2D投影(v1.point_3D, pan)
            Dim v2_2d As Windows.Point = uprojectLIB._2D投影(v2.point_3D, pan)

            Dim Is1 As Boolean = False
            Dim Is2 As Boolean = False
            If RECTxy.Contains(v1_2d) AndAlso v1.IsLocked < 1 Then Is1 = True
            If RECTxy.Contains(v2_2d) AndAlso v2.IsLocked < 1 Then Is2 = True

            ' AndAlso requires both endpoints, so a line crossing the rectangle edge is not
            ' selected here.
            If (Is1 AndAlso Is2) Then
                IN_arr.Add(va)
            End If
        Next

        If IN_arr.Count > 0 Then
            undoRedoClass.addNew({0, 2})
            For Each n1 As 線2D_class In IN_arr
                n1.IsDELSelect = True
            Next
        End If

        drawobj()

        破線描画用線座標.Clear()

    End Sub

    ''' <summary>
    ''' Discards the pending corners without selecting anything, then redraws.
    ''' </summary>
    Public Shared Sub 範囲選択キャンセル()

        破線描画用線座標.Clear()

        drawobj()

    End Sub

    ''' <summary>
    ''' Clamps each coordinate beyond ±1 to ±0.999 and appends 8 floats: start, start, end, start.
    ''' Start (1.2, -0.5) and end (0.3, -1.5) become (0.999, -0.5) and (0.3, -0.999). Values between
    ''' 0.999 and 1.0 are left unchanged.
    ''' </summary>
    Public Shared Sub _point2List代入(ByRef ar1 As List(Of Single), v始点 As Windows.Point, v終点 As Windows.Point)
        If v始点.X > 1.0 Then v始点.X = 0.999
        If v始点.Y > 1.0 Then v始点.Y = 0.999
        If v始点.X < -1.0 Then v始点.X = -0.999
        If v始点.Y < -1.0 Then v始点.Y = -0.999

        If v終点.X > 1.0 Then v終点.X = 0.999
        If v終点.Y > 1.0 Then v終点.Y = 0.999
        If v終点.X < -1.0 Then v終点.X = -0.999
        If v終点.Y < -1.0 Then v終点.Y = -0.999

        ar1.Add(CType(v始点.X, Single))
        ar1.Add(CType(v始点.Y, Single))
        ar1.Add(CType(v始点.X, Single))
        ar1.Add(CType(v始点.Y, Single))
        ar1.Add(CType(v終点.X, Single))
        ar1.Add(CType(v終点.Y, Single))
        ar1.Add(CType(v始点.X, Single))
        ar1.Add(CType(v始点.Y, Single))
    End Sub

    ''' <summary>
    ''' Plain Euclidean distance between integer points; (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Shared Function GetDistance2D(p1 As System.Drawing.Point, p2 As System.Drawing.Point) As Single
        Return CType(Math.Sqrt((Math.Pow(p2.X - p1.X, 2) + Math.Pow(p2.Y - p1.Y, 2))), Single)
    End Function

    ''' <summary>
    ''' Distance via the length of the difference of two OpenTK vectors.
    ''' </summary>
    Public Shared Function GetDistance3D(p1 As Point3DUser, p2 As Point3DUser) As Single
        Dim vv1 As Vector3 = New Vector3(p1.x, p1.y, p1.z)
        Dim vv2 As Vector3 = New Vector3(p2.x, p2.y, p2.z)

        Return (vv1 - vv2).Length
    End Function

    ''' <summary>
    ''' Draws one point per 18-float record. Each record holds p1 at 0, p2 at 3, v1 at 6, v2 at 9,
    ''' RGBA colour at 12, 半径 at 16 and 分割数 at 17, matching drawエルミート2. The stride 6*4*3 = 72 bytes
    ''' equals 18 floats.
    ''' </summary>
    Public Shared Sub drawエルミート1(ByRef po2 As Single())
        ' A 36-float array gives num = 2; CInt rounds if the length is not a multiple of 18.
        Dim num As Integer = CInt(po2.Length / 18)
        If shaderProg <> shaderProg__エルミート曲線 Then GP.UseProgram(shaderProg__エルミート曲線)

        Dim LW As Integer = 7

        ' The location is looked up on shaderProg after the switch above, so the screenSize
        ' uniform goes to the Hermite program.
        Dim LocationWH1 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "screenSize")
        GL.Uniform2(LocationWH1, CType(Mat4_Viewport(2), Single), CType(Mat4_Viewport(3), Single))

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, po2.Length * 4, po2, BufferUsageHint.DynamicDraw) ' データを指定する

        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 6 * 4 * 3, 0) ' VAOに位置データを登録する
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_頂点2, 3, VertexAttribPointerType.Float, False, 6 * 4 * 3, 3 * 4)
        GL.EnableVertexAttribArray(AttribLocation_頂点2)

        GL.VertexAttribPointer(AttribLocation_vec1, 3, VertexAttribPointerType.Float, False, 6 * 4 * 3, 6 * 4)
        GL.EnableVertexAttribArray(AttribLocation_vec1)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_vec2, 3, VertexAttribPointerType.Float, False, 6 * 4 * 3, 9 * 4)
        GL.EnableVertexAttribArray(AttribLocation_vec2)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 6 * 4 * 3, 12 * 4)
        GL.EnableVertexAttribArray(AttribLocation_color)

        GL.VertexAttribPointer(AttribLocation_半径, 1, VertexAttribPointerType.Float, False, 6 * 4 * 3, 16 * 4)
        GL.EnableVertexAttribArray(AttribLocation_半径)

        GL.VertexAttribPointer(AttribLocation_分割数, 1, VertexAttribPointerType.Float, False, 6 * 4 * 3, 17 * 4)
        GL.EnableVertexAttribArray(AttribLocation_分割数)    ' 属性インデックスを有効にする）

        GL.PointSize(LW)

        ' With no records the VAO and VBO are still created and deleted, but nothing is drawn.
        If num > 0 Then
            GL.DrawArrays(PrimitiveType.Points, 0, num)
        End If

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)

    End Sub

    ''' <summary>
    ''' Packs the two endpoints and two tangent vectors into one 18-float record with the fixed
    ''' colour (0.9, 1.0, 0.2, 0.6). size and 分割数 are stored as floats in slots 16 and 17. Returning
    ''' a List lets several records be concatenated before conversion to the array drawエルミート1 takes.
    ''' </summary>
    Public Shared Function drawエルミート2(p1 As Point3DUser, p2 As Point3DUser, v1 As Vector3, v2 As Vector3, size As Integer, 分割数 As Integer) As List(Of Single)
        Dim nx As Integer = 6 * 3

        Dim rec As Single() = New Single(nx - 1) {}
        rec(0 + 0) = p1.x
        rec(0 + 1) = p1.y
        rec(0 + 2) = p1.z
        rec(3 + 0) = p2.x
        rec(3 + 1) = p2.y
        rec(3 + 2) = p2.z
        rec(6 + 0) = v1.X
        rec(6 + 1) = v1.Y
        rec(6 + 2) = v1.Z
        rec(9 + 0) = v2.X
        rec(9 + 1) = v2.Y
        rec(9 + 2) = v2.Z
        rec(12 + 0) = 0.9F
        rec(12 + 1) = 1.0F
        rec(12 + 2) = 0.2F
        rec(12 + 3) = 0.6F
        rec(16) = size
        rec(17) = 分割数

        Return New List(Of Single)(rec)
    End Function

    Public Shared Sub drawtri( _
  po As Single(),
  テクスチャー番号 As Integer
)

        ' Rejects texture numbers outside 1 to OpenGL_最大テクスチャー数-1 and empty arrays before any GL
        ' state changes.
        If テクスチャー番号 < 1 OrElse テクスチャー番号 >= OpenGL_最大テクスチャー数 Then Exit Sub
        'エラー処理ここでしておく。テクスチャー番号は、１以上、OpenGL_最大テクスチャー数未満でないとダメ。
        If po.Length < 1 Then Exit Sub
        ' Each vertex is 12 floats, so 72 floats hold 6 vertices; 144 floats give num = 12.
        Dim num As Integer = CType(po.Length / 72 * 6, Integer)
        If shaderProg <> shaderProg_三角形曲面 Then GP.UseProgram(shaderProg_三角形曲面)

        GL.Uniform3(GL.GetUniformLocation(shaderProg, "LightPosition"), 光源位置.x, 光源位置.y, 光源位置.z)
        GL.Uniform3(GL.GetUniformLocation(shaderProg, "HighLightColor"), 1.0F, 1.0F, 1.0F)

        Dim loc_裏面表示フラグ As Integer = GL.GetUniformLocation(shaderProg, "P_uramen")
        ' An indeterminate checkbox reads as unchecked through GetValueOrDefault, sending 0.
        GL.Uniform1(loc_裏面表示フラグ, CSng(If(GP.MainW_CB_Is裏面表示.IsChecked.GetValueOrDefault(), 1, 0)))

        Dim loc_IsHighlightOnフラグ As Integer = GL.GetUniformLocation(shaderProg, "IsHighlightOn")
        GL.Uniform1(loc_IsHighlightOnフラグ, CSng(If(GP.MainW_CB_IsHighlightOn.IsChecked.GetValueOrDefault(), 1, 0)))

        ' Scales 0-255 colour bytes to 0-1, so a channel of 255 becomes 1.0.
        Dim 倍率 As Single = CSng(1 / 255)
        Dim 顔投影モード As Integer = 0

        Dim Location_brushcolor As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "brushcolor")
        If 顔投影TB.CB_Is単色有効.IsChecked = True Then
            GL.Uniform3(Location_brushcolor, 倍率 * 顔投影TB.対象背景色.Color.R, 倍率 * 顔投影TB.対象背景色.Color.G, 倍率 * 顔投影TB.対象背景色.Color.B)
        Else
            ' -1 in every channel is sent when the single-colour option is off.
            GL.Uniform3(Location_brushcolor, -1.0F, -1.0F, -1.0F)
        End If

        ' The outer test admits an indeterminate checkbox, but the inner test requires a definite
        ' value. Mode 1 is therefore reached only when the box is checked and 対象背景texNum equals
        ' this texture.
        If 顔投影TB.CB_Is背景Tex有効.IsChecked = True OrElse (顔投影TB.CB_Is背景Tex有効.IsChecked Is Nothing) Then
            If 顔投影TB.対象背景texNum = テクスチャー番号 AndAlso (顔投影TB.CB_Is背景Tex有効.IsChecked Is Nothing = False) Then
                顔投影モード = 1
            End If
        End If

        ' 全多角形 overrides the texture match, forcing mode 2.
        If 顔投影TB.CB_Is全多角形.IsChecked = True Then
            顔投影モード = 2
        End If
        Dim loc_IsUseKaotouei As Integer = GL.GetUniformLocation(shaderProg, "IsUseKaotouei")
        GL.Uniform1(loc_IsUseKaotouei, CType(顔投影モード, Single))

        ' The texture number serves as both the active unit and the sampler value given to pict00.
        ' The face texture is bound the same way afterward for tex0.
        GP.ActiveTexture(テクスチャー番号)
        GP.BindTexture(テクスチャー番号)

        Dim Location_pict00 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "pict00")
        GL.Uniform1(Location_pict00, テクスチャー番号)

        GP.ActiveTexture(顔投影TB.顔画像texNum)
        GP.BindTexture(顔投影TB.顔画像texNum)

        Dim Location_tex0 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "tex0")
        GL.Uniform1(Location_tex0, 顔投影TB.顔画像texNum)

        Dim LocationWH1 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "pict2d_wh")

        ' L and R are sent negated, B and T as they are.
        GL.Uniform4(LocationWH1, -顔投影TB.顔画像サイズL, -顔投影TB.顔画像サイズR, 顔投影TB.顔画像サイズB, 顔投影TB.顔画像サイズT)   ' テクスチャの幅と高さを渡す

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, po.Length * 4, po, BufferUsageHint.StaticDraw) ' データを指定する

        'グラフィックスカードへのデータ転送
        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 48, 0)
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 48, 12)
        GL.EnableVertexAttribArray(AttribLocation_color)

        GL.VertexAttribPointer(AttribLocation_various, 4, VertexAttribPointerType.Float, False, 48, 28)
        GL.EnableVertexAttribArray(AttribLocation_various)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_various2, 1, VertexAttribPointerType.Float, False, 48, 44)
        GL.EnableVertexAttribArray(AttribLocation_various2)    ' 属性インデックスを有効にする）

        GL.LineWidth(2.0F)

        ' Drawn as patches, so the vertex count is passed as computed above.
        GL.DrawArrays(PrimitiveType.Patches, 0, num)

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)

    End Sub

    ''' <summary>
    ''' Same as drawtri but with the quad program; the vertex layout and uniforms are identical.
    ''' </summary>
    Public Shared Sub drawrect( _
    po As Single(),
    テクスチャー番号 As Integer
)

        If テクスチャー番号 < 1 OrElse テクスチャー番号 >= OpenGL_最大テクスチャー数 Then Exit Sub
        'エラー処理ここでしておく。テクスチャー番号は、１以上、OpenGL_最大テクスチャー数未満でないとダメ。
        If po.Length < 1 Then Exit Sub
        ' 96 floats hold 8 vertices of 12 floats; 192 floats give num = 16.
        Dim num As Integer = CType(po.Length / 96 * 8, Integer)
        If shaderProg <> shaderProg_四角形曲面 Then GP.UseProgram(shaderProg_四角形曲面)

        GL.Uniform3(GL.GetUniformLocation(shaderProg, "LightPosition"), 光源位置.x, 光源位置.y, 光源位置.z)
        GL.Uniform3(GL.GetUniformLocation(shaderProg, "HighLightColor"), 1.0F, 1.0F, 1.0F)

        Dim loc_裏面表示フラグ As Integer = GL.GetUniformLocation(shaderProg, "P_uramen")
        GL.Uniform1(loc_裏面表示フラグ, CSng(If(GP.MainW_CB_Is裏面表示.IsChecked.GetValueOrDefault(), 1, 0)))

        Dim loc_IsHighlightOnフラグ As Integer = GL.GetUniformLocation(shaderProg, "IsHighlightOn")
        GL.Uniform1(loc_IsHighlightOnフラグ, CSng(If(GP.MainW_CB_IsHighlightOn.IsChecked.GetValueOrDefault(), 1, 0)))

        Dim 倍率 As Single = CSng(1 / 255)
        Dim 顔投影モード As Integer = 0

        Dim Location_brushcolor As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "brushcolor")
        If 顔投影TB.CB_Is単色有効.IsChecked = True Then
            GL.Uniform3(Location_brushcolor, 倍率 * 顔投影TB.対象背景色.Color.R, 倍率 * 顔投影TB.対象背景色.Color.G, 倍率 * 顔投影TB.対象背景色.Color.B)
        Else
            GL.Uniform3(Location_brushcolor, -1.0F, -1.0F, -1.0F)
        End If

        If 顔投影TB.CB_Is背景Tex有効.IsChecked = True OrElse (顔投影TB.CB_Is背景Tex有効.IsChecked Is Nothing) Then
            If 顔投影TB.対象背景texNum = テクスチャー番号 AndAlso (顔投影TB.CB_Is背景Tex有効.IsChecked Is Nothing = False) Then
                顔投影モード = 1
            End If
        End If

        If 顔投影TB.CB_Is全多角形.IsChecked = True Then
            顔投影モード = 2
        End If
        Dim loc_IsUseKaotouei As Integer = GL.GetUniformLocation(shaderProg, "IsUseKaotouei")
        GL.Uniform1(loc_IsUseKaotouei, CType(顔投影モード, Single))

        GP.ActiveTexture(テクスチャー番号)
        GP.BindTexture(テクスチャー番号)

        Dim Location_pict00 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "pict00")
        GL.Uniform1(Location_pict00, テクスチャー番号)

        GP.ActiveTexture(顔投影TB.顔画像texNum)
        GP.BindTexture(顔投影TB.顔画像texNum)

        Dim Location_tex0 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "tex0")
        GL.Uniform1(Location_tex0, 顔投影TB.顔画像texNum)

        Dim LocationWH1 As Integer = GL.GetUniformLocation(Dll_1.GP.shaderProg, "pict2d_wh")

        GL.Uniform4(LocationWH1, -顔投影TB.顔画像サイズL, -顔投影TB.顔画像サイズR, 顔投影TB.顔画像サイズB, 顔投影TB.顔画像サイズT)   ' テクスチャの幅と高さを渡す

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, po.Length * 4, po, BufferUsageHint.StaticDraw) ' データを指定する

        'グラフィックスカードへのデータ転送
        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 4 * 12, 0)
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 48, 12)
        GL.EnableVertexAttribArray(AttribLocation_color)

        GL.VertexAttribPointer(AttribLocation_various, 4, VertexAttribPointerType.Float, False, 12 * 4, 7 * 4)
        GL.EnableVertexAttribArray(AttribLocation_various)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_various2, 1, VertexAttribPointerType.Float, False, 12 * 4, 11 * 4)
        GL.EnableVertexAttribArray(AttribLocation_various2)    ' 属性インデックスを有効にする）

        GL.LineWidth(2.0F)

        GL.DrawArrays(PrimitiveType.Patches, 0, num)

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)

    End Sub
    ''' <summary>
    ''' Evaluates a quadratic Bezier by repeated linear interpolation: q toward c and c toward z by
    ''' a, then between those two. For x with q=0, c=2, z=4 and a=0.5, x1q=1, x1c=3 and x4=2.
    ''' </summary>
    Public Shared Function quadratic_bez(vq As Point3DUser, vc As Point3DUser, vz As Point3DUser, a As Single) As Point3DUser

        Dim x1q As Single = vq.x + a * (-vq.x + vc.x)
        Dim y1q As Single = vq.y + a * (-vq.y + vc.y)
        Dim z1q As Single = vq.z + a * (-vq.z + vc.z)

        Dim x1c As Single = vc.x + a * (-vc.x + vz.x)
        Dim y1c As Single = vc.y + a * (-vc.y + vz.y)
        Dim z1c As Single = vc.z + a * (-vc.z + vz.z)

        Dim x4 As Single = x1q + a * (-x1q + x1c)
        Dim y4 As Single = y1q + a * (-y1q + y1c)
        Dim z4 As Single = z1q + a * (-z1q + z1c)

        Return New Point3DUser(x4, y4, z4)
    End Function

    ''' <summary>
    ''' Each vertex is 10 floats: position at 0, pos2 at 12 bytes and RGBA colour at 24, a 40-byte
    ''' stride. Lines mode pairs consecutive vertices into segments.
    ''' </summary>
    Public Shared Sub draw3D直線破線(ByRef po1 As Single(), wd As Integer)
        Dim 頂点数 As Integer = CInt(po1.Count / 10)
        If GP.shaderProg <> GP.shaderProg_直線破線3d Then GP.UseProgram(GP.shaderProg_直線破線3d)

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, po1.Length * 4, po1, BufferUsageHint.StaticDraw) ' データを指定する

        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 40, 0) ' VAOに位置データを登録する
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_pos2, 3, VertexAttribPointerType.Float, False, 40, 12)
        GL.EnableVertexAttribArray(AttribLocation_pos2)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 40, 24)
        GL.EnableVertexAttribArray(AttribLocation_color)

        GL.LineWidth(CType(wd, Single))

        GL.DrawArrays(BeginMode.Lines, 0, 頂点数)

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)

    End Sub

    ''' <summary>
    ''' Variant with 6-float vertices holding position and pos2 only. The colour attribute is not
    ''' enabled in this VAO.
    ''' </summary>
    Public Shared Sub draw3D直線破線2(ByRef po1 As Single(), wd As Integer)
        Dim 頂点数 As Integer = CInt(po1.Count / 6)
        If GP.shaderProg <> GP.shaderProg_直線破線3d Then GP.UseProgram(GP.shaderProg_直線破線3d)

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, po1.Length * 4, po1, BufferUsageHint.StaticDraw) ' データを指定する

        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 24, 0) ' VAOに位置データを登録する
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.VertexAttribPointer(AttribLocation_pos2, 3, VertexAttribPointerType.Float, False, 24, 12)
        GL.EnableVertexAttribArray(AttribLocation_pos2)    ' 属性インデックスを有効にする）

        GL.LineWidth(CType(wd, Single))

        GL.DrawArrays(BeginMode.Lines, 0, 頂点数)

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)
    End Sub

    ''' <summary>
    ''' Flattens the points into x,y,z floats; every three consecutive points form one triangle.
    ''' </summary>
    Public Shared Sub draw三角形ポリゴン(po As List(Of Point3DUser))
        Dim a As Integer
        Dim 頂点数 As Integer = po.Count
        If GP.shaderProg <> GP.shaderProg_三角形ポリゴン Then GP.UseProgram(GP.shaderProg_三角形ポリゴン)
        ' An empty list gives a zero-length array, since the upper bound becomes -1.
        Dim vertices1(頂点数 * 3 - 1) As Single
        a = 0
        For Each p1 As Point3DUser In po
            vertices1(a + 0) = p1.x
            vertices1(a + 1) = p1.y
            vertices1(a + 2) = p1.z
            a += 3
        Next

        Dim vao1 As Integer
        GL.GenVertexArrays(1, vao1)
        GL.BindVertexArray(vao1)
        Dim vbo1 As Integer
        GL.GenBuffers(1, vbo1)    ' VBOをつくる
        GL.BindBuffer(BufferTarget.ArrayBuffer, vbo1)  ' 次の処理対象とする
        GL.BufferData(BufferTarget.ArrayBuffer, vertices1.Length * 4, vertices1, BufferUsageHint.DynamicDraw) ' データを指定する

        GL.VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 3 * 4, 0)
        GL.EnableVertexAttribArray(AttribLocation_頂点)    ' 属性インデックスを有効にする）

        GL.DrawArrays(BeginMode.Triangles, 0, 頂点数)

        GL.DeleteBuffers(1, vbo1)
        GL.DeleteVertexArrays(1, vao1)
    End Sub

End Class
