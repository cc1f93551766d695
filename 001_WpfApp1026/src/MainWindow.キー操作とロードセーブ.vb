' Handles the main window's keyboard commands, the zoom slider, and loading and saving models.
' MainWindow_KeyDown maps each key to an action such as undo/redo, deletion, face flipping, zoom,
' camera rotation, display toggles or numbered menu items, and most cases then move focus back to
' the GL host and control. Deletion and face flipping act on the object under the mouse
' (マウスが乗ったObj) and add an undo entry before changing the model. A load runs BT_ロード, then BT_ロード0,
' then the loader for the file's extension, and afterwards resets the view target, the modified
' flag, the undo buffer and the block selection. Both save paths refuse the roaming system folder
' before calling BT_save2_Click0.
Imports System.IO
Imports OpenTK
Imports Forms = System.Windows.Forms
Imports System.Math
Imports System.Windows.Forms.Integration
Imports System.Windows
Imports System.Windows.Input
Imports Dll_1
Imports Dll_1.円形ハンドルポイント管理

Partial Public Class MainWindow
    Inherits Window

#Region "メンバー変数 競合防止のため、一か所にまとめる。"



#End Region


    ''' <summary>
    ''' 選択された線分を削除
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Key_Delete_KeyDown()
        ' Nothing happens unless an object is under the mouse. A line is deleted by its ID, while
        ' a face is only hidden.
        If マウスが乗ったObj.IsValid Then
            If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.線 Then
                Dim n As Integer = マウスが乗ったObj.ID
                ' An ID past the end of 線2D_arr is ignored, so a hover ID left over from an
                ' earlier model cannot index out of range.
                If n <= GP.線2D_arr.Count - 1 Then
                    ' The undo entry is added before the line is removed, so Backspace can bring
                    ' it back.
                    undoRedoClass.addNew(undoRedoClass.UndoType.頂点移動, undoRedoClass.UndoType.三次元移動)
                    GP.線2D_arr.Item(n).線削除()
                    'ID の線は無くなった
                    マウスが乗ったObj.init()
                    GP.drawobj()
                End If
            End If
            If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
                undoRedoClass.addNew(undoRedoClass.UndoType.三次元移動)
                ' For a face, the right-click hide routine is reused, so the face is hidden rather
                ' than removed from the model.
                GP.面右クリック＿非表示()
                GP.drawobj()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reverses the winding of the face under the mouse and records the new vertex order in 要素第一次.
    ''' Any earlier entry for the same connected surface is dropped first.
    ''' </summary>
    Sub 表裏反転()
        If マウスが乗ったObj.IsValid = False Then
            Exit Sub
        End If
        undoRedoClass.addNew(undoRedoClass.UndoType.三次元移動, undoRedoClass.UndoType.座標を範囲選択内移動直線コピー切断)
        If マウスが乗ったObj.選択要素種別 = マウスが乗ったObj.マウスが乗ったObj種別.面 Then
            Dim n As Integer = マウスが乗ったObj.ID
            ' f is taken by index n before the combined list is rebuilt from 多角形表現list and
            ' Lips形表現list and the connection info is recomputed.
            Dim f As 多角形基本Class = 組み合わせテストClass.多角形情報統合(n)
            組み合わせテストClass.多角形情報統合.Clear()
            組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.多角形表現list)
            組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.Lips形表現list)
            組み合わせテストClass.面接続情報設定()

            ' Keys are the sorted vertex numbers of each stored entry, so orders 3,1,2 and 1,2,3
            ' give the same key. When two entries share a key, Remove then Add keeps the later
            ' one.
            Dim dicA As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
            For Each s As String In 多角形表裏反転Class.要素第一次
                Dim iarr As Integer() = 多角形表裏反転Class.頂点文字列配列化(s)
                Array.Sort(iarr)
                Dim key As String = 多角形表裏反転Class.頂点配列toString(iarr)

                If dicA.ContainsKey(key) Then
                    dicA.Remove(key)
                End If
                dicA.Add(key, s)
            Next
            ' FG1 is cleared on every polygon and set to 1 on f. Faces still marked 1 after the
            ' recursive adjacency search make up 連結面list.
            For Each c As 多角形基本Class In 組み合わせテストClass.多角形情報統合
                c.FG1 = 0
            Next
            f.FG1 = 1  '自身
            組み合わせテストClass.多角形隣接探索_再帰処理(組み合わせテストClass.多角形情報統合, n, 組み合わせテストClass.面接続情報)
            Dim 連結面list = 組み合わせテストClass.多角形情報統合.FindAll(Function(c As 多角形基本Class) As Boolean
                                                                             Return c.FG1 = 1
                                                                         End Function)
            ' At most one stored entry is removed: the one matching the first connected face
            ' found. Exit For stops the search there.
            For Each c As 多角形基本Class In 連結面list
                If dicA.ContainsKey(c.頂点str) Then
                    Dim 削除要素 As String = dicA(c.頂点str)
                    多角形表裏反転Class.要素第一次.Remove(削除要素)
                    Exit For
                End If
            Next
            f.逆周り処理()
            Dim 頂点str As String
            ' A two-cornered polygon is keyed by its 辺 array; any other polygon is keyed by its 頂点
            ' array.
            If f.角数 = 2 Then
                頂点str = 多角形表裏反転Class.頂点配列toString(f.辺)
            Else
                頂点str = 多角形表裏反転Class.頂点配列toString(f.頂点)

            End If

            多角形表裏反転Class.要素第一次.Add(頂点str)
            組み合わせテストClass.三角形四角形抽出(1)
            GP.drawobj()
        End If
    End Sub

    ''' <summary>
    ''' Only the cursor changes here; the caller sets GP.IsZoomKeyPushed.
    ''' </summary>
    Public Sub Key_z_KeyDown()
        GP.glc.Cursor = GP.cursor_loupe
    End Sub
    ''' <summary>
    ''' The caller sets GP.IsSpuitMode before this; the cursor becomes the eyedropper and piccolor
    ''' runs.
    ''' </summary>
    Public Sub Key_p_KeyDown()
        GP.glc.Cursor = GP.cursor_spuit
        piccolor()
    End Sub

    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are ignored while the coordinate edit box has focus, so typed digits and Backspace
        ' edit the value instead of running commands.
        If 座標値編集用.IsFocused Then
            Return
        End If
        Select Case e.Key
            Case Key.E
                e.Handled = True
                BT_マージ2(1)
                glHost.Focus()
                GP.glc.Focus()
                e.Handled = True

            ' Backspace undoes and Insert redoes. The hover object is reset after each, so a hover
            ' state from before the model change is not reused.
            Case Key.Back
                e.Handled = True
                undoRedoClass.undo()
                マウスが乗ったObj.init()
                glHost.Focus()
                GP.glc.Focus()

            Case Key.Insert
                e.Handled = True
                undoRedoClass.redo()
                マウスが乗ったObj.init()
                glHost.Focus()
                GP.glc.Focus()

            Case Key.P
                GP.IsSpuitMode = True
                Key_p_KeyDown()
                glHost.Focus()
                GP.glc.Focus()
                e.Handled = True

            Case Key.Space
                e.Handled = True
                IsSpaceKeyPushed = True
                glHost.Focus()
                GP.glc.Focus()
            Case Key.PageUp
                ' PageUp divides 表示倍率 by const接近倍率変化度 while the camera distance exceeds 0.5. With
                ' a factor of 1.1, 1.0 becomes about 0.909. PageDown multiplies while the distance
                ' is under 10000.
                If GP.カメラ距離() > 0.5 Then
                    GP.表示倍率 *= 1 / GP.const接近倍率変化度
                    GP.カーソル基準ズーム()

                    GP.表示倍率反映()
                End If

                glHost.Focus()
                GP.glc.Focus()
                e.Handled = True

            Case Key.PageDown
                If GP.カメラ距離() < 10000 Then
                    GP.表示倍率 *= GP.const接近倍率変化度
                    GP.カーソル基準ズーム()

                    GP.表示倍率反映()
                End If

                glHost.Focus()
                GP.glc.Focus()
                e.Handled = True
            Case Key.Z
                GP.IsZoomKeyPushed = True
                Key_z_KeyDown()

                glHost.Focus()
                GP.glc.Focus()
                e.Handled = True
            ' X and Q leave e.Handled unset, unlike most keys here.
            Case Key.X
                表裏反転()
                glHost.Focus()
                GP.glc.Focus()

            Case Key.Q
                CB_Is線表示.IsChecked = Not CB_Is線表示.IsChecked
                GP.drawobj()

                glHost.Focus()
                GP.glc.Focus()
            Case Key.Delete
                e.Handled = True
                Key_Delete_KeyDown()
                glHost.Focus()
                GP.glc.Focus()

            ' Left and Right rotate the camera horizontally by -30 and +30. Up and Down rotate it
            ' vertically by +30 and -30.
            Case Key.Left
                e.Handled = True

                カメラ位置左右回転key(-30.0F)
                glHost.Focus()
                GP.glc.Focus()
            Case Key.Right
                e.Handled = True

                カメラ位置左右回転key(30.0F)
                glHost.Focus()
                GP.glc.Focus()
            Case Key.Up
                e.Handled = True

                カメラ位置上下回転(30.0F)

                glHost.Focus()
                GP.glc.Focus()
            Case Key.Down
                e.Handled = True

                カメラ位置上下回転(-30.0F)
                glHost.Focus()
                GP.glc.Focus()

            ' Keys 1 to 6 run menu item 0 to 5, but only when the menu array exists, the list is
            ' available and the array is long enough. Key 3, for example, needs at least three
            ' items.
            Case Key.D1
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                    ListBox_Custom.MenuArr.length > 0 Then
                    ListBox_Custom.番号による実行(0)
                End If

            Case Key.D2
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                    ListBox_Custom.MenuArr.length > 1 Then
                    ListBox_Custom.番号による実行(1)
                End If

            Case Key.D3
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                    ListBox_Custom.MenuArr.length > 2 Then
                    ListBox_Custom.番号による実行(2)
                End If

            Case Key.D4
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                        ListBox_Custom.MenuArr.length > 3 Then
                    ListBox_Custom.番号による実行(3)
                End If

            Case Key.D5
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                                ListBox_Custom.MenuArr.length > 4 Then
                    ListBox_Custom.番号による実行(4)
                End If

            Case Key.D6
                If ListBox_Custom.MenuArr IsNot Nothing AndAlso
                    ListBox_Custom.IsAvailable AndAlso
                                ListBox_Custom.MenuArr.length > 5 Then
                    ListBox_Custom.番号による実行(5)
                End If

            Case Key.F1
                e.Handled = True
                ' While this flag is set, slider_zoom_ValueChanged returns at once, so a slider
                ' change raised during the checkbox toggle does not move the camera.
                Disable_slider_ValueChanged = True

                CB_Isワイヤーフレーム表示.IsChecked = Not CB_Isワイヤーフレーム表示.IsChecked

                Disable_slider_ValueChanged = False
                glHost.Focus()
                GP.glc.Focus()

                ' Redrawing comes after the focus change, so the new wireframe setting shows at
                ' once.
                GP.drawobj()
            Case Key.F2
                e.Handled = True

                CB_Is点表示.IsChecked = Not CB_Is点表示.IsChecked
                glHost.Focus()
                GP.glc.Focus()

                GP.drawobj()

            Case Key.F3
                ' F3 and F5 leave e.Handled unset, and F5 focuses only glHost.
                Key_F3_KeyDown()

                glHost.Focus()
                GP.glc.Focus()
            Case Key.F4
                e.Handled = True
                Key_F4_KeyDown()
                glHost.Focus()
                GP.glc.Focus()
            Case Key.F5
                Key_F5_KeyDown()
                glHost.Focus()

        End Select
    End Sub

    ''' <summary>
    ''' Offsets po30 by x方向 along the normalized horizontal view vector and by y方向 along the
    ''' normalized vertical view vector. With a horizontal vector (2,0,0), a vertical vector
    ''' (0,0,3), x=1, y=2 and po30 at the origin, the result is (1,0,2).
    ''' </summary>
    Private Function ハンドルポイント移動2(x方向 As Single, y方向 As Single, po30 As Point3DUser) As Point3DUser

        Dim V2 As New Vector3(GP.垂直方向ベクトル.x, GP.垂直方向ベクトル.y, GP.垂直方向ベクトル.z)

        V2.NormalizeFast()
        V2 *= y方向

        Dim V1 As New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)

        V1.NormalizeFast()
        V1 *= x方向

        Return New Point3DUser(po30.x + V1.X + V2.X, po30.y + V1.Y + V2.Y, po30.z + V1.Z + V2.Z)

    End Function

    ''' <summary>
    ''' Either disable flag makes this a no-op, which lets code change the slider value without
    ''' moving the camera.
    ''' </summary>
    Private Sub slider_zoom_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles slider_zoom.ValueChanged
        If Disable_slider_ValueChanged = True Then
            Exit Sub
        End If

        If GP.MainW_Disable_slider_ValueChanged Then
            Exit Sub
        End If

        Dim sv As Single = CType(slider_zoom.Value, Single)

        slider_zoom.ToolTip = slider_zoom.Value.ToString
        ' The scale is exponential in the slider value. With a factor of 1.1 and a slider value of
        ' 2, 表示倍率 is 1.1^-2, about 0.826.
        GP.表示倍率 = GP.const接近倍率変化度 ^ (-sv)

        Dim V = New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
        V.NormalizeFast()
        ' If the camera sits on the view target there is no direction to keep, so the camera is
        ' moved off it and the +X axis is used.
        If V.Length < 0.0001 Then
            GP.カメラ位置 = New Point3DUser(0.001, 0, 0)
            V = New Vector3(1, 0, 0)
        End If
        ' The camera keeps its direction from the target but is placed at ズーム時距離初期値 × 表示倍率 from
        ' it.
        GP.カメラ位置.x = GP.注視点.x + V.X * GP.ズーム時距離初期値 * GP.表示倍率
        GP.カメラ位置.y = GP.注視点.y + V.Y * GP.ズーム時距離初期値 * GP.表示倍率
        GP.カメラ位置.z = GP.注視点.z + V.Z * GP.ズーム時距離初期値 * GP.表示倍率

        GP.視点移動()

        GP.drawobj()

    End Sub

    Private Function getProgTitle() As String

        Return プログラム名 + "  Ver." + version
    End Function


    ''' <summary>
    ''' Reads the whole file, puts back and clears the current cover textures, then passes the bytes
    ''' to undoRedoClass.pop_and_Draw. Afterwards it re-applies each cover entry now in the list and
    ''' rebuilds the polygon connection data.
    ''' </summary>
    Private Sub BT_load_prsk(ByRef FileName As String)
        Dim Byteリスト As New List(Of Byte)

        Dim binaryArr As Byte() = File.ReadAllBytes(FileName)
        ' The previous model's cover textures are put back and dropped first, as the .xml load does.
        カバーテクスチャー全復旧()
        GP.登録テクスチャー_カバー.Clear()
        GP.登録テクスチャー_カバー非表示要素.Clear()
        If binaryArr IsNot Nothing Then
            Byteリスト.AddRange(binaryArr)
        End If

        undoRedoClass.pop_and_Draw(Byteリスト)

        GP.水平垂直Vec更新()
        For Each v1 As Tuple(Of Integer, String, Boolean, Single) In GP.登録テクスチャー_カバー
            テクスチャー貼り付けClass.setupTexture(v1.Item1, v1.Item2, v1.Item3, v1.Item4)
        Next
        GP.多角形塗りつぶし状態表示()
        GP.顔投影TB.im_tex更新()

        ' The combined polygon list and its connection info are rebuilt here, as 表裏反転 does, so
        ' later face operations see the loaded model.
        GP.登録テクスチャー.Sort()
        組み合わせテストClass.多角形情報統合.Clear()
        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.多角形表現list)
        組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.Lips形表現list)
        組み合わせテストClass.面接続情報設定()

        If GP.背景画像TB IsNot Nothing Then
            Dim v1 As Integer = GP.背景テクスチャー番号
            ' Background opacity is skipped for texture number 0 or less. It comes from a cover
            ' entry with the same number unless that entry is hidden; otherwise it comes from the
            ' registered texture.
            If v1 > 0 Then
                Dim v2 As Tuple(Of Integer, String, Boolean, Single) = GP.登録テクスチャー.Find(Function(t2) t2.Item1 = v1)
                Dim v3 As Tuple(Of Integer, String, Boolean, Single) = GP.登録テクスチャー_カバー.Find(Function(t3) t3.Item1 = v1)

                If v3 IsNot Nothing AndAlso Not GP.登録テクスチャー_カバー非表示要素.Contains(v1) Then
                    GP.背景画像TB.sli_不透明度value = v3.Item4
                ElseIf v2 IsNot Nothing Then
                    GP.背景画像TB.sli_不透明度value = v2.Item4
                End If
            End If
        End If

        ' The tool windows refresh their lists only when they exist.
        If GP.多角形解除TB IsNot Nothing Then
            GP.多角形解除TB.多角形解除SetItemSource()
        End If
        If GP.多角形反転管理TB IsNot Nothing Then
            GP.多角形反転管理TB.多角形反転管理SetItemSource()
        End If

    End Sub
    Private Sub BT_ロード(sender As Object, e As RoutedEventArgs)
        ' If there are unsaved edits, answering No cancels the load before any dialog opens.
        If (アプリ保存情報.Isデーター改変 AndAlso
                                System.Windows.Forms.MessageBox.Show("編集中のモデルが保存されずに終了しますが、よろしいですか？",
                                                                 "ロード前確認",
                                                                System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No) Then

            Exit Sub
        End If


        Dim dialog0 As New Microsoft.Win32.OpenFileDialog()
        dialog0.Title = "ぷりスカ３Ｄモデルファイル(Ver.1形式、Ver.2形式)のロード"

        dialog0.Filter = "ぷりスカで読み込み可能なファイル(.psk2,.xml)|*.xml;*.psk2"
        If Not dialog0.ShowDialog() Then
            Exit Sub
        End If
        Dim fname As String = dialog0.FileName
        BT_ロード0(fname)
        dialog0.FileName = fname
    End Sub

    ''' <summary>
    ''' The overwrite-save button is disabled and 要素第一次 is cleared before the extension check, so an
    ''' unknown extension leaves both in that state.
    ''' </summary>
    Private Sub BT_ロード0(ByRef FileName As String)
        BT上書きセーブChgEnable(False)
        多角形表裏反転Class.要素第一次.Clear()
        Dim ext0 As String = Path.GetExtension(FileName).ToLower

        Select Case ext0
            Case ".xml"
                BT_load_Click_xml(FileName)
                GP.Del_TempPict()

            Case ".psk2"
                BT_load_prsk(FileName)
                If GP.背景画像TB IsNot Nothing Then GP.背景画像TB.背景テクスチャー番号表示()
            Case Else
                Exit Sub
        End Select

        ' After any successful load the view target returns to the origin. The commercial flag is
        ' set from the maker string's prefix, and then the maker string is cleared.
        GP.注視点 = New Point3DUser(0, 0, 0)
        アプリ保存情報.Is商品 = False
        If アプリ保存情報.maker.StartsWith("beldelor.com") Then
            アプリ保存情報.Is商品 = True

        End If

        アプリ保存情報.maker = ""
        アプリ保存情報.Isデーター改変 = False
        編集中ファイル名 = FileName

        ' The undo buffer is cleared so undo cannot step back across the load.
        undoRedoClass.clearBuffer()

        GP.ブロック選択された点.Clear()

        簡易セーブ内容.IsEnable = False
        ' Only .xml models get circular handles added, with the default division count.
        If ext0 = ".xml" Then
            円形ハンドル追加(ハンドル分割数初期値)
        End If


        GP.背景画像サイズ調整()
        ' The view after loading is stored as the saved view.
        BT_視点セーブ(Nothing, Nothing)

        GP.drawobj()
        obj初期チェック()

    End Sub

    Private Sub BT_上書きセーブ(sender As Object, e As RoutedEventArgs)
        Dim fname As String = 編集中ファイル名.Trim
        ' A model never saved has no file to overwrite (the menu item stays enabled).
        If fname = "" Then BT_セーブ(sender, e) : Exit Sub
        ' Saving into the roaming system folder is refused; the check compares the directory
        ' string exactly.
        If Path.GetDirectoryName(fname) = GP.roamingフォルダー名 Then
            System.Windows.Forms.MessageBox.Show($"ぷりスカのシステムフォルダーには保存できません。{vbCrLf}{fname}")
            Exit Sub
        End If
        BT_save2_Click0(fname)

    End Sub

    Private Sub BT_セーブ(sender As Object, e As RoutedEventArgs)

        Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()
        saveFileDialog1.OverwritePrompt = True
        saveFileDialog1.Title = "ぷりスカ３Ｄモデルファイルのセーブ 　prsk形式"
        saveFileDialog1.Filter = "PSK2ファイル (*.psk2)|*.psk2"

        ' The dialog result is not checked; a cancelled dialog leaves FileName empty, and the
        ' check below then does nothing.
        saveFileDialog1.ShowDialog()
        Dim fileName As String = saveFileDialog1.FileName
        If fileName <> "" Then
            If Path.GetDirectoryName(fileName) = GP.roamingフォルダー名 Then
                System.Windows.Forms.MessageBox.Show($"ぷりスカのシステムフォルダーには保存できません。")
                Exit Sub
            End If
            BT_save2_Click0(fileName)
        End If
    End Sub

End Class
