' Exports the scene's 2D lines as SVG, drawing hidden parts dashed, and builds a matching
' on-screen preview. SVG_PreView and SVG_save save Mat4_viewProjection and pan, call drawobj_pre0,
' run SVG_PreView0 and then restore both values. SVG_PreView0 reads the back buffer into
' maskBuffer, splits every line of 線2D_arr into 30 pieces and tests each piece against the line
' IDs found in the mask. Runs of visible or hidden pieces go through Buf吐き出し to the straight or
' Bézier emitter, which appends SVG text to SVG_Lines and preview geometry to the SvgPV lists that
' PV_drawobj draws. SVG_save joins SVG_Lines and hands the text to SVGファイル出力, which wraps it in an
' svg root and writes it to disk.
Option Strict Off
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System

Imports System.Drawing.Imaging
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Media

Public Class SVG出力ToolBox

    ''' <summary>
    ''' Holds one SVG element string per entry during a pass. SVGファイル出力 replaces the contents with
    ''' the header, body and closing tag, so after a save it holds the whole file.
    ''' </summary>
    Public Property SVG_Lines As List(Of String) = New List(Of String)


    ''' <summary>
    ''' Holds the back buffer as tightly packed RGB bytes, 3 per pixel, with rows starting at the
    ''' bottom of the viewport. SVG_PreView0 resizes it on every pass, and マスクパターンread indexes it as
    ''' row*width*3 + column*3.
    ''' </summary>
    Dim maskBuffer As Byte() = New Byte() {0}

    ''' <summary>
    ''' Preview geometry for visible pieces, sorted by display width: arr1, arr2 and arr3 take
    ''' widths 1, 2 and 3, and arr4 takes anything larger. Coordinates are normalized to -1..1 with
    ''' z = 0.
    ''' </summary>
    Public Property SvgPV用線表示arr1 As List(Of Single) = New List(Of Single)
    Public Property SvgPV用線表示arr2 As List(Of Single) = New List(Of Single)
    Public Property SvgPV用線表示arr3 As List(Of Single) = New List(Of Single)
    Public Property SvgPV用線表示arr4 As List(Of Single) = New List(Of Single)
    ''' <summary>
    ''' Endpoints of hidden pieces in normalized coordinates, always added as start/end pairs
    ''' because PV_drawobj reads them two at a time.
    ''' </summary>
    Public Property SvgPV用破線表示arr1 As List(Of Point) = New List(Of Point)

    ''' <summary>
    ''' While True, the slider handlers return without storing a setting or starting a preview. Set
    ''' it around any code that changes slider values.
    ''' </summary>
    Public Property Disable_ControlsChange As Boolean = False

    ''' <summary>
    ''' Copies the stored colours and widths into the swatches and sliders, then draws one preview.
    ''' </summary>
    Private Sub SVG出力_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        BO_h1.Background = 設定０.SVG実線表示色
        BO_h2.Background = 設定０.SVG補助線表示色
        BO_s1.Background = 設定０.SVG実線出力色
        BO_s2.Background = 設定０.SVG補助線出力色

        BO_h1.ToolTip = get色名16進数(BO_h1.Background)
        BO_h2.ToolTip = get色名16進数(BO_h2.Background)
        BO_s1.ToolTip = get色名16進数(BO_s1.Background)
        BO_s2.ToolTip = get色名16進数(BO_s2.Background)

        ' Without the flag, each of the four slider assignments would raise its handler and start
        ' its own preview.
        Disable_ControlsChange = True
        sli_h1.Value = 設定０.SVG実線太さ
        sli_h2.Value = 設定０.SVG補助線太さ
        sli_s1.Value = 設定０.SVG実線出力太さ
        sli_s2.Value = 設定０.SVG補助線出力太さ
        Disable_ControlsChange = False

        SVG_PreView(False, False)
    End Sub


    ''' <summary>
    ''' Draws the geometry built by the latest SVG_PreView0 pass. That pass clears all five lists
    ''' first, so nothing from earlier passes remains.
    ''' </summary>
    Public Sub PV_drawobj()

        ' The second argument is the bucket number, so each list is drawn at its own width.
        draw3D直線(SvgPV用線表示arr1.ToArray, 1)
        draw3D直線(SvgPV用線表示arr2.ToArray, 2)
        draw3D直線(SvgPV用線表示arr3.ToArray, 3)
        draw3D直線(SvgPV用線表示arr4.ToArray, 4)

        Dim arr As List(Of Single) = New List(Of Single)
        ' Hidden pieces are stored as pairs. Each pair goes to 破線座標格納, which fills arr, and the
        ' collected values are drawn in one drawLine2D_col4破線 call.
        For k As Integer = 0 To SvgPV用破線表示arr1.Count - 1 Step 2
            Dim ps As Point = SvgPV用破線表示arr1(k + 0)
            Dim pe As Point = SvgPV用破線表示arr1(k + 1)
            破線座標格納(arr, ps, pe)
        Next
        drawLine2D_col4破線(arr.ToArray, 1)

    End Sub


    ''' <summary>
    ''' All four slider handlers follow the same steps: ignore the event before layout or while the
    ''' flag is set, store the value in its 設定０ setting, and start a display-only preview.
    ''' </summary>
    Private Sub sli_h1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_h1.ValueChanged
        If sli_h1.ActualHeight < 1.0 Then Exit Sub '計算中の場合
        If Disable_ControlsChange Then Exit Sub
        設定０.SVG実線太さ = sli_h1.Value
        SVG_PreView(False, False)
    End Sub

    Private Sub sli_h2_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_h2.ValueChanged
        If sli_h2.ActualHeight < 1.0 Then Exit Sub '計算中の場合
        If Disable_ControlsChange Then Exit Sub
        設定０.SVG補助線太さ = sli_h2.Value
        SVG_PreView(False, False)
    End Sub

    Private Sub sli_s1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_s1.ValueChanged
        If sli_s1.ActualHeight < 1.0 Then Exit Sub '計算中の場合
        If Disable_ControlsChange Then Exit Sub
        設定０.SVG実線出力太さ = sli_s1.Value
        SVG_PreView(False, False)
    End Sub

    Private Sub sli_s2_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_s2.ValueChanged
        If sli_s2.ActualHeight < 1.0 Then Exit Sub '計算中の場合
        If Disable_ControlsChange Then Exit Sub
        設定０.SVG補助線出力太さ = sli_s2.Value
        SVG_PreView(False, False)
    End Sub

    ''' <summary>
    ''' A click on any of the four swatches edits the setting that swatch shows.
    ''' </summary>
    Private Sub BO_h1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BO_h1.MouseLeftButtonUp
        色変更0(BO_h1, 設定０.SVG実線表示色)
    End Sub

    Private Sub BO_h2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BO_h2.MouseLeftButtonUp
        色変更0(BO_h2, 設定０.SVG補助線表示色)
    End Sub
    Private Sub BO_s1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BO_s1.MouseLeftButtonUp
        色変更0(BO_s1, 設定０.SVG実線出力色)
    End Sub

    Private Sub BO_s2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BO_s2.MouseLeftButtonUp
        色変更0(BO_s2, 設定０.SVG補助線出力色)
    End Sub

    ''' <summary>
    ''' Because br is ByRef, the assignment below replaces the caller's setting. The preview it
    ''' starts is async and waits first, so it draws after this method has returned. Cancelling the
    ''' dialog changes nothing.
    ''' </summary>
    Private Sub 色変更0(ByRef BO As Border, ByRef br As SolidColorBrush)
        Dim cd = New System.Windows.Forms.ColorDialog
        If cd.ShowDialog() = Forms.DialogResult.OK Then
            ' Copies the Windows Forms colour into a WPF Color one channel at a time, alpha
            ' included.
            BO.Background =
            New SolidColorBrush(Color.FromArgb(cd.Color.A, cd.Color.R, cd.Color.G, cd.Color.B))
            ' Background is typed as Brush. Option Strict Off allows this implicit narrowing to
            ' SolidColorBrush.
            br = BO.Background
            BO.ToolTip = get色名16進数(BO.Background)
            SVG_PreView(False, False)

        End If
    End Sub


    ''' <summary>
    ''' Resets the slider to its minimum with the flag set, so its handler returns early and
    ''' getSli_多角形前後Value is left unchanged.
    ''' </summary>
    Public Sub visualize()

        Disable_ControlsChange = True 'シークエンスチェンジ中もイベントを発生させたくない場合

        Sli_多角形前後.Value = Sli_多角形前後.Minimum

        Disable_ControlsChange = False

    End Sub
    ''' <summary>
    ''' Runs ToolBox移動制限 on this window after every move.
    ''' </summary>
    Private Sub thisToolBox_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    ''' <summary>
    ''' Asks for a target path, refuses the roaming folder, writes the file and can open it
    ''' afterwards.
    ''' </summary>
    Private Sub BT_SVG作成_Click(sender As Object, e As RoutedEventArgs) Handles BT_SVG作成.Click


        Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog

        With saveFileDialog1
            .OverwritePrompt = True '上書き保存するとき警告メッセージを表示する
            .Title = "ＳＶＧベクター画像ファイルのセーブ"
            .Filter = "SVGファイル (*.svg)|*.svg"
        End With

        ' The dialog's result is ignored. Cancelling leaves FileName empty, and the check below
        ' catches that.
        saveFileDialog1.ShowDialog()


        Dim fs As String = saveFileDialog1.FileName

        If fs = "" Then Exit Sub

        Dim dirname As String = System.IO.Path.GetDirectoryName(fs)

        ' Only an exact directory match is refused.
        If dirname = roamingフォルダー名 Then System.Windows.Forms.MessageBox.Show("システムフォルダーには保存できません。") : Exit Sub

        SVG_save(fs)

        If (CB_IsPreView.IsChecked) Then
            ' With a file path, Process.Start opens the saved SVG in the program the shell
            ' associates with .svg.
            System.Diagnostics.Process.Start(fs)
        End If

    End Sub
    ''' <summary>
    ''' Builds the preview and also writes and opens the mask image. No SVG file is written.
    ''' </summary>
    Private Sub BT_preview_Click(sender As Object, e As RoutedEventArgs) Handles BT_preview.Click

        SVG_PreView(False, True)

    End Sub


    ''' <summary>
    ''' Synchronous counterpart of SVG_PreView that also collects SVG text. The view matrix and pan
    ''' are restored at the end, so later drawing uses the view that was active before drawobj_pre0.
    ''' </summary>
    Public Sub SVG_save(ByRef fs As String)

        Dim matrix_pre4 As OpenTK.Matrix4 = Mat4_viewProjection
        Dim pan_pre As Point = pan

        '左右逆にする
        drawobj_pre0()

        SVG_PreView0(True, False)

        Dim str1 As String = ""
        For Each str As String In SVG_Lines


            ' Each element ends up on its own CRLF-terminated line. The whole string becomes a
            ' single entry between the svg tags in SVGファイル出力.
            str1 = str1 + str + vbCrLf
        Next

        SVGファイル出力(str1, fs)


        Mat4_viewProjection = matrix_pre4
        pan = pan_pre


    End Sub
    ''' <summary>
    ''' The core pass. It clears the outputs, captures the mask, can optionally save a colour-coded
    ''' picture of it, then classifies each line piece by piece and redraws. IsOutToSVG controls
    ''' whether SVG text is produced as well as preview data.
    ''' </summary>
    Public Sub SVG_PreView0(ByVal IsOutToSVG As Boolean, ByVal Is画像プレビュー As Boolean)

        SVG_Lines.Clear()

        SvgPV用線表示arr1.Clear()
        SvgPV用線表示arr2.Clear()
        SvgPV用線表示arr3.Clear()
        SvgPV用線表示arr4.Clear()

        SvgPV用破線表示arr1.Clear()

        Dim x As Integer
        Dim y As Integer
        Dim width As Integer = Mat4_Viewport(2)
        Dim height As Integer = Mat4_Viewport(3)
        ' Three bytes per pixel for the whole viewport. Example: 800×600 gives 1,440,000 bytes.
        ReDim maskBuffer(width * 3 * height - 1)

        GL.ReadBuffer(ReadBufferMode.Back)
        ' Pack alignment 1 stops GL from padding each row to a multiple of 4 bytes. Without it,
        ' the rows would not match the width*3 stride that the array size and マスクパターンread assume.
        GL.PixelStore(PixelStoreParameter.PackAlignment, 1)
        GL.ReadPixels(0, 0, width, height, OpenTK.Graphics.OpenGL.PixelFormat.Rgb, PixelType.UnsignedByte, maskBuffer)

        If Is画像プレビュー Then


            Dim maskedPictName As String = roamingフォルダー名 + "\maskpict.png"

            ' File.Delete on a missing file does not throw. Any other failure is shown and ends
            ' SVG_PreView0 here, after the lists were cleared and before lines are classified or
            ' drawobj runs.
            Try
                System.IO.File.Delete(maskedPictName)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Exit Sub
            End Try
            ' A new Bitmap starts fully transparent, so pixels skipped below stay transparent in
            ' the PNG.
            Dim bmp As New System.Drawing.Bitmap(width, height)

            Dim bmp2 As New System.Drawing.Bitmap(width, height)
            Dim maskBuffer4(width * height - 1) As Single
            GL.ReadPixels(0, 0, width, height, OpenTK.Graphics.OpenGL.PixelFormat.DepthComponent, PixelType.Float, maskBuffer4)

            GL.ReadBuffer(ReadBufferMode.Front)
            Dim maskBuffer2 As Byte() = New Byte(width * 3 * height - 1) {}
            GL.ReadPixels(0, 0, width, height, OpenTK.Graphics.OpenGL.PixelFormat.Rgb, PixelType.UnsignedByte, maskBuffer2)

            ' Option Strict Off lets this Double counter index the arrays.
            Dim buf_s As Double = 0 'maskBufferカウント用
            ' GL row 0 is the bottom row, so each row is written to height-1-y to turn the picture
            ' upright.
            For y = 0 To height - 2
                For x = 0 To width - 1
                    Dim col As System.Drawing.Color = System.Drawing.Color.FromArgb(255, maskBuffer2(buf_s + 0), maskBuffer2(buf_s + 1), maskBuffer2(buf_s + 2))
                    bmp2.SetPixel(x, height - 1 - y, col)
                    buf_s = buf_s + 3
                Next
            Next

            buf_s = 0 'maskBufferカウント用 初期化
            For y = 0 To height - 2
                For x = 0 To width - 1
                    ' Colours each mask pixel by the high nibble of its red byte. 0x1_ (the values
                    ' マスクパターンread decodes as line IDs) becomes red, 0x2_ sandy brown and 0x0_ dark
                    ' green. All-0xFF becomes cyan, red 0xFF alone light green, and anything else
                    ' is left transparent. Example: red byte 0x13 gives 0x10, so the pixel is red.
                    Dim highchar As Byte = maskBuffer(buf_s + 0) And &HF0
                    Dim col As System.Drawing.Color
                    If highchar = &H10 Then
                        col = System.Drawing.Color.Red
                    ElseIf highchar = &H20 Then
                        col = System.Drawing.Color.SandyBrown
                    ElseIf highchar = &H0 Then
                        col = System.Drawing.Color.DarkGreen
                    ElseIf maskBuffer(buf_s + 0) = &HFF AndAlso maskBuffer(buf_s + 1) = &HFF AndAlso maskBuffer(buf_s + 2) = &HFF Then
                        col = System.Drawing.Color.Cyan
                    ElseIf maskBuffer(buf_s + 0) = &HFF Then
                        col = System.Drawing.Color.LightGreen
                    Else
                        ' Skips SetPixel only. buf_s still moves on by 3 so the byte index stays
                        ' aligned with x.
                        GoTo skip1

                    End If
                    bmp.SetPixel(x, height - 1 - y, col)
skip1:
                    buf_s = buf_s + 3
                Next
            Next

            bmp.Save(maskedPictName, ImageFormat.Png)
            bmp.Dispose()
            bmp2.Dispose()
            System.Diagnostics.Process.Start(maskedPictName)


        End If

        ' Switches the read buffer back to Back after the front-buffer read in the preview branch.
        GL.ReadBuffer(ReadBufferMode.Back)
        ' The current matrices are copied into uprojectLIB before the _2D投影 calls below use it.
        uprojectLIB.Mat4__viewProjection = Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = Mat4_Viewport

        ' Every line is split into 30 pieces. For a straight line, 直線細分割3d(…, 30) returns 31
        ' points at t = 0, 1/30, …, 1.
        Dim hosei分割数 As Integer = 30
        Dim t3ds As Point3DUser = Nothing
        Dim t3dc As Point3DUser = Nothing
        Dim t3de As Point3DUser = Nothing
        Dim t2dc As Point
        Dim 連続区間 As List(Of Integer) = New List(Of Integer)
        Dim 不連続区間 As List(Of Integer) = New List(Of Integer)
        ' Lines are identified in the mask by their position in 線2D_arr. 線マスクID starts at 0
        ' and rises by one per line, so the order the lines were drawn into the mask must match
        ' this loop's order.
        Dim 線マスクID As Integer = 0
        ' Visibility is decided in 3D subdivision space, while the endpoints t2ds/t2de and control
        ' point t2dc are projected once per line for the emitters.
        For Each tsen As 線2D_class In 線2D_arr
            t3ds = ハンドルポイント(tsen.起点Index).point_3D
            t3de = ハンドルポイント(tsen.終点Index).point_3D
            Dim t2ds As Point = uprojectLIB._2D投影(t3ds, pan)
            Dim t2de As Point = uprojectLIB._2D投影(t3de, pan)

            Dim tpstack As List(Of Point3DUser)
            If tsen.type1 = 線2DType1.直線 Then
                tpstack = 直線細分割3d(t3ds, t3de, hosei分割数)
            Else
                t3dc = ハンドルポイント(tsen.制御点Index).point_3D
                t2dc = uprojectLIB._2D投影(t3dc, pan)

                tpstack = ベジエ細分割3d(t3ds, t3dc, t3de, hosei分割数)
            End If
            連続区間.Clear()
            不連続区間.Clear()
            ' Each piece is split into thirds. pt2(1) and pt2(2) are the points at 1/3 and 2/3, so
            ' the samples never fall on a piece end shared with a neighbour or a handle point.
            For i As Integer = 1 To tpstack.Count - 1

                Dim pt2 As List(Of Point3DUser) = 直線細分割3d(tpstack(i - 1), tpstack(i), 3)
                Dim 検査点_s As Point = uprojectLIB._2D投影(pt2(1), pan)
                Dim maskX As Integer = CInt(検査点_s.X)
                ' Screen Y grows downward but mask rows start at the bottom. Example: height 600
                ' and screen Y 100 give mask row 500.
                Dim maskY As Integer = CInt(height - 検査点_s.Y)



                ' A piece counts as visible only when this line's ID appears in the 3×3
                ' neighbourhood of both sample points.
                Dim msk As List(Of Integer) = マスクパターンread(maskX, maskY, width, height)
                Dim Is始点側可視 As Boolean = msk.Exists(Function(c) c = 線マスクID)


                Dim 検査点_e As Point = uprojectLIB._2D投影(pt2(2), pan)
                maskX = CInt(検査点_e.X)
                maskY = CInt(height - 検査点_e.Y)

                msk = マスクパターンread(maskX, maskY, width, height)
                Dim Is終点側可視 As Boolean = msk.Exists(Function(c) c = 線マスクID)

                Dim Is可視 As Boolean = Is終点側可視 And Is始点側可視

                ' Consecutive pieces with the same visibility are gathered into one run. When
                ' visibility switches, the other run is flushed. Example with 30 pieces: 1–10
                ' visible, 11–20 hidden and 21–30 visible give a solid run flushed at i = 11, a
                ' dashed run flushed at i = 21 and a final solid run after the loop.
                If Is可視 Then

                    連続区間.Add(i) '追加

                    If 不連続区間.Count > 0 Then '不連続リストの追加終了以降
                        '不連続区間吐き出し
                        Buf吐き出し(False, 不連続区間, hosei分割数, tsen.type1, tsen.type2, Tuple.Create(t3ds, t3dc, t3de), Tuple.Create(t2ds, t2dc, t2de), tpstack, IsOutToSVG)
                        不連続区間.Clear()
                    End If


                Else

                    ' When unchecked, hidden pieces are never collected, so hidden parts produce
                    ' neither SVG nor preview output.
                    If CB_破線処理.IsChecked Then
                        不連続区間.Add(i)
                    End If

                    If 連続区間.Count > 0 Then '連続リストの追加終了以降
                        '連続区間吐き出し

                        Buf吐き出し(True, 連続区間, hosei分割数, tsen.type1, tsen.type2, Tuple.Create(t3ds, t3dc, t3de), Tuple.Create(t2ds, t2dc, t2de), tpstack, IsOutToSVG)
                        連続区間.Clear()
                    End If
                End If
            Next
            ' Each switch flushes the other list, so at most one of the two lists is non-empty
            ' here.
            If 連続区間.Count > 0 Then

                '連続区間吐き出し
                Buf吐き出し(True, 連続区間, hosei分割数, tsen.type1, tsen.type2, Tuple.Create(t3ds, t3dc, t3de), Tuple.Create(t2ds, t2dc, t2de), tpstack, IsOutToSVG)
            End If
            If 不連続区間.Count > 0 Then

                '不連続区間吐き出し
                Buf吐き出し(False, 不連続区間, hosei分割数, tsen.type1, tsen.type2, Tuple.Create(t3ds, t3dc, t3de), Tuple.Create(t2ds, t2dc, t2de), tpstack, IsOutToSVG)
            End If
            線マスクID += 1
        Next
        ' Redraws the scene once all lines have been classified.
        drawobj()

    End Sub


    ''' <summary>
    ''' Returns the point at parameter 分割点 on a 2D quadratic Bézier by de Casteljau interpolation.
    ''' Example: ps (0,0), pc (10,0), pe (10,10) at 0.5 gives pM1 (5,0), pM2 (10,5) and the result
    ''' (7.5,2.5).
    ''' </summary>
    Private Function ベジエ細分割2d2(ByVal ps As Point, ByVal pc As Point, pe As Point, 分割点 As Single) As Point

        ベジエ細分割2d2 = New Point

        Dim v1 As Vector2 = New Vector2(pc.X - ps.X, pc.Y - ps.Y)
        Dim v2 As Vector2 = New Vector2(pe.X - pc.X, pe.Y - pc.Y)
        Dim pt1 As Vector2 = v1 * 分割点
        Dim pt2 As Vector2 = v2 * 分割点
        Dim pM1 As Point = New Point(ps.X + pt1.X, ps.Y + pt1.Y)
        Dim pM2 As Point = New Point(pc.X + pt2.X, pc.Y + pt2.Y)

        Dim vv3 As Vector2 = New Vector2(pM2.X - pM1.X, pM2.Y - pM1.Y)
        vv3 = vv3 * 分割点
        ベジエ細分割2d2 = New Point(pM1.X + vv3.X, pM1.Y + vv3.Y)


    End Function
    ''' <summary>
    ''' Returns 分割数+1 evenly spaced points from ps to pz, both ends included. The loop limit
    ''' overshoots by half a step so Single rounding cannot drop the endpoint at t = 1. Example: 分割数
    ''' = 3 gives t = 0, 1/3, 2/3, 1.
    ''' </summary>
    Private Function 直線細分割3d(ByVal ps As Point3DUser, ByVal pz As Point3DUser, ByVal 分割数 As Integer) As List(Of Point3DUser)

        直線細分割3d = New List(Of Point3DUser)

        Dim tD As Single = 1 + 0.5 / 分割数
        Dim dt As Single = 1 / 分割数

        For t As Single = 0 To tD Step dt
            Dim v1 As Vector3 = New Vector3(pz.x - ps.x, pz.y - ps.y, pz.z - ps.z)
            Dim pt As Point3DUser = New Point3DUser(ps.x + (v1 * t).X, ps.y + (v1 * t).Y, ps.z + (v1 * t).Z)
            直線細分割3d.Add(pt)
        Next

    End Function
    ''' <summary>
    ''' Collects line IDs from the 3×3 block of mask pixels around (x, y), where y counts from the
    ''' bottom. Neighbours outside the viewport are skipped, and repeated IDs are kept.
    ''' </summary>
    Private Function マスクパターンread(x As Integer, y As Integer, xmax As Integer, ymax As Integer) As List(Of Integer)

        Dim cBuf(2) As Byte
        Dim maskID As New List(Of Integer)
        For yy = y - 1 To y + 1
            If (yy < 0) Then Continue For
            If (yy > ymax - 1) Then Continue For

            For xx = x - 1 To x + 1
                If (xx < 0) Then Continue For
                If (xx > xmax - 1) Then Continue For

                Dim bufCnt As Integer = yy * xmax * 3 + xx * 3
                Dim highchar As Byte = maskBuffer(bufCnt + 0)

                cBuf(0) = maskBuffer(bufCnt + 0)
                cBuf(1) = maskBuffer(bufCnt + 1)
                cBuf(2) = maskBuffer(bufCnt + 2)
                ' Only pixels whose red high nibble is 0x1 carry an ID. The ID is the red low
                ' nibble × 65536 + green × 256 + blue. Example: R 0x12, G 0x03, B 0x04 gives
                ' 2×65536 + 3×256 + 4 = 131844.
                If (highchar And &HF0) = &H10 Then
                    maskID.Add(((highchar And &HF) << 16) + (CInt(cBuf(1)) << 8) + cBuf(2))
                End If
            Next
        Next
        Return maskID
    End Function


    ''' <summary>
    ''' Turns a run of piece indices into start and end fractions of the line and sends them to the
    ''' straight or Bézier emitter. Lines estimated shorter than 4 pixels on screen are dropped
    ''' whole.
    ''' </summary>
    Private Sub Buf吐き出し(Is実線 As Boolean, ByRef 連続区間 As List(Of Integer), 分割数 As Integer, type1 As 線2DType1, type2 As 線2DType2, ByRef 線point3d As Tuple(Of Point3DUser, Point3DUser, Point3DUser), ByRef 線point2d As Tuple(Of Point, Point, Point), ByRef 細分割連続線list As List(Of Point3DUser), IsOutToSVG As Boolean)

        Dim 線長さ As Single
        If type1 = 線2DType1.直線 Then
            線長さ = getlength2D(線point2d.Item1, 線point2d.Item3)
        Else
            線長さ = CType(0.7 * (getlength2D(線point2d.Item1, 線point2d.Item2) + getlength2D(線point2d.Item2, 線point2d.Item3)), Single)
        End If
        If 線長さ < 4.0 Then Exit Sub

        ' A run covering pieces first..last spans (first-1)/分割数 to last/分割数. Example: pieces
        ' 11..20 of 30 give 0.333 to 0.667.
        Dim 開始比率 As Single = (連続区間.First - 1) / 分割数
        Dim 終了比率 As Single = (連続区間.Last) / 分割数

        If type1 = 線2DType1.直線 Then
            B吐き出し2_z(Is実線, 線point2d.Item1, 線point2d.Item3, 開始比率, 終了比率, IsOutToSVG, type2)
        Else
            B吐き出し2_b(Is実線, 線point2d.Item1, 線point2d.Item2, 線point2d.Item3, 線point3d.Item1, 線point3d.Item2, 線point3d.Item3, 開始比率, 終了比率, 細分割連続線list, IsOutToSVG, type2)
        End If

    End Sub

    ''' <summary>
    ''' Emits one straight sub-segment, interpolated in screen space between the projected
    ''' endpoints. It adds the SVG element first, then the preview geometry.
    ''' </summary>
    Public Sub B吐き出し2_z(ByVal Is実線 As Boolean, ByVal t2ds As Point, ByVal t2de As Point, ByVal 開始比率 As Single, 終了比率 As Single, IsOutToSVG As Boolean, ByVal 線type2 As 線2DType2)

        Dim hBase As Integer
        Dim hSVG_base As Integer
        Dim hColor As SolidColorBrush = Nothing
        Dim hColor2 As SolidColorBrush = Nothing


        Dim w As Integer = Mat4_Viewport(2)
        Dim h As Integer = Mat4_Viewport(3)

        ' A run that nearly covers the line is widened to the whole line. With 30 pieces this
        ' happens when first ≤ 2 and last ≥ 29.
        If (開始比率 < 0.06 AndAlso 終了比率 > 0.94) Then 開始比率 = 0 : 終了比率 = 1

        Dim v1 As Vector2 = New Vector2(t2de.X - t2ds.X, t2de.Y - t2ds.Y)

        Dim s As Point = New Point(t2ds.X + (v1 * 開始比率).X, t2ds.Y + (v1 * 開始比率).Y)
        Dim e As Point = New Point(t2ds.X + (v1 * 終了比率).X, t2ds.Y + (v1 * 終了比率).Y)

        ' 通常 lines take the 実線 width and colour settings, and every other type2 takes the 補助線
        ' settings.
        If (線type2 = 線2DType2.通常) Then

            hBase = 設定０.SVG実線太さ
            hSVG_base = 設定０.SVG実線出力太さ
            hColor = 設定０.SVG実線表示色
            hColor2 = 設定０.SVG実線出力色

        Else

            hBase = 設定０.SVG補助線太さ
            hSVG_base = 設定０.SVG補助線出力太さ
            hColor = 設定０.SVG補助線表示色
            hColor2 = 設定０.SVG補助線出力色

        End If


        If IsOutToSVG Then
            Dim lng As Single = getlength2D(s, e)

            ' Leaving here also skips the preview, so a piece shorter than 3 pixels produces no
            ' output at all when exporting.
            If lng < 3.0 Then
                Exit Sub '３ピクセル以下ならスルー
            End If


            SVG出力Str_直線(Is実線, New Point(s.X, s.Y), New Point(e.X, e.Y), hColor2, hSVG_base)

        End If

        ' Converts pixels to normalized coordinates, flipping Y. Example: w = 800, x = 200 gives
        ' -0.5, and h = 600, y = 150 gives 0.5.
        Dim pt1 As Point = New Point(2.0 * s.X / w - 1.0, -(2.0 * s.Y / h - 1.0))
        Dim pt2 As Point = New Point(2.0 * e.X / w - 1.0, -(2.0 * e.Y / h - 1.0))

        ' A solid run is added to the bucket for its display width, and width 0 adds nothing. A
        ' dashed run ignores width and is stored as an endpoint pair.
        If Is実線 Then
            Select Case hBase
                Case 0
                    Exit Sub
                Case 1
                    SvgPV用線表示arr1.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                Case 2
                    SvgPV用線表示arr2.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                Case 3
                    SvgPV用線表示arr3.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                Case Else
                    SvgPV用線表示arr4.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
            End Select
        Else
            SvgPV用破線表示arr1.Add(pt1)
            SvgPV用破線表示arr1.Add(pt2)
        End If

    End Sub


    ''' <summary>
    ''' Emits the part of a quadratic Bézier between the two fractions. tds/tdc and tde/tdd are
    ''' points on the two control legs at the start and end fractions. The segment joining each pair
    ''' touches the curve there, so the projected segments are its tangents, and their intersection
    ''' t2dx becomes the sub-curve's control point.
    ''' </summary>
    Public Sub B吐き出し2_b(ByVal Is実線 As Boolean, ByVal t2ds As Point, ByVal t2dc As Point, t2de As Point, ByVal t3ds As Point3DUser, ByVal t3dc As Point3DUser, t3de As Point3DUser, ByVal 開始比率 As Single, 終了比率 As Single, ByRef 細分割連続線 As List(Of Point3DUser), IsOutToSVG As Boolean, ByVal 線type2 As 線2DType2)

        Dim hColor As SolidColorBrush = Nothing
        Dim hColor2 As SolidColorBrush = Nothing

        Dim hBase As Integer
        Dim hSVG_base As Integer

        Dim i As Integer
        Dim w As Integer = Mat4_Viewport(2)
        Dim h As Integer = Mat4_Viewport(3)


        If (開始比率 < 0.06 AndAlso 終了比率 > 0.94) Then 開始比率 = 0 : 終了比率 = 1

        Dim v_1 As Vector3 = New Vector3(t3dc.x - t3ds.x, t3dc.y - t3ds.y, t3dc.z - t3ds.z)
        Dim v_2 As Vector3 = New Vector3(t3de.x - t3dc.x, t3de.y - t3dc.y, t3de.z - t3dc.z)
        Dim tds As Point3DUser = New Point3DUser(t3ds.x + (v_1 * 開始比率).X, t3ds.y + (v_1 * 開始比率).Y, t3ds.z + (v_1 * 開始比率).Z)
        Dim tdc As Point3DUser = New Point3DUser(t3dc.x + (v_2 * 開始比率).X, t3dc.y + (v_2 * 開始比率).Y, t3dc.z + (v_2 * 開始比率).Z)
        Dim tde As Point3DUser = New Point3DUser(t3ds.x + (v_1 * 終了比率).X, t3ds.y + (v_1 * 終了比率).Y, t3ds.z + (v_1 * 終了比率).Z)
        Dim tdd As Point3DUser = New Point3DUser(t3dc.x + (v_2 * 終了比率).X, t3dc.y + (v_2 * 終了比率).Y, t3dc.z + (v_2 * 終了比率).Z)

        Dim t2ds4 As Point = uprojectLIB._2D投影(tds, pan)
        Dim t2dc4 As Point = uprojectLIB._2D投影(tdc, pan)
        Dim t2de4 As Point = uprojectLIB._2D投影(tde, pan)
        Dim t2dd4 As Point = uprojectLIB._2D投影(tdd, pan)
        Dim t2dx As Point = get直線交点(t2ds4, t2dc4, t2de4, t2dd4)
        ' Parallel projected tangents have no intersection, and the run is skipped for both SVG
        ' and preview.
        If t2dx.X = Single.MinValue Then
            Exit Sub '直線同士であった場合
        End If


        Dim t2ds4s As Point = uprojectLIB._2D投影(ベジエ細分割3d2(t3ds, t3dc, t3de, 開始比率), pan)
        Dim t2ds4e As Point = uprojectLIB._2D投影(ベジエ細分割3d2(t3ds, t3dc, t3de, 終了比率), pan)

        ' Below 3 pixels, the width and colour settings are not loaded. hBase stays 0, so the loop
        ' below adds no solid preview, while dashed pieces are still added.
        Dim lng02 As Single = CType(0.7 * (getlength2D(t2ds4s, t2dx) + getlength2D(t2dx, t2ds4e)), Single)

        If lng02 < 3.0 Then
            '３ピクセル以下ならスルー
        Else

            If (線type2 = 線2DType2.通常) Then
                hBase = 設定０.SVG実線太さ
                hSVG_base = 設定０.SVG実線出力太さ
                hColor = 設定０.SVG実線表示色
                hColor2 = 設定０.SVG実線出力色
            Else
                hBase = 設定０.SVG補助線太さ
                hSVG_base = 設定０.SVG補助線出力太さ
                hColor = 設定０.SVG補助線表示色
                hColor2 = 設定０.SVG補助線出力色
            End If


            If IsOutToSVG Then

                ' Compares the chord midpoint s2 with two curve midpoints: the projected 3D curve
                ' point (l1) and the point on the 2D curve through the projected control points
                ' (l2). The l1/l2 ratio then scales the vector from s2 to the tangent
                ' intersection.
                Dim hosei比率 As Single = (開始比率 + 終了比率) / 2
                Dim hosei点3d As Point = uprojectLIB._2D投影(ベジエ細分割3d2(t3ds, t3dc, t3de, hosei比率), pan)
                Dim hosei点2d As Point = ベジエ細分割2d2(t2ds, t2dc, t2de, hosei比率)

                Dim s2 As Point = get中間点2D(t2ds4s, t2ds4e) 'm
                Dim l1 As Single = getlength2D(s2, hosei点3d)
                Dim l2 As Single = getlength2D(s2, hosei点2d)
                Dim v3 As Vector2 = New Vector2(t2dx.X - s2.X, t2dx.Y - s2.Y)

                ' Ratios above 1.4 leave the vector as it is, ratios from 0.95 to 1.4 scale it by
                ' the ratio, and lower ratios scale it by 0.95 × ratio. Example: l1 = 12 and l2 =
                ' 10 give 1.2, so the control point moves 1.2 times as far from s2.
                If l1 / l2 > 1.4 Then

                ElseIf l1 / l2 > 0.95 Then '交点が中間点のどれだけ離れてるか
                    v3 = v3 * (1.0 * (l1 / l2))

                Else

                    v3 = v3 * (0.95 * (l1 / l2))

                End If

                Dim hosei点10 As Point = New Point(s2.X + v3.X, s2.Y + v3.Y)

                SVG出力Str_ベジエ(Is実線, t2ds4s, hosei点10, t2ds4e, hColor2, hSVG_base)

            End If

        End If

        ' The preview follows the full subdivided curve. A piece is drawn when its running
        ' fraction t lies within the run, and t grows by 1/Count per piece, so 31 points give
        ' steps of 1/31.
        Dim t As Single = 0
        For i = 1 To 細分割連続線.Count - 1

            If t >= 開始比率 AndAlso t <= 終了比率 Then

                Dim s1 As Point3DUser = 細分割連続線(i - 1)
                Dim e1 As Point3DUser = 細分割連続線(i)
                Dim s10 As Point = uprojectLIB._2D投影(s1, pan)
                Dim e10 As Point = uprojectLIB._2D投影(e1, pan)

                Dim pt1 As Point = New Point(2.0 * s10.X / w - 1.0, -(2.0 * s10.Y / h - 1.0))
                Dim pt2 As Point = New Point(2.0 * e10.X / w - 1.0, -(2.0 * e10.Y / h - 1.0))

                If Is実線 Then
                    Select Case hBase
                        Case 0
                            Exit For
                        Case 1
                            SvgPV用線表示arr1.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                        Case 2
                            SvgPV用線表示arr2.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                        Case 3
                            SvgPV用線表示arr3.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                        Case Else
                            SvgPV用線表示arr4.AddRange(makeLineData_直線(New Point3DUser(pt1.X, pt1.Y, 0.0), New Point3DUser(pt2.X, pt2.Y, 0.0), hColor, 1.0, 0, False))
                    End Select
                Else
                    SvgPV用破線表示arr1.Add(pt1)
                    SvgPV用破線表示arr1.Add(pt2)
                End If

            End If

            t += 1.0 / 細分割連続線.Count
        Next

    End Sub
    ''' <summary>
    ''' Intersects two infinite 2D lines using z components of cross products: t2 = cross(start2 −
    ''' start1, d2) / cross(d1, d2). Parallel lines return a Single.MinValue point, which B吐き出し2_b
    ''' checks. Example: (0,0)-(2,0) and (1,-1)-(1,1) give 4 and 2, so t2 = 0.5 and the point is
    ''' (1,0).
    ''' </summary>
    Private Function get直線交点(直線1始点 As Point, 直線1終点 As Point, 直線2始点 As Point, 直線2終点 As Point) As Point
        Dim v1 As Vector3 = New Vector3(直線1終点.X - 直線1始点.X, 直線1終点.Y - 直線1始点.Y, 0)
        Dim v2 As Vector3 = New Vector3(直線2終点.X - 直線2始点.X, 直線2終点.Y - 直線2始点.Y, 0)


        Dim crossProduct As Single = Vector3.Cross(New Vector3(v1.X, v1.Y, 0), New Vector3(v2.X, v2.Y, 0)).Z

        If crossProduct = 0 Then
            Return New Point(Single.MinValue, Single.MinValue)
        End If
        Dim v3 As Vector3 = New Vector3(直線2始点.X - 直線1始点.X, 直線2始点.Y - 直線1始点.Y, 0)
        Dim v4 As Vector3 = New Vector3(直線2終点.X - 直線2始点.X, 直線2終点.Y - 直線2始点.Y, 0)

        Dim t2 As Single = Vector3.Cross(v3, v4).Z / crossProduct
        Return New Point(直線1始点.X + (t2 * (直線1終点.X - 直線1始点.X)), 直線1始点.Y + (t2 * (直線1終点.Y - 直線1始点.Y)))
    End Function

    ''' <summary>
    ''' Appends a circle as an ellipse with equal radii, 80% fill opacity and a 1-pixel stroke.
    ''' </summary>
    Private Sub SVG出力Str_円(ByVal 始点 As Point, ByVal 半径 As Integer, color As SolidColorBrush)

        Dim s As String
        Dim c As Char = ControlChars.Quote
        Dim 色 As String = get色名16進数(color)
        Dim 線幅 As String = "1"

        s = "<ellipse cx=" & c & ConvTo小数点３桁(CType(始点.X, Single)) & c & " " &
         "cy=" & c & ConvTo小数点３桁(CType(始点.Y, Single)) & c & " " &
         "rx=" & c & 半径.ToString() & c & " " &
         "ry=" & c & 半径.ToString() & c & " " &
         "fill-opacity=" & c & "0.8" & c & " " &
         "stroke=" & c & 色 & c & " " &
         "stroke-width=" & c & 線幅 & c & " />"

        SVG_Lines.Add(s)

    End Sub
    ''' <summary>
    ''' Appends a &lt;line&gt; in viewport pixels. Hidden runs get stroke-dasharray "2 2", and
    ''' coordinates are formatted with ConvTo小数点３桁.
    ''' </summary>
    Private Sub SVG出力Str_直線(ByVal Is実線 As Boolean, ByVal 始点 As Point, ByVal 終点 As Point, br As SolidColorBrush, 線太さ As Integer)

        Dim s As String
        Dim c As Char = ControlChars.Quote
        Dim 色 As String = get色名16進数(br)
        Dim 線幅 As String = 線太さ.ToString()

        s = "<line fill=" & c & "none" & c
        If Is実線 = False Then s = s & " stroke-dasharray=" & c & "2 2" & c

        s = s & " stroke=" & c & 色 & c & " stroke-width=" & c & 線幅 & c &
            " x1=" & c & ConvTo小数点３桁(CType(始点.X, Single)) & c &
            " y1=" & c & ConvTo小数点３桁(CType(始点.Y, Single)) & c &
            " x2=" & c & ConvTo小数点３桁(CType(終点.X, Single)) & c &
            " y2=" & c & ConvTo小数点３桁(CType(終点.Y, Single)) & c & " />"
        SVG_Lines.Add(s)

    End Sub

    ''' <summary>
    ''' Appends a quadratic path "M start Q control end", dashed for hidden runs, matching the
    ''' three-point Bézier that B吐き出し2_b computes.
    ''' </summary>
    Private Sub SVG出力Str_ベジエ(ByVal Is実線 As Boolean, ByVal 始点 As Point, 制御点 As Point, ByVal 終点 As Point, br As SolidColorBrush, 線太さ As Integer)

        Dim s As String
        Dim c As Char = ControlChars.Quote
        Dim 色 As String = get色名16進数(br)
        Dim 線幅 As String = 線太さ.ToString()

        s = "<path fill=" & c & "none" & c

        If Is実線 = False Then s = s & " stroke-dasharray=" & c & "2 2" & c

        s = s & " stroke=" & c & 色 & c & " stroke-width=" & c & 線幅 & c &
         "  d=" & c & "M" & ConvTo小数点３桁(CType(始点.X, Single)) & "," & ConvTo小数点３桁(CType(始点.Y, Single)) &
        " Q" & ConvTo小数点３桁(CType(制御点.X, Single)) & "," & ConvTo小数点３桁(CType(制御点.Y, Single)) & " " &
         ConvTo小数点３桁(CType(終点.X, Single)) & "," & ConvTo小数点３桁(CType(終点.Y, Single)) & c & "/>"

        SVG_Lines.Add(s)


    End Sub
    ''' <summary>
    ''' Replaces SVG_Lines with a complete document whose svg root is sized to the viewport, then
    ''' writes one entry per line in Shift_JIS, overwriting any existing file. Any failure shows
    ''' only a generic message.
    ''' </summary>
    Public Sub SVGファイル出力(ByRef s As String, ByRef fs As String)

        Dim c As Char = ControlChars.Quote
        Dim w As String = Mat4_Viewport(2).ToString
        Dim h As String = Mat4_Viewport(3).ToString


        SVG_Lines.Clear() '１回初期化

        SVG_Lines.Add("<svg width=" & c & w & c & " height=" & c & h & c & " xmlns=" & c & "http://www.w3.org/2000/svg" & c & ">")
        SVG_Lines.Add(s)
        SVG_Lines.Add("</svg>")
        Try
            ' StreamWriter の第2引数を true にすると追記、
            ' false にすると上書きになる
            Using writer As New System.IO.StreamWriter(fs, False,
                System.Text.Encoding.GetEncoding("Shift_JIS"))

                ' 一行書き込み
                For Each t In SVG_Lines
                    writer.WriteLine(t)
                Next
            End Using
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SVGファイルの作成中に異常が発生しました。")
        End Try

    End Sub

    Public Function ConvTo小数点３桁(si As Single) As String

        ' Formats with up to three decimals and drops trailing zeros: 3.14159 → "3.142", 2.0 →
        ' "2". The decimal separator is always a point, as SVG requires.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.###}", si)

    End Function

    ''' <summary>
    ''' The checkbox decides whether hidden pieces are kept, so both the check and uncheck handlers
    ''' rebuild the preview.
    ''' </summary>
    Private Sub CB_破線処理_Checked(sender As Object, e As RoutedEventArgs) Handles CB_破線処理.Checked

        SVG_PreView(False, False)

    End Sub

    Private Sub CB_破線処理_UnChecked(sender As Object, e As RoutedEventArgs) Handles CB_破線処理.Unchecked

        SVG_PreView(False, False)

    End Sub


    ''' <summary>
    ''' Restores default colours and sets widths to 1 for display and 2 for output. The slider
    ''' assignments are not wrapped in Disable_ControlsChange, so each one that changes a value
    ''' raises its handler, which stores the same value again and starts a preview.
    ''' </summary>
    Private Sub BT_f復帰_Click(sender As Object, e As RoutedEventArgs) Handles BT_f復帰.Click
        設定０.SVG実線表示色 = 設定０.constSVG実線表示色
        BO_h1.Background = 設定０.SVG実線表示色

        設定０.SVG補助線表示色 = 設定０.constSVG補助線表示色
        BO_h2.Background = 設定０.SVG補助線表示色

        設定０.SVG実線出力色 = 設定０.constSVG実線出力色
        BO_s1.Background = 設定０.SVG実線出力色

        設定０.SVG補助線出力色 = 設定０.constSVG補助線出力色
        BO_s2.Background = 設定０.SVG補助線出力色

        設定０.SVG実線太さ = 1
        sli_h1.Value = 設定０.SVG実線太さ

        設定０.SVG補助線太さ = 1
        sli_h2.Value = 設定０.SVG補助線太さ

        設定０.SVG実線出力太さ = 2
        sli_s1.Value = 設定０.SVG実線出力太さ

        設定０.SVG補助線出力太さ = 2
        sli_s2.Value = 設定０.SVG補助線出力太さ

    End Sub

    Private Async Sub SVG出力ToolBox_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' The short await lets the key event finish before the main window's checkboxes are
        ' toggled. F1 switches wireframe, D2 switches points, and each toggle triggers a redraw.
        Await Task.Delay(4)

        Select Case e.Key
            Case System.Windows.Input.Key.F1
                Dim IsWF As Boolean = Not MainW_CB_Isワイヤーフレーム表示.IsChecked
                MainW_CB_Isワイヤーフレーム表示.IsChecked = IsWF
                drawobj()
            Case System.Windows.Input.Key.D2
                Dim Is点 As Boolean = Not MainW_CB_Is点表示.IsChecked
                MainW_CB_Is点表示.IsChecked = Is点
                drawobj()
        End Select


    End Sub

    ''' <summary>
    ''' Stores the slider value for other code through getSli_多角形前後Value, then rebuilds the preview.
    ''' </summary>
    Public Async Sub Sli_多角形前後_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli_多角形前後.ValueChanged

        If Sli_多角形前後.ActualWidth < 1.0 Then Exit Sub '計算中の場合

        If Disable_ControlsChange Then Exit Sub '手動による誘導変化の場合、実行しない
        Await Task.Delay(2)
        getSli_多角形前後Value = Sli_多角形前後.Value
        SVG_PreView(False, False)


    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for it. After the 2 ms delay the body runs without further
    ''' awaits, in one piece on the UI thread. The view matrix and pan are restored afterwards, as
    ''' in SVG_save.
    ''' </summary>
    Public Async Sub SVG_PreView(ByVal IsOutToSVG As Boolean, ByVal Is画像プレビュー As Boolean)

        Await Task.Delay(2)
        Dim matrix_pre4 As OpenTK.Matrix4 = Mat4_viewProjection
        Dim pan_pre As Point = pan

        '左右逆にする
        drawobj_pre0()

        SVG_PreView0(IsOutToSVG, Is画像プレビュー)


        Mat4_viewProjection = matrix_pre4
        pan = pan_pre

    End Sub


End Class
