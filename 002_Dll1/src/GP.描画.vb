' Draws with OpenGL and updates the view and the main window's texture display. Most draw routines
' share one pattern: pick a shader program, set its uniforms, upload an interleaved float array
' into a temporary VAO/VBO, draw, then delete both objects. Mouse-wheel zoom either scales the
' background-image quad held in v_position_g or changes 表示倍率 before the view is reapplied. The
' quad's coordinates are reused by 背景画像サイズ調整 and the background zoom, and draw2D四角形 draws four x,y
' pairs as a triangle fan. Uniform lookups go through shaderProg, so they apply to whatever
' program is active when the call is made.
Option Explicit On

Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Graphics.OpenGL.GL
Imports System.IO

Partial Public Class GP

    ''' <summary>
    ''' Each wheel step multiplies or divides by this factor, for both the camera and the background
    ''' quad. Starting at 1.0, two zoom-out steps give 1.3 and then 1.69, and one step the other way
    ''' divides by 1.3.
    ''' </summary>
    Public Const const接近倍率変化度 As Single = 1.3 'マウスホイールによる接近、遠ざかりの倍率


    '==############################################
    '==############################################
    '==############################################
#Region "描画"
    ''' <summary>
    ''' Draws each vertex as a point sprite. po2 holds 8 floats per vertex: position (3), RGBA (4)
    ''' and radius (1), so 16 floats give 2 points.
    ''' </summary>
    Public Shared Sub drawCircle3D_col4(ByRef po2 As Single(), ID埋め込み As Boolean, size As Integer, Is平行透視 As Boolean, Is2D As Boolean)
        Dim 頂点Count = CInt(po2.Length / (1 + 3 + 4))
        ' The uniforms below are set through shaderProg, so the circle program has to be active
        ' before they are written.
        If shaderProg <> shaderProg_Circle Then UseProgram(shaderProg_Circle)

        'スクリーンサイズ指定
        Dim u1 As Integer
        u1 = GetUniformLocation(shaderProg, "screenSize")
        Uniform2(u1, CSng(Mat4_Viewport(2)), CSng(Mat4_Viewport(3)))
        'ID埋め込みの場合のuniform
        u1 = GetUniformLocation(shaderProg, "Idmaifu")
        If ID埋め込み = True Then
            Uniform1(u1, 1.0!)
        Else
            Uniform1(u1, 0.0!)
        End If
        '透視タイプのuniform
        u1 = GetUniformLocation(shaderProg, "IsPerspective")
        ' Is2D wins over Is平行透視. The shader gets -1 for 2D, 0 for a parallel projection and 1 for
        ' a perspective one.
        If Is2D Then
            Uniform1(u1, -1.0!) '-1:2Dの時
        Else
            If Is平行透視 Then
                Uniform1(u1, 0.0!)
            Else
                Uniform1(u1, 1.0!)
            End If
        End If

        ' The VAO and VBO exist only for this one draw and are deleted right after it, so no GL
        ' buffer state carries over between calls.
        Dim vao As Integer
        ' VAO(VertexArrayObject) を作成し、バインドする
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        ' VBO(VertexBufferObject) 作成、データコピー
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, po2.Length * 4, po2, BufferUsageHint.DynamicDraw)
        ' VAO に VBO をバインドする
        VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 8 * 4, 0 * 4)
        EnableVertexAttribArray(AttribLocation_頂点)
        VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 8 * 4, 3 * 4)
        EnableVertexAttribArray(AttribLocation_color)
        VertexAttribPointer(AttribLocation_半径, 1, VertexAttribPointerType.Float, False, 8 * 4, 7 * 4)
        EnableVertexAttribArray(AttribLocation_半径)

        GL.PointSize(size)
        ' An empty array skips the draw call, but the temporary objects are still created and
        ' deleted.
        If 頂点Count > 0 Then DrawArrays(PrimitiveType.Points, 0, 頂点Count)


        DeleteBuffers(1, vbo)
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ

    End Sub

    ''' <summary>
    ''' Builds 7-float vertices (position, then RGBA) from the point list. Every vertex gets the
    ''' brush's 0–255 bytes scaled to 0–1, and opacity as alpha. No program is selected here, so the
    ''' caller's active program receives UseTexture = 0 and the attributes.
    ''' </summary>
    Public Shared Sub drawDot3D_col4(po As List(Of Point3DUser), 塗り色 As System.Windows.Media.SolidColorBrush, size As Integer, opacity As Single)
        Dim i As Integer
        Dim 頂点Count = po.Count
        ' An empty list gives an array with upper bound -1, which is an empty array, so both
        ' arrays are empty and DrawArrays gets a count of 0.
        Dim v(頂点Count * 3 - 1) As Object
        i = 0
        For Each p In po
            v(i + 0) = p.x
            v(i + 1) = p.y
            v(i + 2) = p.z
            i += 3
        Next
        Dim vertices(7 * 頂点Count - 1) As Single
        For i = 0 To 頂点Count - 1
            vertices(i * 7 + 0) = v(i * 3 + 0)
            vertices(i * 7 + 1) = v(i * 3 + 1)
            vertices(i * 7 + 2) = v(i * 3 + 2)
            vertices(i * 7 + 3) = 塗り色.Color.R / 255
            vertices(i * 7 + 4) = 塗り色.Color.G / 255
            vertices(i * 7 + 5) = 塗り色.Color.B / 255
            vertices(i * 7 + 6) = opacity
        Next

        Dim u1 = GetUniformLocation(shaderProg, "UseTexture")
        Uniform1(u1, 0)

        Dim vao As Integer
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, vertices.Length * 4, vertices, BufferUsageHint.DynamicDraw)
        VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 7 * 4, 0 * 4)
        EnableVertexAttribArray(AttribLocation_頂点)
        VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 7 * 4, 3 * 4)
        EnableVertexAttribArray(AttribLocation_color)
        GL.PointSize(size)
        DrawArrays(PrimitiveType.Points, 0, 頂点Count)
        DeleteBuffers(1, vbo) '----これ１個でも飛ぶ
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ

    End Sub

    'Bezier Tessellation関連-------------------------------------------------------
    Public Shared Sub drawLineTess(ByRef po1 As Single(), wd As Integer, IsDrawIn破線 As Boolean)
        'Tessellation（テッセレーション）内部でベジ－曲線を生成
        Dim 頂点Count = CInt(po1.Length / (5 * 3) * 3)

        If shaderProg <> shaderProg_Tess曲線 Then UseProgram(shaderProg_Tess曲線)

        Dim u As Integer
        u = GetUniformLocation(shaderProg, "TessTCS_p1")
        ' Passes the detected graphics-board type to the tessellation control stage as a float.
        Uniform1(u, CSng(グラフィックボードタイプ))

        'ラインタイプuniform
        Dim u1 As Integer
        If IsDrawIn破線 Then
            u1 = 1
        Else
            u1 = 0
        End If
        u = GetUniformLocation(shaderProg, "DotLine")
        Uniform1(u, CSng(u1))

        Dim vao As Integer
        ' VAO(VertexArrayObject) を作成し、バインドする
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        ' VBO(VertexBufferObject) 作成、データコピー
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, po1.Length * 4, po1, BufferUsageHint.StaticDraw)
        ' VAO に VBO をバインドする
        VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 5 * 4, 0)
        EnableVertexAttribArray(AttribLocation_頂点)
        ' Only 2 components are bound to the colour attribute here, read from byte 12 of each
        ' 20-byte vertex.
        VertexAttribPointer(AttribLocation_color, 2, VertexAttribPointerType.Float, False, 5 * 4, 3 * 4)
        EnableVertexAttribArray(AttribLocation_color)
        GL.LineWidth(wd)

        DrawArrays(PrimitiveType.Patches, 0, 頂点Count)

        DeleteBuffers(1, vbo)
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ

    End Sub

    ''' <summary>
    ''' Draws independent segments: each consecutive pair of list points forms one line, so an odd
    ''' last point is not drawn. With IsID埋め込み, the colour channels carry the ID instead of the
    ''' brush colour, for use by a picking pass.
    ''' </summary>
    Public Shared Sub drawLine3D_col4(po As List(Of Point3DUser), IsID埋め込み As Boolean, ID As Integer, IsHit As Boolean,
                                      塗り色 As System.Windows.Media.SolidColorBrush, 太さ As Integer, opacity As Single, IsTexture使用 As Boolean)
        Dim i As Integer
        Dim 頂点Count = po.Count
        If shaderProg <> shaderProg_LineObj Then UseProgram(shaderProg_LineObj)
        ' A missing brush falls back to black, so the colour branch below never reads Nothing.
        If 塗り色 Is Nothing Then 塗り色 = System.Windows.Media.Brushes.Black
        Dim v(頂点Count * 3 - 1) As Object
        i = 0
        For Each p In po
            v(i + 0) = p.x
            v(i + 1) = p.y
            v(i + 2) = p.z
            i += 3
        Next
        Dim vertices(7 * 頂点Count - 1) As Single
        For i = 0 To 頂点Count - 1
            vertices(i * 7 + 0) = v(i * 3 + 0)
            vertices(i * 7 + 1) = v(i * 3 + 1)
            vertices(i * 7 + 2) = v(i * 3 + 2)
            If IsID埋め込み Then
                ' The ID is split into three bytes, high to low, giving R, G and B. For ID
                ' &H012345, R = 1/255, G = &H23/255 and B = &H45/255. Alpha is written as 255, not
                ' 1.
                vertices(i * 7 + 3) = (ID And &HFF0000) / 65536 / 255
                vertices(i * 7 + 4) = (ID And &HFF00) / 256 / 255
                vertices(i * 7 + 5) = (ID And &HFF) / 255
                vertices(i * 7 + 6) = 255
            Else
                vertices(i * 7 + 3) = 塗り色.Color.R / 255
                vertices(i * 7 + 4) = 塗り色.Color.G / 255
                vertices(i * 7 + 5) = 塗り色.Color.B / 255

                vertices(i * 7 + 6) = opacity
            End If
        Next

        Dim u1 = GetUniformLocation(shaderProg, "UseTexture")
        Uniform1(u1, If(IsTexture使用, 1, 0))

        u1 = GetUniformLocation(shaderProg, "f1a")
        ' f1a is 1 only for a hit line drawn in normal colours. ID drawing always sends 0.
        Uniform1(u1, If(IsID埋め込み OrElse Not IsHit, 0, 1)) '太い点線が必要な時に使用

        Dim vao As Integer
        ' VAO(VertexArrayObject) を作成し、バインドする
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        ' VBO(VertexBufferObject) 作成、データコピー
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, vertices.Length * 4, vertices, BufferUsageHint.DynamicDraw)
        ' VAO に VBO をバインドする
        VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 7 * 4, 0 * 4)
        EnableVertexAttribArray(AttribLocation_頂点)
        VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 7 * 4, 3 * 4)
        EnableVertexAttribArray(AttribLocation_color)

        ' ID lines use the widest width the driver reports (the upper bound of LineWidthRange), so
        ' picking covers as many pixels as possible regardless of 太さ.
        If IsID埋め込み Then
            Dim flt(1) As Single
            GL.GetFloat(GetPName.LineWidthRange, flt)
            LineWidth(flt(1))
        Else
            GL.LineWidth(太さ)
        End If
        DrawArrays(PrimitiveType.Lines, 0, 頂点Count)
        DeleteBuffers(1, vbo) '----------------これ１個でも飛ぶ
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ

    End Sub

    ''' <summary>
    ''' Draws a 2D textured quad from client-side arrays instead of a VBO. v_position and v_uv each
    ''' need at least 8 floats: four x,y pairs drawn as a triangle fan. Depth writes are turned off
    ''' here and are not turned back on in this method.
    ''' </summary>
    Public Shared Sub draw2D四角形(ByRef v_position As Single(), ByRef v_uv As Single(), テクスチャー番号 As Integer)
        GL.DepthMask(False)

        If shaderProg <> shaderProg_2DTexture Then UseProgram(shaderProg_2DTexture)
        Dim UseTexture値 As Single = 0
        ' A negative number means no texture: UseTexture becomes -1 and the sampler points at unit
        ' 0. Numbers from 1 to OpenGL_最大テクスチャー数 - 1 bind that texture. 0, or anything at or above
        ' the limit, returns without drawing.
        If テクスチャー番号 < 0 Then
            UseTexture値 = -1
            テクスチャー番号 = 0
        ElseIf テクスチャー番号 >= 1 AndAlso テクスチャー番号 < OpenGL_最大テクスチャー数 Then
            ActiveTexture(テクスチャー番号)
            BindTexture(テクスチャー番号)
        Else
            Exit Sub
        End If
        'Texture使用処理
        Dim u1 As Integer
        u1 = GetUniformLocation(shaderProg, "UseTexture")
        Uniform1(u1, UseTexture値)

        'UseTextureタイプのuniformセット
        u1 = GetUniformLocation(shaderProg, "texture0")
        Uniform1(u1, テクスチャー番号)

        EnableVertexAttribArray(AttribLocation_頂点)
        EnableVertexAttribArray(AttribLocation_uv)
        VertexAttribPointer(Of Single)(AttribLocation_頂点, 2, VertexAttribPointerType.Float, False, 0, v_position)

        VertexAttribPointer(Of Single)(AttribLocation_uv, 2, VertexAttribPointerType.Float, False, 0, v_uv)

        DrawArrays(PrimitiveType.TriangleFan, 0, 4)

    End Sub

    ''' <summary>
    ''' po2 is already packed as 7 floats per vertex (position + RGBA), so 28 floats give 4 vertices
    ''' and 2 segments. Texture use and the hit-line flag are both forced to 0.
    ''' </summary>
    Public Shared Sub draw3D直線(po2 As Single(), 太さ As Integer)
        Dim 頂点Count = CInt(po2.Count / 7)
        If shaderProg <> shaderProg_LineObj Then UseProgram(shaderProg_LineObj)
        Dim u1 As Integer
        'Texture使用処理
        u1 = GetUniformLocation(shaderProg, "UseTexture")
        Uniform1(u1, 0)

        'Texture境界線描画処理
        u1 = GetUniformLocation(shaderProg, "f1a")
        Uniform1(u1, 0) '固定ラインなので0


        Dim vao As Integer
        ' VAO(VertexArrayObject) を作成し、バインドする
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        ' VBO(VertexBufferObject) 作成、データコピー
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, po2.Length * 4, po2, BufferUsageHint.DynamicDraw)
        ' VAO に VBO をバインドする
        VertexAttribPointer(AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 7 * 4, 0 * 4)
        EnableVertexAttribArray(AttribLocation_頂点)
        VertexAttribPointer(AttribLocation_color, 4, VertexAttribPointerType.Float, False, 7 * 4, 3 * 4)
        EnableVertexAttribArray(AttribLocation_color)
        GL.LineWidth(太さ)
        DrawArrays(PrimitiveType.Lines, 0, 頂点Count)
        DeleteBuffers(1, vbo)
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ
    End Sub

    ''' <summary>
    ''' Each vertex is 4 floats: the first two feed the position attribute and the next two feed
    ''' pos2. The stride is 16 bytes and pos2 starts at byte 8, so 16 floats give 4 vertices and 2
    ''' dashed segments.
    ''' </summary>
    Public Shared Sub drawLine2D_col4破線(po2 As Single(), 太さ As Integer)
        Dim 頂点Count = CInt(po2.Count / 4)
        If shaderProg <> shaderProg_LineObj破線 Then UseProgram(shaderProg_LineObj破線)
        Dim vao As Integer
        ' VAO(VertexArrayObject) を作成し、バインドする
        GenVertexArrays(1, vao)
        BindVertexArray(vao)
        ' VBO(VertexBufferObject) 作成、データコピー
        Dim vbo As Integer
        GenBuffers(1, vbo)
        BindBuffer(BufferTarget.ArrayBuffer, vbo)
        BufferData(BufferTarget.ArrayBuffer, po2.Length * 4, po2, BufferUsageHint.DynamicDraw)
        ' VAO に VBO をバインドする

        VertexAttribPointer(AttribLocation_頂点, 2, VertexAttribPointerType.Float, False, 8 * 2, 0)
        EnableVertexAttribArray(AttribLocation_頂点)
        VertexAttribPointer(AttribLocation_pos2, 2, VertexAttribPointerType.Float, False, 8 * 2, 4 * 2)
        EnableVertexAttribArray(AttribLocation_pos2)
        GL.LineWidth(太さ)
        DrawArrays(PrimitiveType.Lines, 0, 頂点Count)

        DeleteBuffers(1, vbo)
        DeleteVertexArrays(1, vao) '-----------------これ１個でも飛ぶ

    End Sub

    'GraphicsCardClaim関連

    Public Shared Function GLバージョン解析(ByRef s As String) As Integer
        ' Only the text before the first '.' is read as the major version. For "4.6.0 ..." that is
        ' "4", which passes. For "3.3" the check fails.
        Dim p = s.Split("."c)
        If p.Length < 2 Then
            System.Windows.Forms.MessageBox.Show("OpenGLのバージョン番号が不正です。" & vbCrLf & "「 " & s & " 」" & vbCrLf & "プログラムを中止します。")
            ' 1 means the caller should stop the program and 0 means the version is acceptable.
            ' The message box is shown before 1 is returned.
            Return 1
        End If
        Dim i = Integer.Parse(Trim(p(0)))
        If i < 4 Then
            System.Windows.Forms.MessageBox.Show("OpenGLのバージョン番号が不適合です。" & vbCrLf & "バージョン4.0以上が必要です。" & vbCrLf & "検出されたバージョン：" & s & vbCrLf & "プログラムを中止します。")
            Return 1
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Resizes the background quad vertically so it keeps the texture's aspect ratio, using the
    ''' current width. Texture numbers are 1-based, hence the -1 index into textures_縦横比率.
    ''' </summary>
    Public Shared Sub 背景画像サイズ調整()
        If 背景テクスチャー番号 > 0 Then
            Dim cy縦ピクセル数 As Single, cx横ピクセル数 As Single
            Dim cx_cy_saveRate As Single
            cx横ピクセル数 = Math.Abs(v_position_g(0) - v_position_g(2))
            cx_cy_saveRate = (テクスチャー貼り付けClass.textures_縦横比率(背景テクスチャー番号 - 1))
            ' Width 4, stored ratio 0.5 and Perspective縦横比率 1 give a height of 2.
            cy縦ピクセル数 = cx横ピクセル数 * cx_cy_saveRate * Perspective縦横比率
            Dim ABCD_center_y As Single
            ' Keeps the quad's vertical centre and its orientation. The edge holding vertices 0
            ' and 1 (indices 1, 3) stays on the same side as before. For y1 = 0, y7 = 2 and height
            ' 2: centre 1, y1 = y3 = 0, y5 = y7 = 2.
            If v_position_g(1) < v_position_g(7) Then
                ABCD_center_y = v_position_g(1) + cy縦ピクセル数 / 2
                ABCD_center_y = v_position_g(1) + Math.Abs(v_position_g(1) - v_position_g(7)) / 2
                v_position_g(1) = ABCD_center_y - cy縦ピクセル数 / 2
                v_position_g(3) = ABCD_center_y - cy縦ピクセル数 / 2
                v_position_g(5) = ABCD_center_y + cy縦ピクセル数 / 2
                v_position_g(7) = ABCD_center_y + cy縦ピクセル数 / 2
            Else
                ABCD_center_y = v_position_g(7) + Math.Abs(v_position_g(1) - v_position_g(7)) / 2
                v_position_g(1) = ABCD_center_y + cy縦ピクセル数 / 2
                v_position_g(3) = ABCD_center_y + cy縦ピクセル数 / 2
                v_position_g(5) = ABCD_center_y - cy縦ピクセル数 / 2
                v_position_g(7) = ABCD_center_y - cy縦ピクセル数 / 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the main window's fill panel: texture number label, sample image, solid-colour
    ''' swatch and the texture/colour radio buttons. Selection is clamped up to 1 whenever textures
    ''' exist.
    ''' </summary>
    Public Shared Sub 多角形塗りつぶし状態表示()
        Dim 登録テクスチャーClass_LINQ As New 登録テクスチャー_LINQ

        If 登録テクスチャー.Count < 1 Then
            GP.MainW_LB_テクスチャー番号.Content = "登録無し"
            GP.MainW_IM_テクスチャーサンプル.Source = Nothing
        Else
            If 選択中テクスチャー < 1 Then 選択中テクスチャー = 1
            GP.MainW_LB_テクスチャー番号.Content = String.Format("画像 №{0}", GP.選択中テクスチャー)
            If テクスチャー編集TB IsNot Nothing Then
                テクスチャー編集TB.背景テクスチャー番号表示()
            End If

            登録テクスチャーClass_LINQ.ID = GP.選択中テクスチャー
            Dim fn As String
            Dim bi As New System.Windows.Media.Imaging.BitmapImage

            Dim t2 = GP.登録テクスチャー_カバー.Find(AddressOf 登録テクスチャーClass_LINQ.Find_カバー)
            Dim t1_ = GP.登録テクスチャー.Find(AddressOf 登録テクスチャーClass_LINQ.Find)
            ' A cover image whose ID is in the hidden-cover set is dropped, so the registered
            ' texture's own file is used instead.
            If t2 IsNot Nothing AndAlso 登録テクスチャー_カバー非表示要素.Contains(登録テクスチャーClass_LINQ.ID) Then t2 = Nothing
            fn = ""
            If t2 IsNot Nothing Then
                If 登録テクスチャー_カバー非表示要素.Contains(登録テクスチャーClass_LINQ.ID) Then
                    fn = t1_.Item2
                Else
                    fn = t2.Item2
                End If
            Else
                If t1_ IsNot Nothing Then fn = t1_.Item2
            End If

            ' A missing or empty path clears the sample instead of trying to load it.
            If fn = "" OrElse Not File.Exists(fn) Then
                GP.MainW_IM_テクスチャーサンプル.Source = Nothing
            Else
                GP.MainW_IM_テクスチャーサンプル.Source = getキャッシュ画像(fn)
            End If
        End If

        GP.MainW_BO_単色サンプル.Background = GP.多角形単色
        If GP.選択中TexOrPict = True Then
            GP.MainW_RB_塗りつぶし選択1.IsChecked = True
        Else
            GP.MainW_RB_塗りつぶし選択2.IsChecked = True
        End If

    End Sub

    ''' <summary>
    ''' Uploads the view-projection matrix and a world matrix to the active program. The world
    ''' matrix is identity plus pan placed in M41/M42, OpenTK's row-vector translation slots, so the
    ''' scene shifts in x and y only.
    ''' </summary>
    Public Shared Sub SetMatrix()
        Dim u1 As Integer
        u1 = GL.GetUniformLocation(shaderProg, "viewProjection")
        GL.UniformMatrix4(u1, False, Mat4_viewProjection)
        Dim mat4_world = Matrix4.Identity
        mat4_world.M41 = pan.X
        mat4_world.M42 = pan.Y
        u1 = GL.GetUniformLocation(shaderProg, "world")
        GL.UniformMatrix4(u1, False, mat4_world)
    End Sub

    'マウスホイールによる表示の拡大、縮小の時に呼ばれる-------------------------------
    Private Shared Sub MouseWheel_Move(delta As Integer)
        If delta = 0 Then Exit Sub 'ホイールのセンサーが変化を検知しなかった時に呼ばれる
        If 設定０.マウスホイール向き反転 Then delta = -delta 'ホイール向きの設定反転
        ' While the background-image panel is visible and a background texture is set, the wheel
        ' scales the background quad and redraws, leaving the camera unchanged.
        If 背景画像TB IsNot Nothing Then
            If 背景画像TB.Visibility = System.Windows.Visibility.Visible AndAlso 背景テクスチャー番号 > 0 Then
                背景画像ホイール拡縮(delta)
                GP.drawobj()
                Exit Sub
            End If
        End If

        If delta < 0 Then
            ' Distance limits block further steps. A step that starts just inside a limit can
            ' still pass it once.
            If カメラ距離() > 10000.0 Then Exit Sub '最大倍率で制約
            '縮小考慮は無い　よって、遠ざかりの倍率はその逆数となる
            GP.表示倍率 *= GP.const接近倍率変化度
        Else
            If カメラ距離() < 0.5 Then Exit Sub '最小倍率で制約
            '拡大考慮あり
            GP.表示倍率 *= 1.0! / GP.const接近倍率変化度
        End If
        ' カーソル基準ズーム runs before 表示倍率反映 so the new magnification is applied last.
        GP.カーソル基準ズーム()
        GP.表示倍率反映()
    End Sub


    ''' <summary>
    ''' Estimates the world point under the cursor on the plane through 注視点, and returns it with its
    ''' pan-space screen position. The uprojectLIB matrices have to be copied first, because _2D投影
    ''' projects with them.
    ''' </summary>
    Private Shared Function カーソル下の注視面座標() As Tuple(Of System.Windows.Point, Point3DUser)
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
        Dim p1 = uprojectLIB._2D投影(New Point3DUser(GP.注視点.x, GP.注視点.y, GP.注視点.z), GP.pan)
        Dim p2 = uprojectLIB._2D投影(GP.ハンドルポイント移動(1, 1, -1, False), GP.pan)
        Dim n1 As Single
        ' n1 and n2 express the cursor's screen offset from the projected gaze point in units of
        ' the offset of the projected handle point. For p1.X = 100, p2.X = 150 and a cursor at
        ' 125, n1 = 0.5. A screen difference under 0.001 falls back to 1 to avoid dividing by near
        ' zero.
        If Math.Abs(p2.X - p1.X) < 0.001 Then
            n1 = 1
        Else
            n1 = (GP.マウスポイント_前.X - p1.X) * 1 / (p2.X - p1.X)
        End If
        Dim n2 As Single
        If Math.Abs(p2.Y - p1.Y) < 0.001 Then
            n2 = 1
        Else
            n2 = (GP.マウスポイント_前.Y - p1.Y) * 1 / (p2.Y - p1.Y)
        End If
        ' The world point is 注視点 plus n2 along the unit vertical vector and n1 along the unit
        ' horizontal vector.
        Dim v1 As New Vector3(GP.垂直方向ベクトル.x, GP.垂直方向ベクトル.y, GP.垂直方向ベクトル.z)
        v1.NormalizeFast()
        v1 *= n2
        Dim v2 As New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
        v2.NormalizeFast()
        v2 *= n1

        Dim p4 = New Point3DUser(GP.注視点.x + v1.X + v2.X, GP.注視点.y + v1.Y + v2.Y, GP.注視点.z + v1.Z + v2.Z)
        Dim p3 = uprojectLIB._2D投影(p4, GP.pan)
        ' A NaN projection is replaced by (0,0), so the returned screen point is always a number.
        If Double.IsNaN(p3.X) Then
            p3.X = 0
            p3.Y = 0
        End If
        Return Tuple.Create(getPan座標(New System.Windows.Point(p3.X, p3.Y)), p4)

    End Function

    ''' <summary>
    ''' Scales every coordinate of the background quad by the wheel factor. Undo is recorded only
    ''' after the size limit check passes, so a refused step adds no undo entry.
    ''' </summary>
    Private Shared Sub 背景画像ホイール拡縮(delta As Integer)
        Dim i As Integer
        Dim dx, dy As Double

        Dim 拡大率 = GP.const接近倍率変化度
        'PolygonModeがFills状態で呼ばれる処理
        If delta < 0 Then
            ' The span is measured over all values at once, x and y mixed. Shrinking stops below
            ' 0.3 and growing stops above 20.
            Dim len縦方向 = Math.Abs(v_position_g.Max - v_position_g.Min)
            If len縦方向 < 0.3 Then Exit Sub
            undoRedoClass.addNew(1)
            For i = 0 To v_position_g.Count - 1
                'ここでは定型操作であるv_position_data_effectインデックス指定は使わない。v_position_dataで処理
                v_position_g(i) /= 拡大率
            Next
        Else
            Dim len縦方向 = Math.Abs(v_position_g.Max - v_position_g.Min)
            If len縦方向 > 20 Then Exit Sub
            ' p is the quad's centre: x from vertices 0 and 1, y from vertices 1 and 2.
            Dim p As New System.Windows.Point((v_position_g(2) + v_position_g(0)) / 2, (v_position_g(3) + v_position_g(5)) / 2)
            Dim d2 = New Vector2(-p.X, -p.Y)
            d2 *= 0.6!
            undoRedoClass.addNew(1)
            For i = 0 To v_position_g.Count - 1 Step 2
                dx = v_position_g(i + 0) - p.X
                dy = v_position_g(i + 1) - p.Y
                ' Each vertex becomes (v - p)*1.3 + 0.6p, so the quad grows about its centre and
                ' the centre moves to 0.6p. With p = (1,0), vertex (2,0) goes to 1.3 + 0.6 = 1.9.
                v_position_g(i + 0) = dx * 拡大率 - d2.X
                v_position_g(i + 1) = dy * 拡大率 - d2.Y
            Next
        End If
    End Sub

#End Region '描画

End Class
