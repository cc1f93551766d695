' Handles the window's camera slider, the Space key release and OBJ loading. Slider changes are
' turned into a left-right camera turn relative to the last stored angle, unless either
' suppression flag is set. Loading reads an OBJ file, rebuilds the shared triangle vertex list,
' registers every vertex as a handle point, then redraws.
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Input
Imports Dll_1
Imports OpenTK
Imports OpenTK.Graphics.OpenGL4
Imports OpenTK.Input
Imports WpfApp1026.MainWindow

Partial Public Class MainWindow
    Inherits Window

    Private Async Sub slider_CamX_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_CamX.ValueChanged
        If Disable_slider_ValueChanged Then Exit Sub
        ' When either flag is set, the stored old angle is not updated, so the next allowed change
        ' turns by the whole gap since then.
        If GP.MainW_Disable_slider_ValueChanged Then Exit Sub
        Await Task.Delay(10)

        ' Read after the delay, so it may differ from e.NewValue.
        ' Turns by the change since the last stored angle, e.g. 30 to 45 turns 15.
        Dim 動かす値 As Double = slider_CamX.Value - GP.MainW_カメラ左右角度old
        GP.MainW_カメラ左右角度old = slider_CamX.Value
        カメラ位置左右回転22(動かす値)
    End Sub

    Private Async Sub MainWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Select Case e.Key
            Case System.Windows.Input.Key.Space
                Await Task.Delay(2)
                ' Releasing Space clears the flag and restores the default cursor.
                IsSpaceKeyPushed = False
                Me.Cursor = Nothing
                Me.Focus()
        End Select

        Exit Sub

    End Sub
    Private Async Sub BT_load_obj_Click(sender As Object, e As RoutedEventArgs) Handles BT_load_obj.Click
        Dim dialog0 As New Microsoft.Win32.OpenFileDialog()
        dialog0.Filter = "OBJ(.obj)|*.obj"
        ' Cancelling returns False and exits, leaving the current model as it is.
        If Not dialog0.ShowDialog() Then
            Exit Sub
        End If
        Dll_1.OBJ入出力.readOBJ(dialog0.FileName)
        組み合わせテストClass.三角形ポリゴンarr.Clear()
        ' Each triangle adds its three vertices in order, so four triangles give twelve entries;
        ' each vertex also becomes a handle point with 0 as its second argument.
        For Each obj In OBJ入出力.三角形配列
            Dim p3 As OBJ入出力.三角形Structure = obj
            組み合わせテストClass.三角形ポリゴンarr.Add(p3.point0)
            組み合わせテストClass.三角形ポリゴンarr.Add(p3.point1)
            組み合わせテストClass.三角形ポリゴンarr.Add(p3.point2)
            Dim h点 As New Dll_1.ハンドルポイントclass(p3.point0, 0)
            GP.ハンドルポイント_add(h点)
            h点 = New Dll_1.ハンドルポイントclass(p3.point1, 0)
            GP.ハンドルポイント_add(h点)
            h点 = New Dll_1.ハンドルポイントclass(p3.point2, 0)
            GP.ハンドルポイント_add(h点)
        Next

        Await Task.Delay(200)
        GP.drawobj()
    End Sub

End Class
