
' Builds the flat Single arrays that the OpenGL shaders read for lines, Bezier curves, handle
' points, spheres and textured polygons, and draws some of them. The 頂点配列 builders read the shared
' 線2D_arr and ハンドルポイント lists and turn polygon corner and edge indices into 3D points. The draw
' routines switch to the matching shader program, set uniforms, copy the array into a new vertex
' buffer, map its stride onto attribute locations, draw, and delete the buffer. Several builders
' split an integer id into three bytes scaled to 0..1 as a color, and a hit slot marks the plain,
' hit or ID-embedding pass. The sphere and straight-polygon layouts built here match the strides
' that drawSphere and drawPolygon0 read: 8 and 12 floats per vertex.
Imports System.Windows.Controls
Imports System.Runtime.CompilerServices
Imports OpenTK.Graphics.OpenGL

Partial Public Class GP

    ''' <summary>
    ''' Emits two 10-float records. Each holds its own point, then the start point again, then the
    ''' brush color as 0..1 and alpha 1, so both vertices carry the line's start as a second triple.
    ''' </summary>
    Public Shared Function makeLineData_直線破線(po3始点 As Point3DUser, po3終点 As Point3DUser, ByRef br As Windows.Media.SolidColorBrush) As List(Of Single)
        Dim line1 As New List(Of Single)
        '座標1
        line1.Add(po3始点.x)
        line1.Add(po3始点.y)
        line1.Add(po3始点.z)
        line1.Add(po3始点.x)
        line1.Add(po3始点.y)
        line1.Add(po3始点.z)
        '色
        line1.Add(br.Color.R / 255)
        line1.Add(br.Color.G / 255)
        line1.Add(br.Color.B / 255)

        line1.Add(1) '不透明度
        line1.Add(po3終点.x)
        line1.Add(po3終点.y)
        line1.Add(po3終点.z)

        line1.Add(po3始点.x)
        line1.Add(po3始点.y)
        line1.Add(po3始点.z)
        '色
        line1.Add(br.Color.R / 255)
        line1.Add(br.Color.G / 255)
        line1.Add(br.Color.B / 255)

        line1.Add(1) '不透明度
        Return line1
    End Function
    ''' <summary>
    ''' Emits two 7-float vertices (xyz, rgb, alpha). When Isid埋め込み is set, the color is not the
    ''' brush but the low 24 bits of 埋め込みid split into bytes, so the drawn color encodes the id.
    ''' </summary>
    Public Shared Function makeLineData_直線(po3始点 As Point3DUser, po3終点 As Point3DUser, ByRef br As Windows.Media.SolidColorBrush, 不透明度 As Single, _
                                            埋め込みid As Integer, Isid埋め込み As Boolean) As List(Of Single)
        Dim line1 As New List(Of Single)
        Dim r, g, b As Single
        ' Shifts bind tighter than And, so each line isolates one byte. Example: 埋め込みid = &H20012C
        ' gives r = 32/255, g = 1/255, b = 44/255. Bits above the lowest 24 are dropped.
        r = (埋め込みid >> 16 And 255) / 255
        g = (埋め込みid >> 8 And 255) / 255
        b = (埋め込みid And 255) / 255
        '座標1
        line1.Add(po3始点.x)
        line1.Add(po3始点.y)
        line1.Add(po3始点.z)
        If Isid埋め込み Then
            line1.Add(r)
            line1.Add(g)
            line1.Add(b)
        Else
            '色
            line1.Add(br.Color.R / 255)
            line1.Add(br.Color.G / 255)
            line1.Add(br.Color.B / 255)
        End If
        line1.Add(不透明度) '不透明度
        line1.Add(po3終点.x)
        line1.Add(po3終点.y)
        line1.Add(po3終点.z)

        If Isid埋め込み Then
            line1.Add(r)
            line1.Add(g)
            line1.Add(b)

        Else

            '色
            line1.Add(br.Color.R / 255)
            line1.Add(br.Color.G / 255)
            line1.Add(br.Color.B / 255)

        End If

        line1.Add(不透明度) '不透明度
        Return line1
    End Function
    ''' <summary>
    ''' Packs a Bezier into three 5-float records (xyz, one color channel, alpha slot). R rides on
    ''' the start, G on the control point and B on the end. Only the first record carries 不透明度; the
    ''' other two get 0 in that slot.
    ''' </summary>
    Public Shared Function makeLineData_ベジエ(po3始点 As Point3DUser, po3制御点 As Point3DUser, po3終点 As Point3DUser, ByVal br As Windows.Media.SolidColorBrush, ByVal 不透明度 As Single, _
                                                埋め込みid As Integer, Isid埋め込み As Boolean) As List(Of Single)
        Dim line1 As New List(Of Single)
        Dim r, g, b As Single
        r = (埋め込みid >> 16 And 255) / 255
        g = (埋め込みid >> 8 And 255) / 255
        b = (埋め込みid And 255) / 255
        '座標1
        line1.Add(po3始点.x)
        line1.Add(po3始点.y)
        line1.Add(po3始点.z)
        If Isid埋め込み Then line1.Add(r) Else line1.Add(br.Color.R / 255)
        line1.Add(不透明度) '不透明度
        line1.Add(po3制御点.x)
        line1.Add(po3制御点.y)
        line1.Add(po3制御点.z)
        If Isid埋め込み Then line1.Add(g) Else line1.Add(br.Color.G / 255)
        line1.Add(0) '不透明度

        line1.Add(po3終点.x)
        line1.Add(po3終点.y)
        line1.Add(po3終点.z)
        If Isid埋め込み Then line1.Add(b) Else line1.Add(br.Color.B / 255)
        line1.Add(0) '不透明度
        Return line1
    End Function

    ''' <summary>
    ''' Draws spheres from 8-float records as made by 球表現配列に. The first four floats (center xyz,
    ''' radius) feed the vertex attribute, and the next four (hit, ID flag, two zeros) feed the
    ''' color attribute. Each record is one vertex of a patch draw.
    ''' </summary>
    Public Shared Sub drawSphere(po() As Single)
        Dim p_num As Integer = po.Length / 8
        ' The program is switched only when needed. The uniform lookup below uses shaderProg, so
        ' it must name the sphere program by then.
        If shaderProg <> shaderProg_球 Then
            UseProgram(shaderProg_球)
        End If
        Dim location_光源位置name = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “LightPosition”)
        ' Spheres get a light fixed at the origin, whereas drawPolygon0 uses 光源位置.
        OpenTK.Graphics.OpenGL.GL.Uniform3(location_光源位置name, 0, 0, 0)
        ' A VAO and VBO are created for this call only and deleted right after the draw, so no GPU
        ' buffer outlives the call.
        Dim vao, vbo_p As Integer
        OpenTK.Graphics.OpenGL.GL.GenVertexArrays(1, vao)
        OpenTK.Graphics.OpenGL.GL.BindVertexArray(vao)
        OpenTK.Graphics.OpenGL.GL.GenBuffers(1, vbo_p)
        OpenTK.Graphics.OpenGL.GL.BindBuffer(BufferTarget.ArrayBuffer, vbo_p)
        OpenTK.Graphics.OpenGL.GL.BufferData(Of Single)(BufferTarget.ArrayBuffer, po.Length * 4, po, BufferUsageHint.StaticDraw)
        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_頂点, 4, VertexAttribPointerType.Float, False, 8 * 4, 0)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_頂点)
        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_color, 4, VertexAttribPointerType.Float, False, 8 * 4, 4 * 4)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_color)

        OpenTK.Graphics.OpenGL.GL.LineWidth(2)
        BindTexture(1)
        OpenTK.Graphics.OpenGL.GL.DrawArrays(OpenTK.Graphics.OpenGL.PrimitiveType.Patches, 0, p_num)
        OpenTK.Graphics.OpenGL.GL.DeleteBuffers(1, vbo_p)

        OpenTK.Graphics.OpenGL.GL.DeleteVertexArrays(1, vao)

    End Sub
    ''' <summary>
    ''' Builds 8 floats per handle point (xyz, rgb, 1, a size code) and hands them to
    ''' drawCircle3D_col4. In ID mode each point's color is &amp;H200000 + its Item3. Otherwise the
    ''' hovered handle point gets the highlight color and code 4, and the rest get the normal color
    ''' and code 2.
    ''' </summary>
    Public Shared Sub drawハンドルポイント(po As List(Of Tuple(Of Point3DUser, Byte, Integer)), ID埋め込み As Boolean, size As Integer)
        Dim n As Integer = po.Count
        Dim ii As Integer
        Dim tagid_col As Integer

        If ID埋め込み Then
            tagid_col = &H200000
        Else
            ' tagid_col stays 0 unless the hovered object is a valid handle point. In that case it
            ' holds the same &H200000-based tag that the loop compares each point against.
            If マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then tagid_col = &H200000 + マウスが乗ったObj.ID
        End If
        Dim po_array(0 To 8 * n - 1) As Single 'お描きになったハンドルポイント

        Dim 不透明度 As Integer = 7
        ' AndAlso binds before OrElse. The value is therefore 10 in 直線追加 mode whatever ID埋め込み is,
        ' and 10 in ベジエ曲線追加 mode only with ID embedding; otherwise it stays 7.
        If ID埋め込み AndAlso 操作モード = 操作モードType.ベジエ曲線追加 OrElse 操作モード = 操作モードType.直線追加 Then 不透明度 = 10
        Dim r, g, b As Single
        Dim rh, gh, bh As Single
        r = 設定０.HP色.Color.R / 255
        g = 設定０.HP色.Color.G / 255
        b = 設定０.HP色.Color.B / 255
        rh = 設定０.HPハイライト色.Color.R / 255
        gh = 設定０.HPハイライト色.Color.G / 255
        bh = 設定０.HPハイライト色.Color.B / 255
        For ii = 0 To n - 1
            po_array(ii * 8 + 0) = po(ii).Item1.x
            po_array(ii * 8 + 1) = po(ii).Item1.y
            po_array(ii * 8 + 2) = po(ii).Item1.z
            If ID埋め込み Then
                ' Example: Item3 = 5 gives &H200005, so r = 32/255, g = 0 and b = 5/255.
                tagid_col = &H200000 + po(ii).Item3
                po_array(ii * 8 + 3) = ((tagid_col >> 16) And 255) / 255
                po_array(ii * 8 + 4) = ((tagid_col >> 8) And 255) / 255
                po_array(ii * 8 + 5) = ((tagid_col) And 255) / 255
                po_array(ii * 8 + 6) = 1
                po_array(ii * 8 + 7) = 不透明度
            Else
                ' Matches the hovered point by rebuilding its tag from Item3 the same way
                ' tagid_col was built.
                If po(ii).Item3 + &H200000 = tagid_col Then
                    po_array(ii * 8 + 3) = rh
                    po_array(ii * 8 + 4) = gh
                    po_array(ii * 8 + 5) = bh
                    po_array(ii * 8 + 6) = 1
                    po_array(ii * 8 + 7) = 4
                Else
                    po_array(ii * 8 + 3) = r
                    po_array(ii * 8 + 4) = g
                    po_array(ii * 8 + 5) = b
                    po_array(ii * 8 + 6) = 1
                    po_array(ii * 8 + 7) = 2
                End If

            End If
        Next
        Dim ortho = False
        ' IsChecked is nullable; an unset state leaves ortho False.
        If MainW_CB_IsOrtho.IsChecked Then ortho = True '2次元の場合はortho固定
        drawCircle3D_col4(po_array, ID埋め込み, size, ortho, False)
    End Sub
    ''' <summary>
    ''' Formats with one decimal and at least one integer digit, e.g. (12.345, 7) gives "12.3 ,
    ''' 7.0". The overloads below do the same for three components.
    ''' </summary>
    Public Shared Function show_point2d(p2 As Windows.Vector) As String
        Return String.Format("{0:##0.0} , {1:##0.0}", p2.X, p2.Y)
    End Function
    Public Shared Function show_point3duser(p3 As Point3DUser) As String

        Return String.Format("{0:##0.0} , {1:##0.0} , {2:##0.0}", p3.x, p3.y, p3.z)
    End Function
    Public Shared Function show_point3duser(p3 As OpenTK.Vector3) As String

        Return String.Format("{0:##0.0} , {1:##0.0} , {2:##0.0}", p3.X, p3.Y, p3.Z)
    End Function

    ''' <summary>
    ''' Turns a polygon into 2×角数 points: each corner, then the next edge's Bezier control point, or
    ''' the midpoint for a straight edge. Each point becomes 12 floats: xyz, id as rgb, hit, uv
    ''' angle, texture scale X (or -1 without texture), scale Y, offset X, offset Y. Returns Nothing
    ''' when any edge, corner or control index is out of range.
    ''' </summary>
    Public Shared Function 多角形から頂点配列に(ByRef 多角形情報 As 多角形表現Class, id As Integer, IsID埋め込み As Boolean, IsHit As Boolean, IsUseTexture As Boolean) As List(Of Single)
        Dim 三角型頂点data As New List(Of Single)

        Dim 三角型頂点_arr As New List(Of Point3DUser)
        Dim 多角形面の各頂点 As Point3DUser
        Dim i0 As Integer
        Dim i1 As Integer
        Dim 角 As Integer = 多角形情報.角数
        Dim hit As Integer
        For i0 = 0 To 角 - 1
            ' The last edge wraps from the final corner back to corner 0.
            If i0 = 角 - 1 Then
                i1 = 0
            Else
                i1 = i0 + 1
            End If
            If 多角形情報.辺(i0) < 0 OrElse 多角形情報.辺(i0) > 線2D_arr.Count - 1 Then
                Return Nothing
            End If
            If 多角形情報.頂点(i0) < 0 OrElse 多角形情報.頂点(i0) > ハンドルポイント.Count - 1 Then Return Nothing
            If 多角形情報.頂点(i1) < 0 OrElse 多角形情報.頂点(i1) > ハンドルポイント.Count - 1 Then Return Nothing
            Dim s1 As 線2D_class = 線2D_arr(多角形情報.辺(i0))
            If s1.起点Index > ハンドルポイント.Count - 1 Then Return Nothing
            ' Corner 0 is added once up front, and later corners follow their incoming edge. The
            ' wrap edge adds no corner, so a triangle yields v0, e01, v1, e12, v2, e20.
            If i0 = 0 Then 三角型頂点_arr.Add(ハンドルポイント(多角形情報.頂点(i0)).point_3D)
            If s1.type1 = 線2DType1.ベジエ Then
                If s1.制御点Index < 0 OrElse s1.制御点Index > ハンドルポイント.Count - 1 Then Return Nothing
                三角型頂点_arr.Add(ハンドルポイント(s1.制御点Index).point_3D)
            Else
                多角形面の各頂点 = get中間点3D(ハンドルポイント(多角形情報.頂点(i0)).point_3D, ハンドルポイント(多角形情報.頂点(i1)).point_3D)
                三角型頂点_arr.Add(多角形面の各頂点)
            End If
            ' The corner after the last edge is corner 0, which is already first in the list.
            If i0 < 角 - 1 Then
                三角型頂点_arr.Add(ハンドルポイント(多角形情報.頂点(i1)).point_3D)
            End If
        Next

        For Each p3D In 三角型頂点_arr
            '配列
            三角型頂点data.Add(p3D.x)
            三角型頂点data.Add(p3D.y)
            三角型頂点data.Add(p3D.z)
            三角型頂点data.Add(((id >> 16) And 255) / 255)
            三角型頂点data.Add(((id >> 8) And 255) / 255)
            三角型頂点data.Add(((id) And 255) / 255)
            ' IsHit wins over IsID埋め込み: the value is 1 for a hit, else -1 in the ID pass, else 0.
            hit = 0 : If IsHit Then hit = 1 Else If IsID埋め込み Then hit = -1
            三角型頂点data.Add(hit) 'vec4(0,0,0,hit)
            三角型頂点data.Add(多角形情報.uv角度)
            ' Without texture the scale-X slot gets -1 instead of the scale.
            If IsUseTexture Then
                三角型頂点data.Add(多角形情報.tex倍率.X)
            Else
                三角型頂点data.Add(-1)
            End If
            三角型頂点data.Add(多角形情報.tex倍率.Y)
            三角型頂点data.Add(多角形情報.オフセット.X)
            三角型頂点data.Add(多角形情報.オフセット.Y)
        Next
        Return 三角型頂点data


    End Function
    ''' <summary>
    ''' Builds the same 12-float-per-point layout for a two-edge shape, always 8 points: i0, edge-0
    ''' point, i1, i1, i1, edge-1 point, i0, i0. That is four corners with two edges collapsed onto
    ''' a corner. Both edges use s0's start and end, so a straight s1 gets the same midpoint as a
    ''' straight s0. Unlike 多角形から頂点配列に, this returns an empty list, not Nothing, when lines are
    ''' unavailable.
    ''' </summary>
    Public Shared Function Lipsから頂点配列に(ByRef 多角形情報 As Lips型表現Class, id As Integer, IsID埋め込み As Boolean, IsHit As Boolean, IsUseTexture As Boolean) As List(Of Single)
        Dim 三角型頂点data As New List(Of Single)
        Dim hit As Integer
        Dim 三角型頂点_arr As New List(Of Point3DUser)
        Dim 多角形面の各頂点 As Point3DUser
        '配列

        If 線2D_arr.Count < 2 Then Return 三角型頂点data

        If 多角形情報.辺(0) > 線2D_arr.Count - 1 Then Return 三角型頂点data
        If 多角形情報.辺(1) > 線2D_arr.Count - 1 Then Return 三角型頂点data
        Dim s0 As 線2D_class = 線2D_arr(多角形情報.辺(0))
        Dim s1 As 線2D_class = 線2D_arr(多角形情報.辺(1))

        Dim i0 As Integer
        Dim i1 As Integer
        i0 = s0.起点Index
        i1 = s0.終点Index
        三角型頂点_arr.Add(ハンドルポイント(i0).point_3D)
        If s0.type1 = 線2DType1.直線 Then
            多角形面の各頂点 = get中間点3D(ハンドルポイント(i0).point_3D, ハンドルポイント(i1).point_3D)
            三角型頂点_arr.Add(多角形面の各頂点)
        Else
            三角型頂点_arr.Add(ハンドルポイント(s0.制御点Index).point_3D)
        End If

        三角型頂点_arr.Add(ハンドルポイント(i1).point_3D)
        三角型頂点_arr.Add(ハンドルポイント(i1).point_3D)
        三角型頂点_arr.Add(ハンドルポイント(i1).point_3D)


        If s1.type1 = 線2DType1.直線 Then
            多角形面の各頂点 = get中間点3D(ハンドルポイント(i0).point_3D, ハンドルポイント(i1).point_3D)
            三角型頂点_arr.Add(多角形面の各頂点)
        Else
            三角型頂点_arr.Add(ハンドルポイント(s1.制御点Index).point_3D)
        End If
        三角型頂点_arr.Add(ハンドルポイント(i0).point_3D)
        三角型頂点_arr.Add(ハンドルポイント(i0).point_3D)


        For Each p3D In 三角型頂点_arr
            '配列
            三角型頂点data.Add(p3D.x)
            三角型頂点data.Add(p3D.y)
            三角型頂点data.Add(p3D.z)
            三角型頂点data.Add(((id >> 16) And 255) / 255)
            三角型頂点data.Add(((id >> 8) And 255) / 255)
            三角型頂点data.Add(((id) And 255) / 255)
            hit = 0 : If IsHit Then hit = 1 Else If IsID埋め込み Then hit = -1
            三角型頂点data.Add(hit) 'vec4(0,0,0,hit)
            三角型頂点data.Add(多角形情報.uv角度)
            If IsUseTexture Then
                三角型頂点data.Add(多角形情報.tex倍率.X)
            Else
                三角型頂点data.Add(-1)
            End If
            三角型頂点data.Add(多角形情報.tex倍率.Y)
            三角型頂点data.Add(多角形情報.オフセット.X)
            三角型頂点data.Add(多角形情報.オフセット.Y)
        Next
        Return 三角型頂点data
    End Function
    ''' <summary>
    ''' Returns every line running from 点1 to 点2. Direction matters, so a line stored as 点2→点1 is
    ''' not found, and no match gives an empty list.
    ''' </summary>
    Public Shared Function 探索2DLine(点1 As Integer, 点2 As Integer) As List(Of 線2D_class)
        Dim ret2 = 線2D_arr.FindAll(Function(x As 線2D_class)
                                       If x.起点Index = 点1 AndAlso x.終点Index = 点2 Then
                                           Return True
                                       Else
                                           Return False
                                       End If
                                   End Function)

        Return ret2

    End Function
    ''' <summary>
    ''' Returns only the first directed match, paired with its index in 線2D_arr, or Nothing when
    ''' there is none.
    ''' </summary>
    Public Shared Function 探索2DLine2(点1 As Integer, 点2 As Integer) As Tuple(Of 線2D_class, Integer)

        Dim ret As Integer = 線2D_arr.FindIndex(Function(x As 線2D_class)
                                                  Return If(x.起点Index = 点1 AndAlso x.終点Index = 点2, True, False)
                                              End Function)

        If ret > -1 Then
            Return Tuple.Create(線2D_arr(ret), ret)
        End If
        Return Nothing

    End Function
    ''' <summary>
    ''' Packs one sphere as 8 floats to match drawSphere's stride. The order is center, radius,
    ''' IsHit, then 0 for an ID pass or -1 otherwise, then two zero pads.
    ''' </summary>
    Public Shared Function 球表現配列に(球中心 As Point3DUser, 半径 As Single, IsHit As Integer, ID埋め込み As Boolean) As List(Of Single)
        Dim ID描画値 As Single '当たり判定ON時のみ利用
        If ID埋め込み Then ID描画値 = 0 Else ID描画値 = -1
        Dim ret As New List(Of Single)
        ret.Add(球中心.x)
        ret.Add(球中心.y)
        ret.Add(球中心.z)
        ret.Add(半径)
        ret.Add(IsHit)
        ret.Add(ID描画値)
        ret.Add(0)
        ret.Add(0)
        Return ret
    End Function

    ''' <summary>
    ''' Builds one 12-float vertex per corner: xyz at 0-2, uv at 3-4, id rgb at 5-7, hit at 8 and
    ''' face normal at 9-11, the layout drawPolygon0 reads. Only 角数 = 4 is handled as a quad; the
    ''' triangle branch writes the first three corners.
    ''' </summary>
    Public Shared Function 直線多角形から頂点配列に(ByRef 多角形情報 As 多角形表現Class, id As Integer, IsID埋め込み As Boolean, IsHit As Boolean, IsUseTexture As Boolean) As List(Of Single)
        Dim Is四角形 As Boolean = False
        If 多角形情報.角数 = 4 Then Is四角形 = True
        Dim 倍率 As Windows.Point
        倍率 = 多角形情報.tex倍率
        Dim 傾斜 As Single
        傾斜 = 多角形情報.uv角度
        Dim テクスチャーオフセット As Windows.Point
        テクスチャーオフセット = 多角形情報.オフセット
        ' Converts degrees to radians; e.g. 90 gives sin 1 and cos 0.
        Dim 傾斜rad As Double = Math.PI * (傾斜 / 180.0F)
        Dim sin0 As Single = Math.Sin(傾斜rad)
        Dim cos0 As Single = Math.Cos(傾斜rad)
        '三角型1-----------------------------------------------
        Dim tyouten(多角形情報.角数 - 1) As Point3DUser
        ' Vertex k starts at index 12*k, so the corners begin at 0, 12, 24 and 36.
        Dim 角頂点data(12 * 多角形情報.角数 - 1) As Single
        For i = 0 To 多角形情報.角数 - 1
            tyouten(i) = ハンドルポイント(多角形情報.頂点(i)).point_3D
        Next
        Dim 法線ベクトル As OpenTK.Vector3
        If Is四角形 Then
            法線ベクトル = get四角形法線(tyouten(0), tyouten(1), tyouten(2), tyouten(3))
        Else
            法線ベクトル = get三角形法線(tyouten(0), tyouten(1), tyouten(2))
        End If
        '0,0は左上
        '1,0右上？　'0,1左下
        角頂点data(0) = tyouten(0).x : 角頂点data(1) = tyouten(0).y : 角頂点data(2) = tyouten(0).z
        '左上 0
        '右上 1
        '左下 2

        角頂点data(12) = tyouten(1).x : 角頂点data(13) = tyouten(1).y : 角頂点data(14) = tyouten(1).z
        角頂点data(24) = tyouten(2).x : 角頂点data(25) = tyouten(2).y : 角頂点data(26) = tyouten(2).z
        ' Base UVs are (1,0), (0,0), (0,1), (1,1) for a quad and (1,0), (0,0), (0.5,1) for a
        ' triangle. Each is then scaled and rotated about (0.5,0.5) and shifted by minus the
        ' offset.
        If Is四角形 Then 角頂点data(36) = tyouten(3).x : 角頂点data(37) = tyouten(3).y : 角頂点data(38) = tyouten(3).z
        '▲① ,① ,▲②  移動後
        If Is四角形 Then  '左上
            角頂点data(3) = 1.0 : 角頂点data(4) = 0
            角頂点data(15) = 0 : 角頂点data(16) = 0
            角頂点data(27) = 0 : 角頂点data(28) = 1.0
            角頂点data(39) = 1.0 : 角頂点data(40) = 1.0

            '1テクスチャーのUV座標を回転変換してから長方形サイズ分をオフセットする
            四角形回転変換(角頂点data(3), 角頂点data(4), sin0, cos0, 倍率)
            四角形回転変換(角頂点data(15), 角頂点data(16), sin0, cos0, 倍率)
            四角形回転変換(角頂点data(27), 角頂点data(28), sin0, cos0, 倍率)
            四角形回転変換(角頂点data(39), 角頂点data(40), sin0, cos0, 倍率)
            角頂点data(3) += -テクスチャーオフセット.X : 角頂点data(4) += -テクスチャーオフセット.Y
            角頂点data(15) += -テクスチャーオフセット.X : 角頂点data(16) += -テクスチャーオフセット.Y
            角頂点data(27) += -テクスチャーオフセット.X : 角頂点data(28) += -テクスチャーオフセット.Y
            角頂点data(39) += -テクスチャーオフセット.X : 角頂点data(40) += -テクスチャーオフセット.Y
        Else
            角頂点data(3) = 1.0 : 角頂点data(4) = 0
            角頂点data(15) = 0 : 角頂点data(16) = 0
            角頂点data(27) = 0.5 : 角頂点data(28) = 1.0

            '1テクスチャーのUV座標を回転変換してから長方形サイズ分をオフセットする
            四角形回転変換(角頂点data(3), 角頂点data(4), sin0, cos0, 倍率)
            四角形回転変換(角頂点data(15), 角頂点data(16), sin0, cos0, 倍率)
            四角形回転変換(角頂点data(27), 角頂点data(28), sin0, cos0, 倍率)

            角頂点data(3) += -テクスチャーオフセット.X : 角頂点data(4) += -テクスチャーオフセット.Y
            角頂点data(15) += -テクスチャーオフセット.X : 角頂点data(16) += -テクスチャーオフセット.Y
            角頂点data(27) += -テクスチャーオフセット.X : 角頂点data(28) += -テクスチャーオフセット.Y

        End If

        ' Without texture each corner's u is overwritten with -10. This runs after the transform,
        ' so the value reaches the array unchanged.
        If Not IsUseTexture Then
            '特殊条件
            角頂点data(3) = -10
            角頂点data(15) = -10
            角頂点data(27) = -10
            If Is四角形 Then 角頂点data(39) = -10
        End If


        ' Splits id into bytes for the color slots, as in the line builders.
        Dim ri1, gi1, bi1 As Single 'idのベース
        ri1 = ((id >> 16) And 255) / 255
        gi1 = ((id >> 8) And 255) / 255
        bi1 = ((id) And 255) / 255

        '色
        角頂点data(5) = ri1 : 角頂点data(6) = gi1 : 角頂点data(7) = bi1
        角頂点data(17) = ri1 : 角頂点data(18) = gi1 : 角頂点data(19) = bi1
        角頂点data(29) = ri1 : 角頂点data(30) = gi1 : 角頂点data(31) = bi1
        If Is四角形 Then
            角頂点data(41) = ri1 : 角頂点data(42) = gi1 : 角頂点data(43) = bi1
        End If


        ' IsHit wins over IsID埋め込み; the value goes into slot 8 of each vertex.
        Dim hit As Single = 0 : If IsHit Then hit = 1 Else If IsID埋め込み Then hit = -1
        角頂点data(8) = hit : 角頂点data(20) = hit : 角頂点data(32) = hit
        If Is四角形 Then 角頂点data(44) = hit
        '法線
        角頂点data(9) = 法線ベクトル.X
        角頂点data(10) = 法線ベクトル.Y
        角頂点data(11) = 法線ベクトル.Z
        角頂点data(21) = 法線ベクトル.X
        角頂点data(22) = 法線ベクトル.Y
        角頂点data(23) = 法線ベクトル.Z
        角頂点data(33) = 法線ベクトル.X
        角頂点data(34) = 法線ベクトル.Y
        角頂点data(35) = 法線ベクトル.Z
        If Is四角形 Then
            角頂点data(45) = 法線ベクトル.X
            角頂点data(46) = 法線ベクトル.Y
            角頂点data(47) = 法線ベクトル.Z
        End If

        ' The fixed array is copied into a new list for callers expecting List(Of Single).
        Return New List(Of Single)(角頂点data)

    End Function
    ''' <summary>
    ''' Maps a 0..1 UV to -1..1 about the center 0.5, divides by the scale, rotates and maps back.
    ''' Example: (1,0) with scale (2,2) at 0° gives bx 0.5 and by -0.5, so the result is (0.75,
    ''' 0.25). At 90° with scale (1,1), (1,0) becomes (1,1).
    ''' </summary>
    Private Shared Sub 四角形回転変換(ByRef x As Single, ByRef y As Single, sin0 As Single, cos0 As Single, 拡大倍率 As Windows.Point)
        Dim bx, by As Single
        bx = 2 * (x - 0.5) * (1.0 / 拡大倍率.X)
        by = 2 * (y - 0.5) * (1.0 / 拡大倍率.Y)
        x = (bx * cos0 - by * sin0) / 2 + 0.5
        y = (bx * sin0 + by * cos0) / 2 + 0.5
    End Sub

    Public Shared Sub drawtriPolygon(ByRef po() As Single, テクスチャー番号 As Integer)
        ' An empty array draws nothing.
        If po.Length < 1 Then Exit Sub
        drawPolygon0(po, テクスチャー番号, 3)

    End Sub
    Public Shared Sub drawQuadPolygon(ByRef po() As Single, テクスチャー番号 As Integer)
        If po.Length < 1 Then Exit Sub
        drawPolygon0(po, テクスチャー番号, 4)
    End Sub
    ''' <summary>
    ''' Draws 12-float vertices with shaderProg_三四角形1. Nothing is drawn when テクスチャー番号 is below 1 or
    ''' not under OpenGL_最大テクスチャー数. A corner count other than 3 or 4 falls back to triangles.
    ''' </summary>
    Public Shared Sub drawPolygon0(ByRef po() As Single, テクスチャー番号 As Integer, 角数 As Integer)
        If テクスチャー番号 < 1 OrElse テクスチャー番号 >= OpenGL_最大テクスチャー数 Then
            Exit Sub
        End If
        If 角数 <> 3 AndAlso 角数 <> 4 Then 角数 = 3
        If shaderProg <> shaderProg_三四角形1 Then
            UseProgram(shaderProg_三四角形1)
        End If
        ' Example: two quads are 96 floats, giving 8 vertices.
        Dim p_num As Integer = po.Length / 12
        Dim uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “LightPosition”)
        OpenTK.Graphics.OpenGL.GL.Uniform3(uniformLoc, 光源位置.x, 光源位置.y, 光源位置.z)
        '勝手に_ishighlighten
        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “HighLightColor”)
        OpenTK.Graphics.OpenGL.GL.Uniform3(uniformLoc, CSng(1), CSng(1), CSng(1))
        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “P_uramen”)
        ' Checkbox states reach the shader as float 1 or 0; an unset IsChecked counts as 0.
        OpenTK.Graphics.OpenGL.GL.Uniform1(uniformLoc, CSng(If(MainW_CB_Is裏面表示.IsChecked, 1, 0)))
        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “IsHighlightOn”)
        OpenTK.Graphics.OpenGL.GL.Uniform1(uniformLoc, CSng(If(MainW_CB_IsHighlightOn.IsChecked, 1, 0)))
        Dim 単色カラー As Single = 1 / 255
        Dim 顔投影のUV修正の有効状態 As Integer = 0
        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “brushcolor”)
        ' With solid color on, the background color bytes are scaled by 1/255; otherwise -1,-1,-1
        ' is sent.
        If 顔投影TB.CB_Is単色有効.IsChecked Then
            OpenTK.Graphics.OpenGL.GL.Uniform3(uniformLoc, 単色カラー * 顔投影TB.対象背景色.Color.R, 単色カラー * 顔投影TB.対象背景色.Color.G, 単色カラー * 顔投影TB.対象背景色.Color.B)
        Else
            OpenTK.Graphics.OpenGL.GL.Uniform3(uniformLoc, -1, -1, -1)
        End If

        ' The mode is 1 when the background texture is this polygon's texture and 2 when all
        ' polygons are chosen. The later assignment wins, so 2 overrides 1, and 0 remains
        ' otherwise.
        If 顔投影TB.CB_Is背景Tex有効.IsChecked AndAlso 顔投影TB.対象背景texNum = テクスチャー番号 Then 顔投影のUV修正の有効状態 = 1
        If 顔投影TB.CB_Is全多角形.IsChecked Then 顔投影のUV修正の有効状態 = 2

        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “IsUseKaotouei”)
        OpenTK.Graphics.OpenGL.GL.Uniform1(uniformLoc, CSng(顔投影のUV修正の有効状態))

        ' The same number goes to ActiveTexture, BindTexture and the pict00 sampler, so texture
        ' number and unit index are used interchangeably here. The face image follows the same
        ' pattern with tex0.
        ActiveTexture(テクスチャー番号)
        BindTexture(テクスチャー番号)
        Dim texloc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “pict00")
        OpenTK.Graphics.OpenGL.GL.Uniform1(texloc, テクスチャー番号)
        ActiveTexture(顔投影TB.顔画像texNum)
        BindTexture(顔投影TB.顔画像texNum)
        Dim tex2loc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “tex0")
        OpenTK.Graphics.OpenGL.GL.Uniform1(tex2loc, 顔投影TB.顔画像texNum)


        uniformLoc = OpenTK.Graphics.OpenGL.GL.GetUniformLocation(shaderProg, “pict2d_wh")
        ' L and R are sent negated, while B and T are passed unchanged.
        OpenTK.Graphics.OpenGL.GL.Uniform4(uniformLoc, -顔投影TB.顔画像サイズL, -顔投影TB.顔画像サイズR, 顔投影TB.顔画像サイズB, 顔投影TB.顔画像サイズT)

        Dim vao, vbo_p As Integer

        OpenTK.Graphics.OpenGL.GL.GenVertexArrays(1, vao)
        OpenTK.Graphics.OpenGL.GL.BindVertexArray(vao)
        OpenTK.Graphics.OpenGL.GL.GenBuffers(1, vbo_p)
        OpenTK.Graphics.OpenGL.GL.BindBuffer(BufferTarget.ArrayBuffer, vbo_p)
        OpenTK.Graphics.OpenGL.GL.BufferData(Of Single)(BufferTarget.ArrayBuffer, po.Length * 4, po, BufferUsageHint.StaticDraw)
        ' Float offsets within the 48-byte stride: position at 0, UV at 3, id rgb plus hit at 5-8,
        ' and normal at 9.
        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 12 * 4, 0 * 4)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_頂点)
        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_テクスチャーxy, 2, VertexAttribPointerType.Float, False, 12 * 4, 3 * 4)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_テクスチャーxy)

        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_various, 4, VertexAttribPointerType.Float, False, 12 * 4, 5 * 4)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_various)
        OpenTK.Graphics.OpenGL.GL.VertexAttribPointer(GP.AttribLocation_normal, 3, VertexAttribPointerType.Float, False, 12 * 4, 9 * 4)
        OpenTK.Graphics.OpenGL.GL.EnableVertexAttribArray(GP.AttribLocation_normal)

        '3角か4角か
        If 角数 = 3 Then
            ' Three vertices form each triangle and four each quad, so the array length must be a
            ' multiple of 36 or 48 floats.
            OpenTK.Graphics.OpenGL.GL.DrawArrays(OpenTK.Graphics.OpenGL.PrimitiveType.Triangles, 0, p_num)
        Else
            OpenTK.Graphics.OpenGL.GL.DrawArrays(OpenTK.Graphics.OpenGL.PrimitiveType.Quads, 0, p_num)
        End If

        OpenTK.Graphics.OpenGL.GL.DeleteBuffers(1, vbo_p)

        OpenTK.Graphics.OpenGL.GL.DeleteVertexArrays(1, vao)

    End Sub

End Class
