' Runs a one-time GPU check: it draws a tessellated curve patch and reads back the depth buffer to
' tell which of two tessellation behaviours the driver shows. 曲線Tess動作テスト stores the canvas size
' in me_glcSize, prepares the tessellation shader, and then calls 曲線Tess動作テストa once with
' TessTCS_p1 set to 0 and once with it set to 1. Each of those calls draws the curve three times
' through 曲線Tess動作テストb2, which clears the buffer, draws through 曲線Tess動作テストc and drawLineTessa,
' and measures how high the curve lands in the centre column. The mode whose three heights come
' out ordered and evenly spaced decides GP.グラフィックボードタイプ.
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL

Public Class 曲線Tess動作テストClass
    Private Shared Property me_glcSize As System.Windows.Point                'glcSize
    Public Shared Property サーマリー As String = ""
    Public Shared Property Is曲線Tess動作テスト実施済 As Boolean = False

    ''' <summary>
    ''' Returns -2 if the check has already run, -1 for a canvas smaller than 100 by 40, 0 once a
    ''' type is chosen, and -3 when both modes pass or neither does. The done flag is set only on
    ''' success, so a failed check can run again.
    ''' </summary>
    Public Shared Function 曲線Tess動作テスト(glcSize As System.Windows.Point, IsTest As Boolean) As Integer

        If Is曲線Tess動作テスト実施済 = True Then Return -2  'すでに実施済み
        If glcSize.X < 100 OrElse glcSize.Y < 40 Then Return -1  'glcSize異常

        ' The helper calls below read the canvas size from here, so it must be set first.
        me_glcSize = glcSize

        GP.shader_init_Tess曲線(GP.shaderProg_Tess曲線)
        GL.UseProgram(GP.shaderProg_Tess曲線)
        ' Each patch has three vertices, matching the three vertices drawLineTessa uploads.
        GL.PatchParameter(PatchParameterInt.PatchVertices, 3)
        Dim UniformLocation As Integer = GL.GetUniformLocation(GP.shaderProg, "viewProjection")
        GL.UniformMatrix4(UniformLocation, False, Matrix4.Identity)
        UniformLocation = GL.GetUniformLocation(GP.shaderProg, "world")
        GL.UniformMatrix4(UniformLocation, False, Matrix4.Identity)
        Dim p1 As Integer = 曲線Tess動作テストa(IsTest, 0)
        Dim p2 As Integer = 曲線Tess動作テストa(IsTest, 1)
        ' For example, if mode 0 returns 0 and mode 1 returns -10, the type is 0; the reverse
        ' gives type 1.
        If p1 = 0 AndAlso p2 < 0 Then   'TessEvaで移動 1回目
            GP.ログファイル.Add("GPU種別判定結果　非NVIDIA系　または　内蔵グラフィック")
            Is曲線Tess動作テスト実施済 = True
            GP.グラフィックボードタイプ = 0
            Return 0
        ElseIf p2 = 0 AndAlso p1 < 0 Then 'TessEvaで移動 2回目
            GP.ログファイル.Add("GPU種別判定結果　NVIDIA系")
            Is曲線Tess動作テスト実施済 = True
            GP.グラフィックボードタイプ = 1
            Return 0
        Else
            GP.ログファイル.Add("GPU種別判定に失敗")
            Return -3
        End If

    End Function
    ''' <summary>
    ''' Draws the curve with the middle control point at heights 0, 1 and -1. It returns 0 only if
    ''' the three results rise in the order p3 &lt; p1 &lt; p2 and the two gaps differ by less than
    ''' 0.05; for example 0.50, 0.70 and 0.30 give gaps of 0.20 and 0.20, so the result is 0. A
    ''' negative code from 曲線Tess動作テストb2 is passed up at once, and each complete set of three
    ''' results is appended to サーマリー.
    ''' </summary>
    Public Shared Function 曲線Tess動作テストa(IsTest As Boolean, TessTCS_p1 As Integer) As Integer

        Dim p1 As Single = 曲線Tess動作テストb2(0, IsTest, TessTCS_p1)
        If p1 < 0 Then Return CInt(p1)
        Dim p2 As Single = 曲線Tess動作テストb2(1, IsTest, TessTCS_p1)
        If p2 < 0 Then Return CInt(p2)
        Dim p3 As Single = 曲線Tess動作テストb2(-1, IsTest, TessTCS_p1)
        If p3 < 0 Then Return CInt(p3)
        サーマリー &= p1.ToString & "  " & p2.ToString & "  " & p3.ToString & vbCrLf
        Dim p0 As Integer = 0
        If p1 < p2 AndAlso p3 < p1 Then p0 += 1
        Dim p4 As Single = p2 - p1
        Dim p5 As Single = p1 - p3
        If Math.Abs(p4 - p5) < 0.05 Then p0 += 1
        If p0 = 2 Then
            Return 0
        Else
            Return -10
        End If
    End Function

    Public Shared Function 曲線Tess動作テストb2(頂点座標 As Single, IsTest As Boolean, TessTCS_p1 As Integer) As Single
        ' A depth below this counts as drawn, so the cleared buffer must read at or above it
        ' everywhere in the centre column.
        Dim EPS As Single = 0.9999
        Dim pixel As Single
        Dim 中央列x As Integer = me_glcSize.X / 2
        GL.Clear(ClearBufferMask.ColorBufferBit Or ClearBufferMask.DepthBufferBit)
        ' If any cleared pixel in the column already reads as drawn, the measurement stops and
        ' returns -1.
        For y As Integer = 0 To me_glcSize.Y
            GL.ReadPixels(中央列x, y, 1, 1, PixelFormat.DepthComponent, PixelType.Float, pixel)
            If pixel < EPS Then
                Return -1
            End If
        Next

        曲線Tess動作テストc(頂点座標, TessTCS_p1)

        ' When IsTest is set, every pixel's depth is also read into a bitmap, with drawn pixels
        ' white and the rest pink.
        If IsTest = True Then
            Dim myBitmap As New System.Drawing.Bitmap(CInt(me_glcSize.X), CInt(me_glcSize.Y))
            For y As Integer = 0 To myBitmap.Height - 1
                For x As Integer = 0 To myBitmap.Width - 1
                    GL.ReadPixels(x, y, 1, 1, PixelFormat.DepthComponent, PixelType.Float, pixel)
                    Dim c As System.Drawing.Color
                    If pixel < EPS Then
                        c = System.Drawing.Color.White
                    Else
                        c = System.Drawing.Color.Pink
                    End If
                    myBitmap.SetPixel(x, y, c)
                Next
            Next
            myBitmap.Dispose()
        End If
        ' Scans upward from the bottom row, since GL window coordinates start at the bottom left,
        ' and returns the first drawn row as a fraction of the height. For example, a first hit at
        ' y 120 on a height of 400 gives 0.3; if nothing in the column was drawn, the result is
        ' -2.
        For y As Integer = 0 To me_glcSize.Y
            GL.ReadPixels(中央列x, y, 1, 1, PixelFormat.DepthComponent, PixelType.Float, pixel)
            If pixel < EPS Then
                Return CSng(y / me_glcSize.Y)
            End If
        Next
        Return -2
    End Function

    ''' <summary>
    ''' Builds one patch of three vertices with seven floats each (x, y, z, r, g, b, a): (-1,0,0) in
    ''' white, then (0,頂点座標,0) and (1,0,0), both with an all-zero colour. Only the middle control
    ''' point's height changes from call to call.
    ''' </summary>
    Public Shared Sub 曲線Tess動作テストc(頂点座標 As Single, TessTCS_p1 As Integer)
        Dim pp3 As New List(Of Single)
        pp3.Add(-1) : pp3.Add(0) : pp3.Add(0) : pp3.Add(1)
        pp3.Add(1) : pp3.Add(1) : pp3.Add(1) : pp3.Add(0)
        pp3.Add(頂点座標) : pp3.Add(0) : pp3.Add(0) : pp3.Add(0.0F) : pp3.Add(0.0F)
        pp3.Add(0) : pp3.Add(1) : pp3.Add(0)
        pp3.Add(0) : pp3.Add(0) : pp3.Add(0) : pp3.Add(0) : pp3.Add(0)
        drawLineTessa(pp3.ToArray, TessTCS_p1)
    End Sub
    ''' <summary>
    ''' Uploads the floats into a new vertex array and buffer, draws them as patches, and then
    ''' deletes both again. The vertex count is elements / 21 * 3, which gives 3 for 21 floats. The
    ''' 28-byte stride and the 12-byte colour offset follow the seven-float vertex layout.
    ''' </summary>
    Public Shared Sub drawLineTessa(ByRef po1 As Single(), TessTCS_p1 As Integer)
        GL.Uniform1(GL.GetUniformLocation(GP.shaderProg, "TessTCS_p1"), CSng(TessTCS_p1))
        '-- 修正 2023/1/17 START
        Dim 要素数 As Integer = po1.Length
        Dim 頂点数 As Integer
        頂点数 = CInt(要素数 / 21 * 3)
        '-- 修正 2023/1/17 END
        Dim VertexArrayObject As Integer
        GL.GenVertexArrays(1, VertexArrayObject)
        GL.BindVertexArray(VertexArrayObject)
        Dim VertexBufferObject As Integer
        GL.GenBuffers(1, VertexBufferObject)
        GL.BindBuffer(BufferTarget.ArrayBuffer, VertexBufferObject)
        GL.BufferData(BufferTarget.ArrayBuffer, po1.Length * 4, po1, BufferUsageHint.StaticDraw)
        GL.VertexAttribPointer(GP.AttribLocation_頂点, 3, VertexAttribPointerType.Float, False, 7 * 4, 0)
        GL.EnableVertexAttribArray(GP.AttribLocation_頂点)
        GL.VertexAttribPointer(GP.AttribLocation_color, 4, VertexAttribPointerType.Float, False, 7 * 4, 3 * 4)
        GL.EnableVertexAttribArray(GP.AttribLocation_color)
        GL.LineWidth(2.0F)
        GL.DrawArrays(PrimitiveType.Patches, 0, 頂点数)
        GL.DeleteBuffers(1, VertexBufferObject)
        GL.DeleteVertexArrays(1, VertexArrayObject)
    End Sub

End Class
