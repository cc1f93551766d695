' Implements the main window's button handlers: opening the model folder, undo/redo, pruning
' handle points and broken lines, snapping the camera to fixed views, picking or installing a
' model file, and scrolling the button strip left. Pruning first drops lines with out-of-range
' indices and records the polygon display state. It then pushes an undo entry and lets 孤立点削除0
' remove unused points and remap every stored index through an old-to-new table. The camera
' handlers share one pattern: zero the sliders under a raised disable flag, keep the current
' camera-to-target distance, place the camera on an axis, set the up and horizontal vectors, then
' call 視点移動 and drawobj. 真横クリックモード and 真上クリックモード count repeated clicks to cycle through four
' orientations.
Imports OpenTK
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports Dll_1

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Backing field for SV1Offset, the horizontal offset last requested for SV1 by the scroll
    ''' button.
    ''' </summary>
    Dim _SV1Offset As Integer

    Private Sub BT_モデルフォルダー(sender As Object, e As RoutedEventArgs)
        System.Diagnostics.Process.Start(GP.roamingフォルダー名)
    End Sub
    Private Sub BT_戻る(sender As Object, e As RoutedEventArgs)
        undoRedoClass.undo()
    End Sub
    Private Sub BT_進む(sender As Object, e As RoutedEventArgs)
        undoRedoClass.redo()

    End Sub

    Private Sub BT_孤立点削除(sender As Object, e As RoutedEventArgs)
        BT_孤立点削除_Click()
    End Sub
    Public Sub BT_孤立点削除_Click()
        ' Walks backward so RemoveAt never shifts an item not yet visited. A line goes when its
        ' start or end index, or for a Bezier its control index, is outside the point list; with 5
        ' points, a line whose 終点Index is 5 is removed.
        For ii As Integer = GP.線2D_arr.Count - 1 To 0 Step -1 '頂点が存在しないデーターの削除()
            With GP.線2D_arr(ii)
                If .起点Index < 0 OrElse .起点Index > GP.ハンドルポイント.Count - 1 Then
                    GP.線2D_arr.RemoveAt(ii)
                ElseIf .終点Index < 0 OrElse .終点Index > GP.ハンドルポイント.Count - 1 Then
                    GP.線2D_arr.RemoveAt(ii)
                ElseIf .type1 = 線2DType1.ベジエ Then
                    If .制御点Index < 0 OrElse .制御点Index > GP.ハンドルポイント.Count - 1 Then
                        GP.線2D_arr.RemoveAt(ii)
                    End If
                End If
            End With
        Next

        ' Each surviving line is cloned, the list cleared, and the clones re-added through
        ' 線2D_arr_Add so every line passes the add routine again.
        Dim temp1 As New List(Of 線2D_class)
        For Each k1 As 線2D_class In GP.線2D_arr '孤立点の検出と削除()
            temp1.Add(k1.makeClone)
        Next
        GP.線2D_arr.Clear()
        For Each k1 As 線2D_class In temp1
            GP.線2D_arr_Add(k1)
        Next
        組み合わせテストClass.多角形テクスチャー保存情報1.Clear()
        組み合わせテストClass.多角形テクスチャー保存情報2.Clear()
        組み合わせテストClass.多角形テクスチャー保存情報2s.Clear()

        ' Every polygon and Lips shape is marked shown and recorded in the save lists before any
        ' point is removed.
        For Each k1 As 多角形表現Class In 組み合わせテストClass.多角形表現list
            k1.Is表示 = True
            組み合わせテストClass.多角形テクスチャー保存情報1.Add(k1)
        Next

        For Each k1 As Lips型表現Class In 組み合わせテストClass.Lips形表現list
            k1.Is表示 = True
            組み合わせテストClass.多角形テクスチャー保存情報2.Add(k1)
            ' The vertices go to a string, back to integers, are sorted and stored as a string
            ' again, so one vertex set gives one key in any order: vertices 7,2,5 are stored as
            ' the string form of 2,5,7.
            Dim zz As Integer() = 多角形表裏反転Class.頂点文字列配列化(多角形表裏反転Class.頂点配列toString(k1.頂点))
            Array.Sort(zz)
            組み合わせテストClass.多角形テクスチャー保存情報2s.Add(多角形表裏反転Class.頂点配列toString(zz))
        Next
        ' The undo entry is pushed before pruning so it can be popped below when no point turns
        ' out to be unused.
        undoRedoClass.addNew({0, 2, 4, 5}) '記録()

        ' Starts empty; 孤立点削除0 refills it through ByRef with the old-to-new point index map.
        Dim zc(-1) As Integer

        ' The returned flags are 1 for referenced points and 0 for unused ones, so a minimum below
        ' 1 means at least one point was removed and the map is passed on.
        If 孤立点削除0(zc).Min < 1 Then
            組み合わせテストClass.三角形四角形抽出0_状態保存(zc)
        Else
            ' No point was removed, so the entry just pushed is popped from both stacks and the
            ' position stepped back, keeping all three in step.
            undoRedoClass.undostack.RemoveAt(undoRedoClass.undostack.Count - 1) '記録()
            undoRedoClass.undostackMode.RemoveAt(undoRedoClass.undostackMode.Count - 1) '記録()
            undoRedoClass.undostackPosition -= 1   '最後に記録()
            組み合わせテストClass.三角形四角形抽出(1)

        End If

        ' Keeps at least one handle point, at the origin, after pruning.
        If GP.ハンドルポイント.Count < 1 Then
            Dim i As New ハンドルポイントclass(New Point3DUser(0, 0, 0), 0)
            GP.ハンドルポイント_add(i)
        End If

        GP.drawobj()

    End Sub

    ''' <summary>
    ''' Flags each point used by a line in dm2, builds dm1 with each kept point's new index or -1,
    ''' removes the unused points, then rewrites line indices, excluded-polygon keys and 要素第一次
    ''' through dm1. With 4 points and point 1 unused: dm2 = {1,0,1,1}, dm1 = {0,-1,1,2}.
    ''' </summary>
    Private Function 孤立点削除0(ByRef dm1() As Integer) As Integer() 'dm1は配列新旧の対応、 frag()は存在するかしないかの結果
        ReDim dm1(GP.ハンドルポイント.Count - 1)
        Dim dm2(GP.ハンドルポイント.Count - 1) As Integer
        For Each k1 As 線2D_class In GP.線2D_arr

            ' The bounds checks leave out-of-range indices unmarked instead of throwing.
            If k1.起点Index > -1 AndAlso k1.起点Index <= dm2.Length - 1 Then dm2(k1.起点Index) = 1
            If k1.終点Index > -1 AndAlso k1.終点Index <= dm2.Length - 1 Then dm2(k1.終点Index) = 1
            If k1.type1 = 線2DType1.ベジエ Then
                If k1.制御点Index > -1 AndAlso k1.制御点Index <= dm2.Length - 1 Then dm2(k1.制御点Index) = 1
            End If
        Next
        Dim temp1 As New List(Of Integer)

        ' cnt1 counts points kept so far, which is each kept point's new index.
        Dim cnt1 As Integer = 0 '配列Add数()
        For i1 As Integer = 0 To dm2.Count - 1 '孤立点の削除()
            If dm2(i1) > 0 Then
                dm1(i1) = cnt1
                cnt1 += 1
            Else
                dm1(i1) = -1
                temp1.Add(i1)
            End If
        Next

        ' All unused indices are removed in one call, after the map is complete.
        GP.ハンドルポイント_remove(temp1)

        ' dm1 is indexed directly with the old indices, so this relies on the first pass in
        ' BT_孤立点削除_Click having dropped lines with out-of-range ones. Any index mapped to -1 then
        ' fails the check below and the line is removed.
        For i1 As Integer = GP.線2D_arr.Count - 1 To 0 Step -1  '線2D配列の修正()
            With GP.線2D_arr(i1)
                .起点Index = dm1(.起点Index)
                If .type1 = 線2DType1.ベジエ Then .制御点Index = dm1(.制御点Index)
                .終点Index = dm1(.終点Index)
                If .起点Index < 0 OrElse .起点Index > GP.ハンドルポイント.Count - 1 OrElse
                   If(.type1 = 線2DType1.ベジエ, (.制御点Index < 0 OrElse .制御点Index > GP.ハンドルポイント.Count - 1), False) OrElse
                   .終点Index < 0 OrElse .終点Index > GP.ハンドルポイント.Count - 1 Then
                    GP.線2D_arr.RemoveAt(i1)
                End If
            End With
        Next

        ' Each excluded-polygon key is decoded, remapped and sorted again so it keeps the sorted
        ' key form.
        For i1 As Integer = 0 To GP.除外多角形hash.Count - 1 '除外多角形hash()
            Dim temps As String = GP.除外多角形hash(i1)
            Dim tempd() As Integer = 多角形表裏反転Class.頂点文字列配列化(temps)
            ' Two numbers are the lines of a Lips shape, not points.
            If tempd.Length = 2 Then Continue For
            For i2 As Integer = 0 To tempd.Length - 1
                tempd(i2) = dm1(tempd(i2))
            Next
            Array.Sort(tempd)
            GP.除外多角形hash(i1) = 多角形表裏反転Class.頂点配列toString(tempd)
        Next

        ' The list is copied before clearing so it can be rebuilt in the same order. Two-number
        ' entries stay as they are; others are remapped but not sorted.
        Dim temp2 As New List(Of String)
        temp2.AddRange(多角形表裏反転Class.要素第一次)
        多角形表裏反転Class.要素第一次.Clear()
        For Each s2 As String In temp2
            Dim temps1 As Integer() = 多角形表裏反転Class.頂点文字列配列化(s2)
            If temps1.Length <> 2 Then
                For i02 As Integer = 0 To temps1.Length - 1
                    temps1(i02) = dm1(temps1(i02))
                Next
                s2 = 多角形表裏反転Class.頂点配列toString(temps1)
            End If
            多角形表裏反転Class.要素第一次.Add(s2)
        Next

        ' Returns the usage flags; the index map goes back through dm1.
        Return dm2

    End Function
    Private Sub BT_モデル横に設定(sender As Object, e As RoutedEventArgs)

        ' The flag is raised only while the sliders are zeroed. The stored old angles are zeroed
        ' with them, so later slider moves start from 0.
        GP.MainW_Disable_slider_ValueChanged = True
        GP.Mainw_sli_CamX.Value = 0
        GP.MainW_カメラ左右角度old = 0

        GP.Mainw_sli_CamY.Value = 0
        GP.MainW_カメラ上下角度old = 0

        slider_揺さぶり回転.Value = 0
        GP.MainW_slider_揺さぶり回転v = 0

        GP.MainW_Disable_slider_ValueChanged = False

        ' The current camera-to-target distance becomes the new offset, clamped to 0.001. Camera
        ' (3,4,0) with target (0,0,0) gives 5, and the camera is moved to x = 5 at the target's y
        ' and z.
        Dim at1 As New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        Dim lenght As Single = at1.Length
        If lenght < 0.001 Then
            lenght = 0.001
        End If
        真上クリックモード = 1
        ' Side view: camera on the X axis, up +Y, horizontal -Z.
        GP.カメラ位置 = New Point3DUser(lenght, GP.注視点.y, GP.注視点.z)
        GP.垂直方向ベクトル = New Point3DUser(0, 1, 0)
        GP.水平方向ベクトル = New Point3DUser(0, 0, -1)
        GP.視点移動()
        GP.drawobj()
    End Sub
    Private Sub BT_モデル上に設定(sender As Object, e As RoutedEventArgs)

        GP.MainW_Disable_slider_ValueChanged = True
        GP.Mainw_sli_CamX.Value = 0
        GP.MainW_カメラ左右角度old = 0

        GP.Mainw_sli_CamY.Value = 0
        GP.MainW_カメラ上下角度old = 0

        slider_揺さぶり回転.Value = 0
        GP.MainW_slider_揺さぶり回転v = 0

        GP.MainW_Disable_slider_ValueChanged = False

        Dim at1 As New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        Dim lenght As Single = at1.Length
        If lenght < 0.001 Then
            lenght = 0.001
        End If
        真上クリックモード = 1
        ' Top view: camera on the Y axis, up -X, horizontal -Z.
        GP.カメラ位置 = New Point3DUser(GP.注視点.x, lenght, GP.注視点.z)
        GP.垂直方向ベクトル = New Point3DUser(-1, 0, 0)
        GP.水平方向ベクトル = New Point3DUser(0, 0, -1)
        GP.視点移動()
        GP.drawobj()

    End Sub
    Private Sub BT_モデル下に設定(sender As Object, e As RoutedEventArgs)


        GP.MainW_Disable_slider_ValueChanged = True
        GP.Mainw_sli_CamX.Value = 0
        GP.MainW_カメラ左右角度old = 0

        GP.Mainw_sli_CamY.Value = 0
        GP.MainW_カメラ上下角度old = 0

        slider_揺さぶり回転.Value = 0
        GP.MainW_slider_揺さぶり回転v = 0

        GP.MainW_Disable_slider_ValueChanged = False

        Dim at1 As New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        Dim lenght As Single = at1.Length
        If lenght < 0.001 Then
            lenght = 0.001
        End If
        真上クリックモード = 1
        ' Starts from the same placement as the top view.
        GP.カメラ位置 = New Point3DUser(GP.注視点.x, lenght, GP.注視点.z)
        GP.垂直方向ベクトル = New Point3DUser(-1, 0, 0)
        GP.水平方向ベクトル = New Point3DUser(0, 0, -1)
        Dim at2 As Vector3, t3 As Vector3
        Dim at3 As New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
        at3.NormalizeFast()
        ' The camera position and the up vector are both turned 180 degrees about the normalized
        ' horizontal vector, giving the bottom view.
        at2 = GP.任意方向の軸で回転(GP.カメラ位置, at3, 180)
        GP.カメラ位置 = New Point3DUser(at2.X, at2.Y, at2.Z)
        t3 = GP.任意方向の軸で回転(GP.垂直方向ベクトル, at3, 180)
        t3.NormalizeFast()
        GP.垂直方向ベクトル = New Point3DUser(t3.X, t3.Y, t3.Z)
        GP.視点移動()
        GP.drawobj()

    End Sub
    Private Sub BT_モデル横(sender As Object, e As RoutedEventArgs)
        GP.MainW_Disable_slider_ValueChanged = True
        GP.Mainw_sli_CamX.Value = 0
        GP.MainW_カメラ左右角度old = 0

        GP.Mainw_sli_CamY.Value = 0
        GP.MainW_カメラ上下角度old = 0

        slider_揺さぶり回転.Value = 0
        GP.MainW_slider_揺さぶり回転v = 0

        GP.MainW_Disable_slider_ValueChanged = False
        Dim at1 As New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        Dim lenght As Single = at1.Length
        If lenght < 0.001 Then
            lenght = 0.001
        End If
        真上クリックモード = False

        GP.垂直方向ベクトル = New Point3DUser(0, 1, 0)
        ' Repeated clicks cycle 0, 1, 2, then Else, placing the camera on the Z axis, on -X, on -Z
        ' and back on X, with up fixed at +Y. Case Else also catches any other value and resets
        ' the counter to 0.
        Select Case 真横クリックモード
            Case 0
                真横クリックモード += 1
                GP.カメラ位置 = New Point3DUser(lenght, GP.注視点.y, GP.注視点.z)
                GP.水平方向ベクトル = New Point3DUser(0, 0, -1)
            Case 1
                真横クリックモード += 1
                GP.カメラ位置 = New Point3DUser(GP.注視点.x, GP.注視点.y, lenght)
                GP.水平方向ベクトル = New Point3DUser(1, 0, 0)
            Case 2
                真横クリックモード += 1
                GP.カメラ位置 = New Point3DUser(-lenght, GP.注視点.y, GP.注視点.z)
                GP.水平方向ベクトル = New Point3DUser(0, 0, 1)
            Case Else
                真横クリックモード = 0
                GP.カメラ位置 = New Point3DUser(GP.注視点.x, GP.注視点.y, -lenght)
                GP.水平方向ベクトル = New Point3DUser(-1, 0, 0)
        End Select

        GP.視点移動()
        GP.drawobj()

    End Sub
    Private Sub BT_モデル上(sender As Object, e As RoutedEventArgs)

        Dim shift_flag As Boolean = False
        ' Shift is read first; when held, the top view is flipped as in the bottom view.
        If Keyboard.IsKeyDown(Key.LeftShift) = True OrElse Keyboard.IsKeyDown(Key.RightShift) = True Then
            shift_flag = True
        End If

        GP.MainW_Disable_slider_ValueChanged = True
        GP.Mainw_sli_CamX.Value = 0
        GP.MainW_カメラ左右角度old = 0

        GP.Mainw_sli_CamY.Value = 0
        GP.MainW_カメラ上下角度old = 0

        slider_揺さぶり回転.Value = 0
        GP.MainW_slider_揺さぶり回転v = 0

        GP.MainW_Disable_slider_ValueChanged = False

        Dim at1 As New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        Dim lenght As Single = at1.Length
        If lenght < 0.001 Then
            lenght = 0.001
        End If

        真横クリックモード = False

        ' The camera always goes on the Y axis; only the up and horizontal vectors cycle.
        GP.カメラ位置 = New Point3DUser(GP.注視点.x, lenght, GP.注視点.z)

        ' Repeated clicks cycle the up vector through -X, -Z, +X and +Z, each with a horizontal
        ' vector at right angles to it.
        Select Case 真上クリックモード
            Case 0
                真上クリックモード += 1
                GP.垂直方向ベクトル = New Point3DUser(-1, 0, 0)
                GP.水平方向ベクトル = New Point3DUser(0, 0, -1)
            Case 1
                真上クリックモード += 1
                GP.垂直方向ベクトル = New Point3DUser(0, 0, -1)
                GP.水平方向ベクトル = New Point3DUser(1, 0, 0)
            Case 2
                真上クリックモード += 1
                GP.垂直方向ベクトル = New Point3DUser(1, 0, 0)
                GP.水平方向ベクトル = New Point3DUser(0, 0, 1)
            Case Else
                真上クリックモード = 0
                GP.垂直方向ベクトル = New Point3DUser(0, 0, 1)
                GP.水平方向ベクトル = New Point3DUser(-1, 0, 0)
        End Select
        ' With Shift held, the same 180-degree turn about the horizontal vector as the bottom view
        ' is applied.
        If shift_flag = True Then
            Dim at2 As Vector3, t3 As Vector3
            Dim at3 As New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
            at3.NormalizeFast()
            at2 = GP.任意方向の軸で回転(GP.カメラ位置, at3, 180)
            GP.カメラ位置 = New Point3DUser(at2.X, at2.Y, at2.Z)
            t3 = GP.任意方向の軸で回転(GP.垂直方向ベクトル, at3, 180)
            t3.NormalizeFast()
            GP.垂直方向ベクトル = New Point3DUser(t3.X, t3.Y, t3.Z)

        End If

        GP.視点移動()
        GP.drawobj()


    End Sub


    Private Sub BT_モデル選択(sender As Object, e As RoutedEventArgs)

        ' Unsaved edits need a Yes before another model may be loaded.
        If アプリ保存情報.Isデーター改変 = True Then
            If System.Windows.Forms.MessageBox.Show("編集中のモデルが保存されずに終了しますが、よろしいですか？", "ロード前確認", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If
        GP.char選択TB = New char選択ToolBox
        GP.char選択TB.表示サイズスライダー設定(設定０.char選択TBサイズ記憶.attrib1)
        ' A nonzero result from the init stops before the dialog is shown.
        If char選択画面Init() > 0 Then
            Exit Sub
        End If

        GP.char選択TB.Owner = Me

        GP.char選択TB.Top = 設定０.char選択TBサイズ記憶.top
        GP.char選択TB.Left = 設定０.char選択TBサイズ記憶.left
        GP.char選択TB.Width = 設定０.char選択TBサイズ記憶.width
        GP.char選択TB.Height = 設定０.char選択TBサイズ記憶.height

        ' The dialog is modal. Its position and size are restored before it opens and saved after,
        ' with the preview slider size.
        GP.char選択TB.ShowDialog()

        設定０.char選択TBサイズ記憶 = New Windowサイズ記憶(GP.char選択TB.Left, GP.char選択TB.Top, GP.char選択TB.Width, GP.char選択TB.Height, GP.char選択TB.Getsl_pvSize())

        ' -1 means nothing was chosen; otherwise the entry with that index in childrenCopy names
        ' the file to load.
        If GP.char選択TB.選択された番号 > -1 Then
            Dim x2 As grid_user2 = GP.char選択TB.childrenCopy.Find(Function(c) c.index = GP.char選択TB.選択された番号)
            If x2 IsNot Nothing Then
                BT_ロード0(x2.モデルファイル名)
            End If

        End If
        GP.char選択TB = Nothing
    End Sub
    Private Sub BT_モデル追加(sender As Object, e As RoutedEventArgs)
        Dim od As New Microsoft.Win32.OpenFileDialog()
        od.Filter = "ぷりスカで読み込み可能なファイル(.psk2,.xml)|*.xml;*.psk2"
        od.Title = "ぷりスカ3Dモデルのインストール"
        If od.ShowDialog = False Then
            Exit Sub
        End If

        ' A file already in the roaming folder would be copied onto itself, so it is refused.
        If System.IO.Path.GetDirectoryName(od.FileName) = GP.roamingフォルダー名 Then
            System.Windows.Forms.MessageBox.Show("ぷりスカのシステムフォルダーにはインストールできません。")
            Exit Sub
        End If
        BT_モデル追加xml(od.FileName)
    End Sub
    Private Sub BT_モデル追加xml(ByRef fs As String) '　　　　　モデル１全体が入っているフォルダー名。
        ' Item3 of the header must be non-blank for the model to be installed.
        If モデルヘッダー情報を読む(fs).Item3.Trim = "" Then
            MessageBox.Show("このぷりスカ３Ｄモデルファイルには商品情報がありません。" & vbCrLf &
                            "インストールはできません。" & vbCrLf & fs)
            Exit Sub
        End If

        Dim ds() As String
        ' The image is the first file in the model's folder that has the model's base name and a
        ' .jpg, .png, .bmp or .gif extension, matched in lower case.
        ds = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(fs), "*", System.IO.SearchOption.TopDirectoryOnly)
        Dim モデル名 As String
        Dim 拡張子 As String
        Dim 画像ファイルパス As String = ""

        モデル名 = System.IO.Path.GetFileNameWithoutExtension(fs)
        For Each フォルダー内ファイル As String In ds
            拡張子 = System.IO.Path.GetExtension(フォルダー内ファイル).ToLower
            If 拡張子 = ".jpg" OrElse 拡張子 = ".png" OrElse 拡張子 = ".bmp" OrElse 拡張子 = ".gif" Then
                If モデル名 = System.IO.Path.GetFileNameWithoutExtension(フォルダー内ファイル) Then
                    画像ファイルパス = (System.IO.Path.GetDirectoryName(fs)) & "\" & モデル名 & 拡張子
                    Exit For
                End If
            End If
        Next

        If 画像ファイルパス = "" Then
            If MessageBox.Show(String.Format("モデルの画像ファイルが見つかりませんが、取り込みを行いますか?" & vbCrLf & モデル名), "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                Exit Sub
            End If
        End If

        Dim インストール先画像パス As String
        If 画像ファイルパス = "" Then
            インストール先画像パス = ""
        Else
            インストール先画像パス = GP.roamingフォルダー名 & "\" & (System.IO.Path.GetFileNameWithoutExtension(fs)) & (System.IO.Path.GetExtension(画像ファイルパス))
        End If

        ' The installed copy keeps the source file's name and extension, so a model of the same
        ' name is overwritten only after a Yes.
        Dim インストール先パス As String = GP.roamingフォルダー名 & "\" & (System.IO.Path.GetFileNameWithoutExtension(fs)) & (System.IO.Path.GetExtension(fs))
        If System.IO.File.Exists(インストール先パス) = True Then
            If MessageBox.Show(String.Format("インストール済みのファイルが上書きされます。よろしいですか？" & vbCrLf & インストール先パス), "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                Exit Sub
            End If
        End If

        ' Both copies overwrite. If the image copy fails, the model copy has already been made.
        Try
            System.IO.File.Copy(fs, インストール先パス, True)
            If インストール先画像パス <> "" Then System.IO.File.Copy(画像ファイルパス, インストール先画像パス, True)
        Catch ex As Exception
            MessageBox.Show("ファイルのコピー時に異常が発生しました。")
            Exit Sub
        End Try

        MessageBox.Show("ファイルが正常にインストールされました。" & インストール先パス)

        ' Opens the selection dialog so the newly installed model can be picked.
        BT_モデル選択(Nothing, Nothing)

    End Sub

    Private Property SV1Offset As Integer
        Get
            Return _SV1Offset
        End Get
        Set(value As Integer)
            _SV1Offset = value
        End Set
    End Property

    Private Sub BT_SVscllL_Click(sender As Object, e As RoutedEventArgs) Handles BT_SVscllL.Click
        ' The step is five button sizes when the content overflows the viewer by less than that,
        ' otherwise a third of the overflow: CV1 1200 wide and SV1 600 gives a step of 200.
        Dim dW As Single = CV1.ActualWidth - SV1.ActualWidth

        If dW < GP.コマンドボタンサイズ * 5 Then
            SV1Offset -= GP.コマンドボタンサイズ * 5
        Else
            SV1Offset -= dW / 3
        End If

        ' Offsets below 1 snap to 0; SV1_SizeChanged runs before the scroll is applied.
        If SV1Offset < 1 Then SV1Offset = 0
        SV1_SizeChanged(Nothing, Nothing)
        SV1.ScrollToHorizontalOffset(SV1Offset)


    End Sub

End Class
