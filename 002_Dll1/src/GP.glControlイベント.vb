' Sets up the OpenGL view and handles its resize and mouse-wheel events. glControl_Load logs the
' program and driver details, parses the GL version, caps the texture unit count and compiles each
' shader program that has no handle yet. It reports its outcome through glControl_Load_戻り値 rather
' than its own return value, which is always 0. glControl_Resize waits until the host has a width
' and that load value is no longer negative, then sets the viewport and aspect ratio and redraws
' only if the load succeeded.
Imports Microsoft.Win32
Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports System.Windows.Media.Media3D
Imports System.Windows.Forms

Partial Public Class GP

    ''' <summary>
    ''' Two-state value: hidden or shown.
    ''' </summary>
    Enum Enum表示状態
        非表示
        表示
    End Enum


    ''' <summary>
    ''' Outcome codes in glControl_Load_戻り値: 1 means logging the version failed or no texture units
    ''' were reported, 2 means the GL version is unparsable or below 4, 3 means a shader failed to
    ''' compile, 4 means the host never got a width, and 0 means success.
    ''' </summary>
    Public Shared Async Function glControl_Load(sender As Object, e As EventArgs) As Task(Of Integer)
        ログファイル.Clear()
        ログファイル.Add(MainWindow.プログラム名)
        Try
            ログファイル.Add(String.Format("バージョン：{0}", MainWindow.version))
        Catch ex As Exception
            glControl_Load_戻り値 = 1
            Return 0
        End Try
        ログファイル.Add("----------")
        Dim OpenGL_version = GL.GetString(StringName.Version)          'OpenGLのバージョン文字列
        ログファイル.Add(String.Format("OpenGL Version:{0}", OpenGL_version))
        ログファイル.Add(String.Format("Vendor:{0}", GL.GetString(StringName.Vendor)))
        ログファイル.Add(String.Format("ShadingLanguage:{0}", GL.GetString(StringName.ShadingLanguageVersion)))
        ログファイル.Add(String.Format("Renderer:{0}", GL.GetString(StringName.Renderer)))

        OpenGL_バージョン情報 = 0
        ' A version string such as "4.6.0 NVIDIA 531.00" splits into "4", "6" and "0 NVIDIA 531".
        Dim s() As String = OpenGL_version.Split("."c)   '"."を区切り文字として分割する
        If s.Count < 1 Then
            glControl_Load_戻り値 = 1
            Return 0
        End If
        Dim version1 As Integer               '先頭の数字を抜き出し
        Dim version2 As Integer               '.の後の数字を抜き出し

        If Integer.TryParse(s(0), version1) Then
        Else
            version1 = -1
        End If

        ' The minor part may carry vendor text after a space, so only the first word is parsed.
        If Integer.TryParse(s(1).Split(" "c)(0), version2) Then
        Else
            version2 = -1
        End If

        If version1 < 0 OrElse version2 < 0 Then
            glControl_Load_戻り値 = 2
            Return 0
        End If

        ' Folds the numbers into one value, e.g. 4 and 6 give 4.6, which the version-4 check below
        ' compares against.
        OpenGL_バージョン情報 = version1 + version2 / 10

        OpenGL_最大テクスチャー数 = GL.GetInteger(GetPName.MaxTextureImageUnits)
        If OpenGL_最大テクスチャー数 < 1 Then
            glControl_Load_戻り値 = 1

            Return 0
        End If

        ' Clamps the unit count to the program's own upper limit.
        If OpenGL_最大テクスチャー数 > OpenGL_最大テクスチャー数限界値 Then
            OpenGL_最大テクスチャー数 = OpenGL_最大テクスチャー数限界値
        End If

        ログファイル.Add(String.Format("使用可能テクスチャー数:{0}", OpenGL_最大テクスチャー数 - 1))

        Call テクスチャー貼り付けClass.init()

        If OpenGL_バージョン情報 < 4 Then                 'OpenGLバージョン4未満ならプログラムは動作できない．
            glControl_Load_戻り値 = 2
            Return 0
        End If

        ' Code 3 is set before the shader steps, so an early return at any of them leaves it as
        ' the failure code.
        glControl_Load_戻り値 = 3

        ' A shader is compiled only when its handle is still negative, so an earlier successful
        ' load is not rebuilt. A returned handle of 0 means compilation failed.
        If shaderProg_2DTexture < 0 Then
            shaderProg_2DTexture = GLSL.InitShader_2DTexture("2DTexture")
            If shaderProg_2DTexture = 0 Then
                Return 0
            End If
        End If

        If shaderProg_三四角形1 < 0 Then
            shaderProg_三四角形1 = GLSL.InitShader_三四角形1("三角形1")
            If shaderProg_三四角形1 = 0 Then
                Return 0
            End If
        End If

        If shaderProg_LineObj < 0 Then
            shaderProg_LineObj = GLSL.InitShader_Line("LineObj")
            If shaderProg_LineObj = 0 Then
                Return 0
            End If
        End If

        If shaderProg_LineObj破線 < 0 Then
            shaderProg_LineObj破線 = GLSL.InitShader_Line破線("LineObj破線")
            If shaderProg_LineObj破線 = 0 Then
                Return 0
            End If
        End If

        If shaderProg_Circle < 0 Then
            shaderProg_Circle = GLSL.InitShader_Circle("CircleObj")
            If shaderProg_Circle = 0 Then
                Return 0
            End If
        End If

        If shaderProg_三角形曲面 < 0 Then
            shaderProg_三角形曲面 = GLSL.Initshader_tri("三角形曲面")
            If shaderProg_三角形曲面 = 0 Then
                Return 0
            End If
        End If

        If shaderProg_四角形曲面 < 0 Then
            shaderProg_四角形曲面 = GLSL.Initshader_rect("四角形曲面")
            If shaderProg_四角形曲面 = 0 Then
                Return 0
            End If
        End If

        If shaderProg_球 < 0 Then
            shaderProg_球 = GLSL.Initshader_球("球")
            If shaderProg_球 = 0 Then
                Return 0
            End If
        End If

        If shaderProg_三角形ポリゴン < 0 Then
            shaderProg_三角形ポリゴン = GLSL.InitShader_Tri0("三角形ポリゴン")
            If shaderProg_三角形ポリゴン = 0 Then
                Return 0
            End If
        End If

        If shaderProg_直線破線3d < 0 Then
            shaderProg_直線破線3d = GLSL.InitShader_直線破線3d("直線破線3d")
            If shaderProg_直線破線3d = 0 Then
                Return 0
            End If
        End If

        If shaderProg_Tess曲線 < 0 Then
            shaderProg_Tess曲線 = GLSL.InitShader_Tess曲線("Tess曲線")
            If shaderProg_Tess曲線 = 0 Then
                Return 0
            End If
        End If

        If shaderProg__エルミート曲線 < 0 Then
            shaderProg__エルミート曲線 = GLSL.InitShader_エルミート曲線("エルミート")
            If shaderProg__エルミート曲線 = 0 Then
                Return 0
            End If
        End If

        Await Task.Delay(10)           'glhostのサイズができるまで待つ

        ' version1 is reused as the loop counter, so the wait starts at the major version number.
        ' For version 4 it polls up to 47 times, about 470 ms, before giving up with code 4.
        While MainW_glHost.ActualWidth = 0
            If version1 > 50 Then
                glControl_Load_戻り値 = 4
                Return 0
            End If
            version1 += 1
            Await Task.Delay(10)
        End While


        Call ActiveTexture(1)           'シェーダプログラムの切替．GL.Initialize();の後に実行する．でないと色が消えたり、．Initialize();文の{}内に置かないと起動時に真っ白になる．

        OpenTK.Graphics.OpenGL.GL.Enable(EnableCap.Blend)              'borderで枠

        ' Uses standard alpha blending, so each source pixel is weighted by its alpha over what is
        ' already drawn.
        GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)

        OpenTK.Graphics.OpenGL.GL.Disable(EnableCap.Multisample)  '初期状態enableなのでdisableに．光源あたってるように見える．
        OpenTK.Graphics.OpenGL.GL.Enable(EnableCap.DepthTest)   '深度テスト
        OpenTK.Graphics.OpenGL.GL.Disable(EnableCap.CullFace)

        glControl_Load_戻り値 = 0
        Debug.Print("% load終了")
        Return 0
    End Function

    ''' <summary>
    ''' IsOnResize drops any resize event that arrives while one is still running.
    ''' </summary>
    Public Shared Async Sub glControl_Resize(sender As Object, e As EventArgs)
        If IsOnResize Then Exit Sub
        IsOnResize = True
        Dim n As Integer
        Await Task.Delay(30)
        ' After 50 polls a failure is only printed and the wait goes on, so this loop has no exit
        ' until the load code stops being negative.
        While MainW_glHost.ActualWidth = 0 OrElse glControl_Load_戻り値 < 0
            n += 1
            Debug.Print(String.Format("{0} %%%% resizeで他スレッドの動作完了待ち", n))
            If n > 50 Then
                System.Diagnostics.Debug.Print("% resize失敗　１")
            End If
            Await Task.Delay(30)
        End While

        Await Task.Delay(10)           'glhostのサイズができるまで待つ

        OpenTK.Graphics.OpenGL.GL.Viewport(0, 0, glc.Size.Width, glc.Size.Height)     'ビューポ－トの設定
        OpenTK.Graphics.OpenGL.GL.GetInteger(GetPName.Viewport, Mat4_Viewport)
        ' Aspect ratio for the perspective projection, e.g. 800 by 600 gives about 1.333.
        Perspective縦横比率 = glc.Size.Width / glc.Size.Height      '透視投影の縦横比率
        視点移動()
        背景画像サイズ調整()
        多角形塗りつぶし状態表示()
        IsOnResize = False
        IsResize完了 = True
        ' The new viewport and aspect are drawn at once.
        If glControl_Load_戻り値 = 0 Then drawobj()

    End Sub

    ''' <summary>
    ''' The short delay runs before focusing the control and passing on a nonzero wheel delta.
    ''' </summary>
    Public Shared Async Sub glHost_MouseWheel(sender As Object, e As MouseEventArgs)
        Await Task.Delay(10)           'glhostのサイズができるまで待つ
        glc.Focus()
        If e.Delta <> 0 Then
            MouseWheel_Move(e.Delta)
        End If
    End Sub


End Class
