' Handles the main window's canvas scroll buttons, block rotation and copying of selected points
' and lines, the display checkboxes, the field-of-view slider, resizing and closing. Most handlers
' change shared state in GP, such as handle points, the line list GP.線2D_arr, the block selection,
' the view vectors and the camera, and then call GP.drawobj to redraw. The rotations turn each
' selected point about the centroid GP.ブロック選択重心, so GP.ブロック重心求積 has to run before them.
' 選択範囲オブジェクトコピー stores lines and their point indexes by position, and 選択範囲オブジェクトペースト relies on the
' destination list keeping those same positions.
Option Explicit On

Imports System.ComponentModel
Imports System.Web
Imports System.Windows
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.GLControl
Imports OpenTK.Input
Imports Dll_1
Imports Microsoft.Win32
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Windows.Markup
Imports System.Windows.Media.Effects
Imports System.Drawing
Imports System.Drawing.Imaging


Partial Public Class MainWindow
    Inherits Global.System.Windows.Window


    ''' <summary>
    ''' dW is the canvas width hidden from the view, in pixels. For example, a 600 wide view over a
    ''' 1200 wide canvas gives 600.
    ''' </summary>
    Private Sub BT_SVscllR_Click(sender As Object, e As RoutedEventArgs) Handles BT_SVscllR.Click
        Dim dW As Single = CV1.ActualWidth - SV1.ActualWidth
        ' The step is five button sizes while little is hidden, otherwise a third of the hidden
        ' width. With 600 hidden and a button size of 40, the step is 600 / 3 = 200.
        If dW < GP.コマンドボタンサイズ * 5 Then
            SV1Offset += GP.コマンドボタンサイズ * 5
        Else
            SV1Offset += dW / 3
        End If
        ' Keeps the offset at or below the largest scroll, canvas width minus view width: 1200 -
        ' 600 = 600.
        If (CV1.ActualWidth - SV1Offset) < SV1.ActualWidth Then
            SV1Offset = CV1.ActualWidth - SV1.ActualWidth
        End If
        ' Refreshes the enabled state of both buttons against the new offset before scrolling. The
        ' handler does not read its arguments, so passing Nothing is fine.
        SV1_SizeChanged(Nothing, Nothing)
        SV1.ScrollToHorizontalOffset(SV1Offset)
    End Sub

    ''' <summary>
    ''' Enables each scroll button only while there is room to move that way. Besides layout
    ''' changes, it also runs after every right-scroll click.
    ''' </summary>
    Private Sub SV1_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles SV1.SizeChanged
        ' A width under 1 means layout has not run yet, so button states are left as they are.
        If SV1.ActualWidth < 1 Then Return
        If CV1.ActualWidth < 1 Then Return
        ' The whole canvas fits in the view, so neither direction can scroll.
        If CV1.Width < SV1.ActualWidth Then
            BT_SVscllL.IsEnabled = False
            BT_SVscllR.IsEnabled = False
        Else
            If SV1Offset < 1 Then
                BT_SVscllL.IsEnabled = False
            Else
                BT_SVscllL.IsEnabled = True
            End If
            ' Right stays enabled while some canvas lies past the right edge of the view. With
            ' canvas 1200, offset 600 and view 600 the remainder is 0, so it is disabled.
            If (CV1.Width - SV1Offset - SV1.ActualWidth) > 0 Then
                BT_SVscllR.IsEnabled = True
            Else
                BT_SVscllR.IsEnabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns every selected point about an axis along GP.垂直方向ベクトル through the block centroid. Each
    ''' point is shifted so the centroid becomes the origin, rotated, shifted back, and then stored
    ''' as a new Point3DUser.
    ''' </summary>
    Public Sub ブロック左右回転(角度 As Single)
        Dim 移動後座標 As Point3DUser
        Dim 移動前座標 As Point3DUser
        ' The axis comes from the current view's vertical vector, so the turn follows the camera
        ' and not a fixed world axis.
        Dim 回転軸ベクトル As New Vector3(GP.垂直方向ベクトル.x, GP.垂直方向ベクトル.y, GP.垂直方向ベクトル.z)
        回転軸ベクトル.NormalizeFast()
        For Each gl In GP.ブロック選択された点
            ' Selected indexes past the end of GP.ハンドルポイント are skipped rather than raising an
            ' error.
            If GP.ハンドルポイント.Count - 1 < gl Then Continue For
            移動前座標 = GP.ハンドルポイント(gl).point_3D.makeClone
            移動前座標.x -= GP.ブロック選択重心.x : 移動前座標.y -= GP.ブロック選択重心.y : 移動前座標.z -= GP.ブロック選択重心.z
            ' The angle is passed negated, so a positive 角度 turns the opposite way to the sign
            ' GP.任意方向の軸で回転 uses.
            Dim v As Vector3 = GP.任意方向の軸で回転(移動前座標, 回転軸ベクトル, -角度)
            移動後座標 = New Point3DUser(v.X, v.Y, v.Z)
            移動後座標.x += GP.ブロック選択重心.x : 移動後座標.y += GP.ブロック選択重心.y : 移動後座標.z += GP.ブロック選択重心.z
            GP.ハンドルポイント(gl).point_3D = New Point3DUser(移動後座標.x, 移動後座標.y, 移動後座標.z)
        Next
        ' The scene is redrawn once, after all points have moved.
        GP.drawobj()
    End Sub
    ''' <summary>
    ''' Same steps as ブロック左右回転, but the axis is the view's horizontal vector, so the block tilts up
    ''' and down on screen.
    ''' </summary>
    Public Sub ブロック上下回転(角度 As Single)
        Dim 移動後座標 As Point3DUser
        Dim 移動前座標 As Point3DUser
        Dim 回転軸ベクトル As New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
        回転軸ベクトル.NormalizeFast()
        For Each gl In GP.ブロック選択された点
            If GP.ハンドルポイント.Count - 1 < gl Then Continue For
            移動前座標 = GP.ハンドルポイント(gl).point_3D.makeClone
            移動前座標.x -= GP.ブロック選択重心.x : 移動前座標.y -= GP.ブロック選択重心.y : 移動前座標.z -= GP.ブロック選択重心.z
            Dim v As Vector3 = GP.任意方向の軸で回転(移動前座標, 回転軸ベクトル, -角度)
            移動後座標 = New Point3DUser(v.X, v.Y, v.Z)
            移動後座標.x += GP.ブロック選択重心.x : 移動後座標.y += GP.ブロック選択重心.y : 移動後座標.z += GP.ブロック選択重心.z
            GP.ハンドルポイント(gl).point_3D = New Point3DUser(移動後座標.x, 移動後座標.y, 移動後座標.z)
        Next
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' ブロック選択された点を15度ずつ回転する(点をundoに記録してから)
    ''' </summary>
    Private Sub BT_ブロック横回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック横回転.Click
        ' The centroid is recomputed before the empty check, so the rotation always pivots on the
        ' current selection's centroid.
        GP.ブロック重心求積()
        ' An empty selection returns before anything is added to the undo history.
        If GP.ブロック選択された点.Count = 0 Then Exit Sub
        undoRedoClass.addNew(0)
        ブロック左右回転(15)
    End Sub
    Private Sub BT_ブロック縦回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック縦回転.Click
        GP.ブロック重心求積()
        If GP.ブロック選択された点.Count = 0 Then Exit Sub
        undoRedoClass.addNew(0)
        ブロック上下回転(15)
    End Sub

    ''' <summary>
    ''' Holds the line clones saved by 選択範囲オブジェクトコピー, which 選択範囲オブジェクトペースト later rebuilds.
    ''' </summary>
    Private Property ブロックコピー用線arrBK As New List(Of Dll_1.線2D_class)
    Private Property ブロックコピー用点座標arrBK As List(Of Point3DUser)
    ''' <summary>
    ''' Holds the source point indexes. A position in this list is the key that pairs each index
    ''' with its destination in 選択範囲オブジェクトペースト.
    ''' </summary>
    Private Property ブロックコピー用点arrBK As New List(Of Integer)
    ''' <summary>
    ''' Stores clones of the lines and the point indexes they use, unique and in first-seen order.
    ''' The Bezier control point is included only for ベジエ lines. The source lines lose their
    ''' block selection.
    ''' </summary>
    Private Sub 選択範囲オブジェクトコピー(ByRef コピー元線Arr As List(Of Dll_1.線2D_class))
        ブロックコピー用線arrBK.Clear()
        ブロックコピー用点arrBK.Clear()
        For Each gl In コピー元線Arr
            ブロックコピー用線arrBK.Add(gl.makeClone)

            gl.IsBLKSelect = False
            Dim 起点番号 As Integer = gl.起点Index
            Dim 制御点 As Integer = gl.制御点Index
            Dim 終点 As Integer = gl.終点Index
            ' Contains keeps each index to a single position, even when several lines share that
            ' point.
            If Not ブロックコピー用点arrBK.Contains(起点番号) Then ブロックコピー用点arrBK.Add(起点番号)
            If gl.type1 = Dll_1.線2DType1.ベジエ Then
                If Not ブロックコピー用点arrBK.Contains(制御点) Then ブロックコピー用点arrBK.Add(制御点)
            End If
            If Not ブロックコピー用点arrBK.Contains(終点) Then ブロックコピー用点arrBK.Add(終点)
        Next
    End Sub
    ''' <summary>
    ''' Duplicates the selected points and the block-selected lines. Each new point is mirrored or
    ''' offset according to the radio buttons. Each copied line is re-pointed to the new points, and
    ''' the copies become the new block selection.
    ''' </summary>
    Private Sub 選択範囲オブジェクトコピー2(ByRef v1 As Vector3, ByRef v2 As Vector3)
        Dim 追加線 As Dll_1.線2D_class
        Dim 追加点 As Point3DUser
        Dim sInd As Integer
        Dim sInd2 As Integer
        Dim sInd3 As Integer
        Dim 追加予定線 As New HashSet(Of Dll_1.線2D_class)
        ' Each original index and its new index are appended at the same position in 点対応リスト前 and
        ' 点対応リスト後, and the lookups below depend on that pairing. FindIndex returns the first
        ' position that matches.
        For Each glPoint In GP.ブロック選択された点
            点対応リスト前.Add(glPoint)
            追加点 = GP.ハンドルポイント(glPoint).point_3D

            ' Horizontal mode mirrors across the plane built with mode 0, vertical mode uses mode
            ' 1, and 近く adds the offset v1 + v2. If no button is checked, the copy sits exactly on
            ' its original.
            If RB1_水平.IsChecked Then
                追加点 = 点_面対称転写(追加点, 0)
            ElseIf RB2_垂直.IsChecked Then
                追加点 = 点_面対称転写(追加点, 1)
            ElseIf RB3_近く.IsChecked Then
                追加点 = New Point3DUser(追加点.x + v1.X + v2.X, 追加点.y + v1.Y + v2.Y, 追加点.z + v1.Z + v2.Z)
            End If

            ' The return value of GP.ハンドルポイント_add is stored as the index of the new point.
            sInd = GP.ハンドルポイント_add(New Dll_1.ハンドルポイントclass(追加点, 0))
            点対応リスト後.Add(sInd)
        Next

        ' The selection is rebuilt from the new point indexes of the copied lines.
        GP.ブロック選択された点.Clear()
        sInd = 0
        For Each gl In GP.線2D_arr
            If gl.IsBLKSelect Then
                gl.IsBLKSelect = False
                追加線 = gl.makeClone()
                ' An endpoint that was not among the selected points keeps its original index, so
                ' the copied line stays attached to the original geometry at that end.
                sInd2 = 点対応リスト前.FindIndex(Function(x) x = gl.起点Index)
                If sInd2 > -1 Then
                    追加線.起点Index = 点対応リスト後(sInd2)
                    GP.ブロック選択された点.Add(点対応リスト後(sInd2))
                End If

                ' A point shared by two copied lines is added to the selection once per line, so
                ' the selection can hold duplicates.
                sInd2 = 点対応リスト前.FindIndex(Function(x) x = gl.終点Index)
                If sInd2 > -1 Then
                    追加線.終点Index = 点対応リスト後(sInd2)
                    GP.ブロック選択された点.Add(点対応リスト後(sInd2))
                End If
                If 追加線.type1 = Dll_1.線2DType1.ベジエ Then
                    sInd2 = 点対応リスト前.FindIndex(Function(x) x = gl.制御点Index)
                    If sInd2 > -1 Then
                        追加線.制御点Index = 点対応リスト後(sInd2)
                        GP.ブロック選択された点.Add(点対応リスト後(sInd2))
                    End If
                End If

                sInd += 1

                ' A locked copy is added but not block-selected.
                If 追加線.IsLocked = False Then 追加線.IsBLKSelect = True
                追加予定線.Add(追加線)
            End If
        Next
        If CB_Is連結.IsChecked Then
            Dim lInd As Integer = 0
            For Each s1 In 点対応リスト前
                sInd2 = s1
                sInd3 = 点対応リスト後(lInd)
                ' This check runs before the copied lines are added, so it only sees lines that
                ' already exist plus the links added so far.
                If Not GP.線2D_arr.Exists(Function(x) (x.起点Index = sInd2 OrElse x.終点Index = sInd2) AndAlso (x.起点Index = sInd3 OrElse x.終点Index = sInd3)) Then
                    Dim 連結線 As New Dll_1.線2D_class(sInd2, -1, sInd3, Dll_1.線2DType1.直線, Dll_1.線2DType2.通常)
                    GP.線2D_arr_Add(連結線)
                End If
                lInd += 1
            Next
        End If
        '有効化
        For Each gl In 追加予定線
            ' The copies are added only after the loop over GP.線2D_arr ends, so that loop never
            ' visits the lines being added.
            GP.線2D_arr_Add(gl)
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the saved lines onto destination points. コピー先点arr must list the destination index
    ''' for each entry of ブロックコピー用点arrBK, at the same position.
    ''' </summary>
    Private Sub 選択範囲オブジェクトペースト(ByRef コピー先点arr As List(Of Integer))
        GP.ブロック選択された点.Clear()
        Dim lInd1 As Integer
        Dim lInd2 As Integer
        Dim lInd3 As Integer
        Dim sInd2 As Integer
        Dim sInd3 As Integer
        Dim 追加線 As Dll_1.線2D_class
        For Each gl In ブロックコピー用線arrBK
            ' Example: stored points [7, 9, 4] and destination [20, 21, 22] turn a line from 7 to
            ' 4 into a line from 20 to 22.
            lInd1 = ブロックコピー用点arrBK.FindIndex(Function(x) x = gl.起点Index)
            sInd2 = コピー先点arr(lInd1)
            GP.ブロック選択された点.Add(sInd2)
            If gl.type1 = Dll_1.線2DType1.ベジエ Then
                lInd2 = ブロックコピー用点arrBK.FindIndex(Function(x) x = gl.制御点Index)
                sInd3 = コピー先点arr(lInd2)
                GP.ブロック選択された点.Add(sInd3)
            Else
                ' A line that is not a Bezier gets -1 as its control index, which matches the copy
                ' step storing a control point only for Bezier lines.
                sInd3 = -1
            End If
            lInd3 = ブロックコピー用点arrBK.FindIndex(Function(x) x = gl.終点Index)
            Dim sInd4 = コピー先点arr(lInd3)
            GP.ブロック選択された点.Add(sInd4)
            追加線 = New Dll_1.線2D_class(sInd2, sInd3, sInd4, gl.type1, gl.type2)
            If 追加線.IsLocked = False Then 追加線.IsBLKSelect = True
            GP.線2D_arr_Add(追加線)
        Next
    End Sub


    ''' <summary>
    ''' Mirrors a point across a plane through the camera position and the gaze point. In mode 0 the
    ''' plane also contains the vertical direction and the point moves along the horizontal
    ''' direction. In mode 1 the roles of the two directions are swapped.
    ''' </summary>
    Private Function 点_面対称転写(元座標 As Point3DUser, mode転写方向 As Integer) As Point3DUser
        Dim 垂直ベクトルpoint As Point3DUser = GP.注視点
        Dim v1 As Point3DUser
        Dim v2 As Point3DUser
        ' The factors 100 and 10 only set lengths. Neither the plane nor the line through 元座標
        ' changes with them, as long as the view vectors are nonzero.
        If mode転写方向 = 0 Then
            v1 = New Point3DUser(垂直ベクトルpoint.x + GP.垂直方向ベクトル.x * 100, 垂直ベクトルpoint.y + GP.垂直方向ベクトル.y * 100, 垂直ベクトルpoint.z + GP.垂直方向ベクトル.z * 100)
            v2 = New Point3DUser(元座標.x + GP.水平方向ベクトル.x * 10, 元座標.y + GP.水平方向ベクトル.y * 10, 元座標.z + GP.水平方向ベクトル.z * 10)
        Else
            v1 = New Point3DUser(垂直ベクトルpoint.x + GP.水平方向ベクトル.x * 100, 垂直ベクトルpoint.y + GP.水平方向ベクトル.y * 100, 垂直ベクトルpoint.z + GP.水平方向ベクトル.z * 100)
            v2 = New Point3DUser(元座標.x + GP.垂直方向ベクトル.x * 10, 元座標.y + GP.垂直方向ベクトル.y * 10, 元座標.z + GP.垂直方向ベクトル.z * 10)
        End If
        ' The intersection is the foot of the perpendicular from 元座標 onto the mirror plane, taken
        ' along the chosen direction.
        Dim 交点座標 = 交点計算(GP.カメラ位置, 垂直ベクトルpoint, v1, 元座標, v2)
        Dim a As Vector3 = New Vector3(交点座標.x - 元座標.x, 交点座標.y - 元座標.y, 交点座標.z - 元座標.z)
        ' Adds the offset from the point to the foot a second time, which gives 2 × foot − point.
        ' Example: point (2,5,5) with foot (0,5,5) gives (−2,5,5).
        Return New Point3DUser(交点座標.x + a.X, 交点座標.y + a.Y, 交点座標.z + a.Z)
    End Function
    ''' <summary>
    ''' Intersects the plane through pa, pb and pc with the line from pd toward pf. (A_s, B_s, C_s)
    ''' is the cross product (pb−pa)×(pc−pa), and the line is pd + k1·(pf−pd).
    ''' </summary>
    Shared Function 交点計算(pa As Point3DUser, pb As Point3DUser, pc As Point3DUser, pd As Point3DUser, pf As Point3DUser) As Point3DUser
        Dim 交点座標 As Point3DUser
        Dim A_s As Single
        Dim B_s As Single
        Dim C_s As Single
        Dim k1 As Single
        Dim k2 As Single
        Dim k3 As Single
        Dim 定数g As Single
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
        ' Example: pa=(0,0,0), pb=(0,0,1) and pc=(0,1,0) give the normal (−1,0,0), which is the
        ' plane x = 0 with 定数g = 0.
        A_s = (pb.y - pa.y) * (pc.z - pa.z) - (pc.y - pa.y) * (pb.z - pa.z)
        B_s = (pb.z - pa.z) * (pc.x - pa.x) - (pc.z - pa.z) * (pb.x - pa.x)
        C_s = (pb.x - pa.x) * (pc.y - pa.y) - (pc.x - pa.x) * (pb.y - pa.y)
        定数g = -(A_s * pa.x + B_s * pa.y + C_s * pa.z)
        ' k3 is the normal dotted with the line's direction. With pd=(2,5,5) and pf=(3,5,5) it is
        ' −1.
        k3 = A_s * (pf.x - pd.x) + B_s * (pf.y - pd.y) + C_s * (pf.z - pd.z)
        ' A line nearly parallel to the plane, or three collinear plane points, gives a k3 near
        ' zero. X, Y and Z are still unassigned then, so the result is (0,0,0).
        If Math.Abs(k3) < 0.0001 Then
            交点座標 = New Point3DUser(X, Y, Z)
            Return 交点座標
        End If
        ' Continuing the example, k2 = 2 and k1 = −2, so X = −2·1 + 2 = 0 and the intersection is
        ' (0,5,5).
        k2 = -(A_s * pd.x + B_s * pd.y + C_s * pd.z + 定数g)
        k1 = k2 / k3
        X = k1 * (pf.x - pd.x) + pd.x
        Y = k1 * (pf.y - pd.y) + pd.y
        Z = k1 * (pf.z - pd.z) + pd.z
        交点座標 = New Point3DUser(X, Y, Z)
        Return 交点座標
    End Function

    ''' <summary>
    ''' The grid1 width check skips drawing while the window has not been laid out yet, for instance
    ''' when the checkbox is set during start-up.
    ''' </summary>
    Private Sub CB_Is軸描画_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Is軸描画.Unchecked
        If grid1.ActualWidth <> 0 Then GP.drawobj()
    End Sub

    Private Sub CB_Is軸描画_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Is軸描画.Checked
        If grid1.ActualWidth <> 0 Then GP.drawobj()
    End Sub

    Private Sub CB_Isマーク線のみ点表示_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Isマーク線のみ点表示.Checked
        GP.drawobj()
    End Sub

    Private Sub CB_Isマーク線のみ点表示_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Isマーク線のみ点表示.Unchecked
        GP.drawobj()
    End Sub

    Private Sub CB_Isワイヤーフレーム表示_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Isワイヤーフレーム表示.Checked
        ' Disable_slider_ValueChanged lets code change this checkbox without triggering a redraw.
        If Disable_slider_ValueChanged Then Return
        GP.drawobj()
    End Sub

    Private Sub CB_Isワイヤーフレーム表示_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Isワイヤーフレーム表示.Unchecked
        If Disable_slider_ValueChanged Then Return
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' The view is recomputed through GP.視点移動 before redrawing. Checking and unchecking take the
    ''' same path.
    ''' </summary>
    Private Sub CB_IsOrtho_Checked(sender As Object, e As RoutedEventArgs) Handles CB_IsOrtho.Checked
        If grid1.ActualWidth <> 0 Then
            GP.視点移動()
            GP.drawobj()
        End If
    End Sub

    Private Sub CB_IsOrtho_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_IsOrtho.Unchecked
        If grid1.ActualWidth <> 0 Then
            GP.視点移動()
            GP.drawobj()
        End If
    End Sub

    Private Sub CB_Is光源表示_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Is光源表示.Checked
        If grid1.ActualWidth <> 0 Then GP.drawobj()
    End Sub

    Private Sub CB_Is光源表示_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Is光源表示.Unchecked
        If grid1.ActualWidth <> 0 Then GP.drawobj()
    End Sub

    Private Sub sli_fovy_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sli_fovy.ValueChanged
        ' Two separate suppress flags are checked, the window's own and the one in GP, and either
        ' one blocks the update.
        If Disable_slider_ValueChanged Then Return
        If GP.MainW_Disable_slider_ValueChanged = True Then Return
        Dim v As Double = sli_fovy.Value
        If grid1.ActualWidth = 0 Then Return
        ' Only values above 0 and up to 3.14 are used, and perspective fovy is not applied while
        ' orthographic mode is on.
        If v <= 0 OrElse v > 3.14 Then Return

        If CB_IsOrtho.IsChecked Then Return

        ' The slider maps inversely, so a higher slider value gives a narrower angle. Example: v =
        ' 2.14 gives fovy 1.0.
        GP.PerspectiveFovy = 3.14 - v  'どうやらfovy値をいじる必要がある
        GP.視点移動()
        GP.drawobj()
    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        ' Control sizes are derived from the OpenGL host only once it has a height.
        If glHost.ActualHeight > 0 Then
            slider_CamX.Width = glHost.ActualWidth - 10
            slider_CamX.Height = 25

            slider_CamY.Width = 25
            slider_CamY.Height = glHost.ActualHeight - 7

            menu1.Width = Me.Width - 20
            Main_LB1.Width = glHost.ActualWidth + 20

            sli_点前後.Width = Me.Width - 402
            sli_fovy.Width = Me.Width - 402
            slider_揺さぶり回転.Width = Me.Width - 402
            slider_zoom.Width = Me.Width - 402
            CV14.Width = Me.Width - 402

        End If
        ' After resizing is complete, the GL viewport is reset to the control's size and then read
        ' back into GP.Mat4_Viewport. It must be set first so the read returns the new size.
        If GP.IsResize完了 = True Then

            GL.Viewport(0, 0, GP.glc.Size.Width, GP.glc.Size.Height)
            GL.GetInteger(GetPName.Viewport, GP.Mat4_Viewport)
            GP.drawobj()
        End If

    End Sub


    Private Sub button＿選択線削除(sender As Object, e As RoutedEventArgs) Handles BT_選択線削除.Click
        ' Nothing is recorded or changed unless at least one line is marked for deletion.
        If GP.線2D_arr.Exists(Function(x) x.IsDELSelect = True) Then

            ' The undo entry is recorded before any line is removed, so the state before deletion
            ' is kept.
            undoRedoClass.addNew(undoRedoClass.Ope.線追加, undoRedoClass.Ope.ハンドル移動, undoRedoClass.Ope.線削除, undoRedoClass.Ope.線編集)

            ' Removing from the end means RemoveAt never shifts a line that has not been checked
            ' yet.
            For gI As Integer = GP.線2D_arr.Count - 1 To 0 Step -1
                If GP.線2D_arr(gI).IsDELSelect Then GP.線2D_arr.RemoveAt(gI)
            Next
            '多角形エラー修正
            Dll_1.組み合わせテストClass.三角形四角形抽出(1)
            ' Points left without lines by the deletion are removed afterwards.
            BT_孤立点削除_Click()
        End If
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If アプリ保存情報.Isデーター改変 Then
            ' Answering No cancels the close and leaves all windows and settings untouched.
            If MessageBox.Show("ファイルが変更されています。保存せずに終了しますか？", "確認", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                e.Cancel = True
                Return
            End If
        End If
        GP.Is終了処理中 = True
        ' Each open tool window has its position and size stored in 設定０, is closed, and its
        ' reference is cleared. All of this happens before writeREG runs last.
        If GP.背景画像TB IsNot Nothing Then
            設定０.背景画像TBサイズ記憶 = New Windowサイズ記憶(GP.背景画像TB.Left, GP.背景画像TB.Top, GP.背景画像TB.Width, GP.背景画像TB.Height)
            GP.背景画像TB.Close() : GP.背景画像TB = Nothing
        End If
        If GP.多角形解除TB IsNot Nothing Then
            設定０.多角形解除TBサイズ記憶 = New Windowサイズ記憶(GP.多角形解除TB.Left, GP.多角形解除TB.Top, GP.多角形解除TB.Width, GP.多角形解除TB.Height)
            GP.多角形解除TB.Close() : GP.多角形解除TB = Nothing
        End If
        If GP.ブロック変形TB IsNot Nothing Then
            設定０.ブロック変形TBサイズ記憶 = New Windowサイズ記憶(GP.ブロック変形TB.Left, GP.ブロック変形TB.Top, GP.ブロック変形TB.Width, GP.ブロック変形TB.Height)
            GP.ブロック変形TB.Close() : GP.ブロック変形TB = Nothing
        End If
        If GP.多角形反転管理TB IsNot Nothing Then
            設定０.多角形反転管理TBサイズ記憶 = New Windowサイズ記憶(GP.多角形反転管理TB.Left, GP.多角形反転管理TB.Top, GP.多角形反転管理TB.Width, GP.多角形反転管理TB.Height)
            GP.多角形反転管理TB.Close() : GP.多角形反転管理TB = Nothing
        End If
        If GP.テクスチャー編集TB IsNot Nothing Then
            設定０.テクスチャー編集TBサイズ記憶 = New Windowサイズ記憶(GP.テクスチャー編集TB.Left, GP.テクスチャー編集TB.Top, GP.テクスチャー編集TB.Width, GP.テクスチャー編集TB.Height)
            GP.テクスチャー編集TB.Close() : GP.テクスチャー編集TB = Nothing
        End If
        If GP.円形HPTB IsNot Nothing Then
            設定０.円形HPTBサイズ記憶 = New Windowサイズ記憶(GP.円形HPTB.Left, GP.円形HPTB.Top, GP.円形HPTB.Width, GP.円形HPTB.Height)
            GP.円形HPTB.Close() : GP.円形HPTB = Nothing
        End If
        If GP.顔投影TB IsNot Nothing Then
            設定０.顔投影TBサイズ記憶 = New Windowサイズ記憶(GP.顔投影TB.Left, GP.顔投影TB.Top, GP.顔投影TB.Width, GP.顔投影TB.Height)
            GP.顔投影TB.Close() : GP.顔投影TB = Nothing
        End If
        If GP.ショートカットキー表示TB IsNot Nothing Then
            設定０.ショートカットキー表示TBサイズ記憶 = New Windowサイズ記憶(GP.ショートカットキー表示TB.Left, GP.ショートカットキー表示TB.Top, GP.ショートカットキー表示TB.Width, GP.ショートカットキー表示TB.Height)
            GP.ショートカットキー表示TB.Close() : GP.ショートカットキー表示TB = Nothing
        End If

        Debug.Print("レジストリーへの保存")
        writeREG()
    End Sub
End Class
