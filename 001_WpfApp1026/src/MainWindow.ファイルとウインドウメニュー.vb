' Handles the main window's File, Window, toolbar and Help menus. The binary save gathers every
' texture number used by the polygon lists, the background and the face projection, resolves each
' number to a cover or registered texture entry, and writes undo-state bytes followed by texture
' image bytes. The XML save and the merge entry point work with files, and the new-model routine
' resets the shared GP state, the polygon lists, the textures and the image cache. Window and
' toolbar handlers treat each check box as the shared switch: a menu item or button flips the box,
' tool windows are created on first use with remembered bounds, and the box's state decides
' whether they are shown, usually followed by GP.drawobj to redraw.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Dll_1
Imports OpenTK.Graphics.OpenGL

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "セーブ - BT_save2"

    ''' <summary>
    ''' Acts only when the extension is ".psk2", compared case-insensitively, so any other extension
    ''' returns without writing. fileName is passed ByRef but is never reassigned here.
    ''' </summary>
    Private Sub BT_save2_Click0(ByRef fileName As String)
        Dim isCamera As Boolean = False

        If IO.Path.GetExtension(fileName).ToLower = ".psk2" Then
            ' Only the left Shift key held at save time sets the flag, and it has an effect only
            ' together with GP.裏モード移行FG = 1 further down.
            If Keyboard.IsKeyDown(Key.LeftShift) Then
                isCamera = True
            End If

            ' Holds the texture entries to write, in the ascending number order that usedNumList
            ' gets from the sort below.
            Dim texNumList As New List(Of Tuple(Of Integer, String, Boolean, Single))
            Dim usedNumList As New List(Of Integer)
            Dim tempTeNum As Integer
            For Each ky As 多角形基本Class In 組み合わせテストClass.多角形表現list
                ' Shifted numbers above 199 are left out. For example, テクスチャー番号 198 gives 199 and
                ' is kept, while 199 gives 200 and is skipped.
                tempTeNum = ky.テクスチャー番号 + 1  'texNumListとusedNumListは０ベース。ky.テクスチャー番号は１ベース
                If tempTeNum <= 199 Then
                    If usedNumList.Contains(tempTeNum) = False Then
                        usedNumList.Add(tempTeNum)
                    End If
                End If
            Next
            ' The lips-shaped polygons follow the same +1 shift, 199 cap and duplicate check as
            ' the list above.
            For Each ky As 多角形基本Class In 組み合わせテストClass.Lips形表現list
                tempTeNum = ky.テクスチャー番号 + 1  'texNumListとusedNumListは０ベース。ky.テクスチャー番号は１ベース
                If tempTeNum <= 199 Then
                    If usedNumList.Contains(tempTeNum) = False Then
                        usedNumList.Add(tempTeNum)
                    End If
                End If
            Next
            ' Excluded polygons still count, so a texture used only by a hidden polygon is still
            ' written to the file.
            For Each ky As 多角形基本Class In 組み合わせテストClass.多角形表現list_被除外
                tempTeNum = ky.テクスチャー番号 + 1  'texNumListとusedNumListは０ベース。ky.テクスチャー番号は１ベース
                If tempTeNum <= 199 Then
                    If usedNumList.Contains(tempTeNum) = False Then
                        usedNumList.Add(tempTeNum)
                    End If
                End If
            Next
            ' The same rule applies to the excluded lips-shaped list, which completes the four
            ' polygon sources.
            For Each ky As 多角形基本Class In 組み合わせテストClass.Lips形表現list_被除外
                tempTeNum = ky.テクスチャー番号 + 1  'texNumListとusedNumListは０ベース。ky.テクスチャー番号は１ベース
                If tempTeNum <= 199 Then
                    If usedNumList.Contains(tempTeNum) = False Then
                        usedNumList.Add(tempTeNum)
                    End If
                End If
            Next
            '背景画像要素と顔画像要素を追加
            If GP.背景テクスチャー番号 > 0 Then
                ' The background number is added as stored, without the +1 shift or the 199 cap,
                ' and only when it is above 0.
                tempTeNum = GP.背景テクスチャー番号
                If usedNumList.Contains(tempTeNum) = False Then
                    usedNumList.Add(tempTeNum)
                End If
            End If
            ' The face-image number is always added, with no range check; the Contains test only
            ' prevents a duplicate.
            tempTeNum = GP.顔投影TB.顔画像texNum
            If usedNumList.Contains(tempTeNum) = False Then
                usedNumList.Add(tempTeNum)
            End If
            ' Sorting makes the texture order in the file depend on the numbers alone, not on
            ' which list referenced them first.
            usedNumList.Sort()

            Dim tempFind As Tuple(Of Integer, String, Boolean, Single)
            For Each numKey As Integer In usedNumList
                ' The cover list is searched first, so a cover entry takes precedence over the
                ' registered texture with the same number.
                tempFind = GP.登録テクスチャー_カバー.Find(Function(dk As Tuple(Of Integer, String, Boolean, Single)) (dk.Item1 = numKey))
                ' A number that has a cover entry and is in the hidden-cover set is skipped
                ' entirely, with no fallback to the registered list. For example, number 5 with a
                ' hidden cover is not written, number 5 with a visible cover writes the cover
                ' entry, and number 5 without a cover writes the registered entry if there is one.
                If tempFind Is Nothing OrElse GP.登録テクスチャー_カバー非表示要素.Contains(numKey) = False Then  'カバー非表示でなければ
                    If tempFind IsNot Nothing Then
                        texNumList.Add(tempFind)
                    Else
                        tempFind = GP.登録テクスチャー.Find(Function(dk As Tuple(Of Integer, String, Boolean, Single)) (dk.Item1 = numKey))
                        If tempFind IsNot Nothing Then
                            texNumList.Add(tempFind)
                        End If
                    End If
                End If
            Next

            ' And evaluates both sides; when both hold, the maker field of アプリ保存情報 is overwritten
            ' before the state is serialized and a message box reports the new value.
            If isCamera And GP.裏モード移行FG = 1 Then
                アプリ保存情報.maker = "beldelor.com"
                System.Windows.Forms.MessageBox.Show("maker = beldelor.com")
            End If

            Dim binAllList As New List(Of Byte)
            ' The state bytes come first and the texture image bytes follow, collected into one
            ' list so the file is written in a single call.
            binAllList.AddRange(undoRedoClass.状態保存toByte({10, 0, 1, 2, 3, 4, 5, 6}))
            'ユーザー登録テクスチャーリスト
            binAllList.AddRange(undoRedoClass.テクスチャー画像toBinary(texNumList))
            ' If the write fails, the message and Exit Sub skip the buffer clear and the file-name
            ' update, so the undo history and the current file name stay as they were.
            Try
                IO.File.WriteAllBytes(fileName, binAllList.ToArray)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("書き込みできませんでした。処理を中止します。")
                Exit Sub
            End Try
            ' These run only after a successful write, which makes fileName the file being edited.
            undoRedoClass.clearBuffer()
            Me.編集中ファイル名 = fileName
        End If
    End Sub

#End Region

#Region "メニュー - ファイル BT_セーブ1, BT_ロード1, BT_マージ2、BT_セーブ2"

    ''' <summary>
    ''' The result of ShowDialog is ignored; a cancelled dialog leaves FileName empty, and the empty
    ''' check below turns that into doing nothing.
    ''' </summary>
    Private Sub BT_セーブ1(sender As Object, e As RoutedEventArgs)

        Dim dia1 As New Microsoft.Win32.SaveFileDialog
        dia1.OverwritePrompt = True
        dia1.Title = "ぷりスカ３Ｄモデルファイルのセーブ  (Ver.1 xml形式)"
        dia1.Filter = "XMLファイル (*.xml)|*.xml|全てのファイル (*.*)|*.*"
        dia1.ShowDialog()
        Dim fileName = dia1.FileName

        Dim save10 As New ぷりスカ保存用10

        '型が異なる単純代入がない為にロード・セーブのコードが複雑化。
        Dim xmlSerial As System.Xml.Serialization.XmlSerializer
        If fileName <> "" Then
            ' This is an exact string comparison of the chosen file's directory with the roaming
            ' folder, so saving directly into that folder is refused.
            If IO.Path.GetDirectoryName(fileName) = GP.roamingフォルダー名 Then
                System.Windows.Forms.MessageBox.Show("ぷりスカのシステムフォルダーには保存できません。")
                Exit Sub
            End If

            save10.name = ""  '不使用
            ' content stores the current date and time at the moment of saving.
            save10.content = Now
            save10.view保存情報 = アプリ保存情報.セーブ用文字列化v1()
            ' Lines, handle points and excluded-polygon hashes are copied into the serializable
            ' wrapper types in their current list order.
            For Each tempL2D As 線2D_class In GP.線2D_arr
                save10.線2D.Add(New ぷりスカ保存用10.L2D(tempL2D))
            Next
            For Each po3D As ハンドルポイントclass In GP.ハンドルポイント
                save10.po3D.Add(New ぷりスカ保存用10.HP(po3D))
            Next
            For Each hs As String In GP.除外多角形hash
                save10.除外多角形.Add(hs)
            Next
            xmlSerial = New System.Xml.Serialization.XmlSerializer(GetType(ぷりスカ保存用10))
            ' Passing False overwrites any existing file, and UTF8Encoding(False) writes UTF-8
            ' without a byte order mark.
            Using sw As New IO.StreamWriter(fileName, False, New System.Text.UTF8Encoding(False))
                xmlSerial.Serialize(sw, save10)
            End Using

            ' Unlike the binary save, this path also disables the overwrite-save button after
            ' resetting the undo buffer and the file name.
            undoRedoClass.clearBuffer()
            Me.編集中ファイル名 = fileName
            BT上書きセーブChgEnable(False)
        End If

    End Sub
#End Region
#Region "リソース"
    ''' <summary>
    ''' Reads every compiled resource container ending in ".g.resources" and keeps keys under
    ''' "resources/" with that prefix removed and URL-decoded; for example "resources/a%20b.png"
    ''' becomes "a b.png". The names are returned sorted.
    ''' </summary>
    Private Function リソース要素列挙() As List(Of String)
        Dim resNameList As New List(Of String)
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        For Each name As String In assembly.GetManifestResourceNames()
            If name.EndsWith(".g.resources") Then
                Dim stream As IO.Stream = assembly.GetManifestResourceStream(name)
                Dim resourceReader As New System.Resources.ResourceReader(stream)
                For Each node As DictionaryEntry In resourceReader.OfType(Of DictionaryEntry)()
                    Dim key As String = node.Key.ToString()
                    If key.StartsWith("resources/") Then
                        key = key.Substring("resources/".Length)
                        resNameList.Add(System.Web.HttpUtility.UrlDecode(key))
                    End If
                Next
                ' The reader is closed for each matching container before the next resource name
                ' is examined.
                resourceReader.Close()
            End If
        Next
        resNameList.Sort()
        Return resNameList
    End Function
    ''' <summary>
    ''' Drops the first three characters, so "abcd" gives "d" while "abc" or any shorter string
    ''' gives "". With no declared return type, the function returns Object.
    ''' </summary>
    Private Function ボタン名ヘッダー除去(s As String)
        If s.Length > 3 Then
            s = s.Substring(3)
        Else
            Return ""
        End If
        Return s
    End Function
#End Region

#Region "メニュー - ウインドウ BT_クリップボードコピー, BT_座標軸表示、BT_線表示、BT_点表示、BT_線ロック、BT_点ロック、BT_ワイヤーフレーム表示、BT_y軸で回転、BT_ハイライト、BT_裏面表示、BT_平行投影、BT_モデル横、BT_モデル上、BT_平行投影に設定、BT_透視投影に設定、Menu_メッシュ表示_Click、Menu_マーク線のみHP表示_Click"
    ''' <summary>
    ''' Copies what is currently on screen as a bitmap to the clipboard, using the viewport width
    ''' and height stored in entries 2 and 3 of GP.Mat4_Viewport.
    ''' </summary>
    Private Sub BT_クリップボードコピー(sender As Object, e As RoutedEventArgs)
        ' 表示サイズを取得
        Dim width As Integer = GP.Mat4_Viewport(2)
        Dim height As Integer = GP.Mat4_Viewport(3)

        ' OpenGLコントロールの描画内容を取得
        Dim bitmap As New System.Drawing.Bitmap(width, height)
        ' The buffer holds 3 bytes per pixel; for example, 101 by 2 pixels needs 606 bytes.
        Dim bits(width * 3 * height - 1) As Byte
        '---v.1.0.2.2---
        'GLControl_Mainとは異なる方法、手段で取得している。
        GL.ReadBuffer(ReadBufferMode.Front)
        ' An alignment of 1 stops OpenGL from padding each row to 4 bytes; without it, a 101-pixel
        ' row (303 bytes) would take 304 bytes and shift every following row.
        GL.PixelStore(PixelStoreParameter.PackAlignment, 1)
        GL.ReadPixels(Of Byte)(0, 0, width, height, PixelFormat.Rgb, PixelType.UnsignedByte, bits)
        'その他のデーターは、defaultまま
        ' BitmapオブジェクトにOpenGLコントロールの描画内容を書き込み
        Dim tempColor As System.Drawing.Color
        Dim k = 0
        For y As Integer = 0 To height - 1
            For x As Integer = 0 To width - 1
                ' The bytes are read as red, green, blue in order, and alpha is fixed at 255,
                ' which makes the bitmap fully opaque.
                tempColor = System.Drawing.Color.FromArgb(255, bits(k + 0), bits(k + 1), bits(k + 2))
                ' OpenGL returns the bottom row first, so y is mirrored to put the first row read
                ' at the bottom of the bitmap.
                bitmap.SetPixel(x, height - 1 - y, tempColor)
                k += 3
            Next
        Next
        ' 画像をクリップボードにコピー
        Clipboard.SetDataObject(bitmap, True)
        ' Restores the back buffer as the read source after the front-buffer copy.
        GL.ReadBuffer(ReadBufferMode.Back)
    End Sub

    ''' <summary>
    ''' Each toggle below flips its check box and redraws; the grab-line, grab-point and Y-axis
    ''' rotation toggles only flip the box and do not call GP.drawobj.
    ''' </summary>
    Private Sub BT_座標軸表示(sender As Object, e As RoutedEventArgs)
        CB_Is軸描画.IsChecked = Not CB_Is軸描画.IsChecked
        GP.drawobj()
    End Sub

    Private Sub BT_線表示(sender As Object, e As RoutedEventArgs)
        CB_Is線表示.IsChecked = Not CB_Is線表示.IsChecked
        GP.drawobj()
    End Sub
    Private Sub BT_点表示(sender As Object, e As RoutedEventArgs)
        CB_Is点表示.IsChecked = Not CB_Is点表示.IsChecked
        GP.drawobj()
    End Sub
    Private Sub BT_線ロック(sender As Object, e As RoutedEventArgs)
        CB_Is線をつかむ.IsChecked = Not CB_Is線をつかむ.IsChecked
    End Sub

    Private Sub BT_点ロック(sender As Object, e As RoutedEventArgs)
        CB_Is点をつかむ.IsChecked = Not CB_Is点をつかむ.IsChecked
    End Sub

    Private Sub BT_ワイヤーフレーム表示(sender As Object, e As RoutedEventArgs)
        CB_Isワイヤーフレーム表示.IsChecked = Not CB_Isワイヤーフレーム表示.IsChecked
        GP.drawobj()
    End Sub

    Private Sub BT_y軸で回転(sender As Object, e As RoutedEventArgs)
        CB_IsY軸回転.IsChecked = Not CB_IsY軸回転.IsChecked
    End Sub

    Private Sub BT_ハイライト(sender As Object, e As RoutedEventArgs)
        CB_IsHighlightOn.IsChecked = Not CB_IsHighlightOn.IsChecked
        GP.drawobj()
    End Sub

    Private Sub BT_裏面表示(sender As Object, e As RoutedEventArgs)
        CB_Is裏面表示.IsChecked = Not CB_Is裏面表示.IsChecked
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' Only a ButtonUser1 sender flips the box; any other sender leaves the box as it is and only
    ''' triggers the redraw.
    ''' </summary>
    Private Sub BT_平行投影(sender As Object, e As RoutedEventArgs)
        If TypeOf sender Is ButtonUser1 Then
            CB_IsOrtho.IsChecked = Not CB_IsOrtho.IsChecked
        End If
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' Unlike the toggle, these two handlers set the projection mode explicitly and then redraw.
    ''' </summary>
    Private Sub BT_平行投影に設定(sender As Object, e As RoutedEventArgs)
        CB_IsOrtho.IsChecked = True
        GP.drawobj()
    End Sub

    Private Sub BT_透視投影に設定(sender As Object, e As RoutedEventArgs)
        CB_IsOrtho.IsChecked = False
        GP.drawobj()
    End Sub

    Private Sub Menu_メッシュ表示_Click(sender As Object, e As RoutedEventArgs)
        CB_Isメッシュ描画.IsChecked = Not CB_Isメッシュ描画.IsChecked
        GP.drawobj()
    End Sub

    Private Sub Menu_マーク線のみHP表示_Click(sender As Object, e As RoutedEventArgs)
        CB_Isマーク線のみ点表示.IsChecked = Not CB_Isマーク線のみ点表示.IsChecked
        GP.drawobj()
    End Sub

#End Region

#Region "メニュー - BT_終了, BT_戻す, BT_進む, 新規ボタン, 別ウインドゥ新規(), BT_マージ, BT_マージ2"


    Private Sub BT_終了()
        Me.Close()
    End Sub

    Private Sub BT_マージ(sender As Object, e As RoutedEventArgs)
        ' Holding either Shift key chooses mode 1, which opens the merge dialog in the primitives
        ' folder under the roaming folder.
        Dim mode As Integer = 0
        If (Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.RightShift)) Then
            mode = 1
        End If

        BT_マージ2(mode)
    End Sub

    Private Sub BT_マージ2(mode As Integer)
        Dim openDialog As New Microsoft.Win32.OpenFileDialog
        openDialog.Title = "ぷりスカ３Ｄモデルファイル(Ver.1形式)の結合"
        openDialog.Filter = "XMLファイル (*.xml)|*.xml"
        If mode > 0 Then
            openDialog.InitialDirectory = GP.roamingフォルダー名 + "\プリミティブ\"
        End If

        ' A cancelled dialog returns False, so the method exits without merging anything.
        If Not openDialog.ShowDialog() Then
            Exit Sub
        End If
        ' Only a file with an ".xml" extension is passed on to BT_load_Click_merge.
        If IO.Path.GetExtension(openDialog.FileName).ToLower = ".xml" Then
            BT_load_Click_merge(openDialog.FileName)
        End If
        openDialog = Nothing
    End Sub

    Private Sub BT_新規(sender As Object, e As RoutedEventArgs)
        ' Confirmation is asked only when the data-changed flag is set; answering No keeps the
        ' current model.
        If アプリ保存情報.Isデーター改変 Then
            If System.Windows.Forms.MessageBox.Show("編集中のモデルが保存されずに終了しますが、よろしいですか？", "確認", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        BT_新規a()
    End Sub

    ''' <summary>
    ''' Clears the handle points and then adds a single point at the origin, so a new model always
    ''' starts with that one point.
    ''' </summary>
    Private Sub BT_新規a()
        GP.ハンドルポイント_clear()
        Dim 原点HP As New ハンドルポイントclass(New Point3DUser(0, 0, 0), 0)
        GP.ハンドルポイント_add(原点HP)

        GP.追加線起点HP = 0
        GP.線2D_arr.Clear()
        GP.除外多角形hash.Clear()
        GP.最後にクリックされた点 = -1
        GP.ブロック選択された点.Clear()

        GP.pan = New Point(0, 0)
        GP.カメラ位置 = New Point3DUser(100, 0, 0)
        GP.注視点 = New Point3DUser(0, 0, 0)
        GP.光源位置 = New Point3DUser(200, 60, 0)
        GP.表示倍率 = 1.0
        ' Zoom scales this base distance, as after a load, so it is the new camera's distance.
        GP.ズーム時距離初期値 = GP.カメラ距離()
        ' The base distance must be set first, because the zoom is applied against it here.
        GP.表示倍率反映()
        ' The flag suppresses the slider's ValueChanged handling while the default field of view
        ' is set in code.
        Me.Disable_slider_ValueChanged = True
        sli_fovy.Value = 1.245F
        Me.Disable_slider_ValueChanged = False
        組み合わせテストClass.多角形表現list.Clear()
        組み合わせテストClass.Lips形表現list.Clear()
        組み合わせテストClass.多角形表現list_被除外.Clear()
        組み合わせテストClass.Lips形表現list_被除外.Clear()
        カバーテクスチャー全復旧()
        GP.登録テクスチャー_カバー.Clear()
        GP.登録テクスチャー_カバー非表示要素.Clear()

        GP.背景テクスチャー番号 = 0  'GL.delete()ではテクスチャーネームは使用不能になるが削除はされない
        GP.選択中テクスチャー = 1
        If GP.顔投影TB IsNot Nothing Then
            GP.顔投影TB.Reset_CB()
            GP.顔投影TB.顔画像texNum = 1  'GL.delete()ではテクスチャーネームは使用不能になるが削除はされない
            GP.顔投影TB.対象背景texNum = 1
        End If
        If GP.背景画像TB IsNot Nothing Then GP.背景画像TB.背景テクスチャー番号表示()
        GP.顔投影TB.im_tex更新()
        GP.多角形塗りつぶし状態表示()
        参照無しキャッシュ削除()
        If GP.多角形解除TB IsNot Nothing Then
            GP.多角形解除TB.DGSource.Clear()
            GP.多角形解除TB.多角形解除SetItemSource()
        End If

        多角形表裏反転Class.表裏反転多角形list.Clear()
        多角形表裏反転Class.表裏反転多角形list2.Clear()
        多角形表裏反転Class.要素第一次.Clear()

        Me.編集中ファイル名 = ""
        BT上書きセーブChgEnable(False)

        組み合わせテストClass.三角形四角形抽出(0)

        '円形ハンドルポイントを更新。円形ハンドルポイント表示Trueの場合も画面描画は次段の再描画時にて実行
        円形ハンドルポイント管理.円形ハンドル追加(円形ハンドルポイント管理.ハンドル分割数初期値)

        アプリ保存情報.Is商品 = False
        アプリ保存情報.maker = "" : アプリ保存情報.name = "" : アプリ保存情報.comment = "" : アプリ保存情報.Isデーター改変 = False
        ' Clearing the undo buffer after the reset means the empty model cannot be undone back to
        ' the previous one.
        undoRedoClass.clearBuffer()

        簡易セーブ内容.IsEnable = False
        CB_Isワイヤーフレーム表示.IsChecked = False
        真上クリックモード = 0 : 真横クリックモード = 0
        GP.直線描画用端点座標.Clear()
        ' Finishes by calling the side-view handler with Nothing for both the sender and the event
        ' arguments.
        BT_モデル横(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes the GL texture of every cover entry first, then rebuilds, from its registered entry,
    ''' each number that has one. A cover number without a matching registered entry is only
    ''' deleted.
    ''' </summary>
    Public Sub カバーテクスチャー全復旧()
        Dim originTEarg As Tuple(Of Integer, String, Boolean, Single)
        For Each ct In GP.登録テクスチャー_カバー
            GL.DeleteTexture(テクスチャー貼り付けClass.texturesArr(ct.Item1 - 1) + 1)
        Next
        For Each ct In GP.登録テクスチャー_カバー
            originTEarg = GP.登録テクスチャー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) (c.Item1 = ct.Item1))
            If originTEarg IsNot Nothing Then
                テクスチャー貼り付けClass.setupTexture(originTEarg.Item1, originTEarg.Item2, originTEarg.Item3, originTEarg.Item4)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the indexes of cached images whose file name (Item1) matches no registered or cover
    ''' texture file (Item2), then removes them from the highest index down so the remaining indexes
    ''' stay valid. For example, with indexes 1 and 3 marked in a cache of 5 images, 3 is removed
    ''' before 1.
    ''' </summary>
    Public Sub 参照無しキャッシュ削除()
        Dim index As Integer
        Dim 参照無しList As New List(Of Integer)
        Dim 記録テクスチャerg As New List(Of Tuple(Of Integer, String, Boolean, Single))
        記録テクスチャerg.AddRange(GP.登録テクスチャー)
        記録テクスチャerg.AddRange(GP.登録テクスチャー_カバー)

        index = 0
        For Each キャッシュイメージ As Tuple(Of String, BitmapImage) In GP.テクスチャー画像キャッシュ
            ' A cached image is kept if any registered or cover texture has its file (Item2).
            If 記録テクスチャerg.Find(Function(itm As Tuple(Of Integer, String, Boolean, Single)) (itm.Item2 = キャッシュイメージ.Item1)) Is Nothing Then
                If 参照無しList.Contains(index) = False Then
                    参照無しList.Add(index)
                End If
            End If
            index += 1
        Next
        参照無しList.Sort()
        If 参照無しList.Count > 0 Then
            Dim d As Integer = 参照無しList.Count - 1
            While d >= 0
                GP.テクスチャー画像キャッシュ.RemoveAt(参照無しList(d))
                d -= 1
            End While
        End If

        'temptex削除
        index = 0
        Try
            ' Deletes every file in the temp texture folder that is not locked; any exception,
            ' such as a missing folder, ends the loop silently, and index counts the files
            ' deleted.
            For Each filename As String In IO.Directory.GetFiles(GP.roamingフォルダー名 & GP.temptexフォルダー名)
                If GP.IsFileLocked(filename) = False Then
                    IO.File.Delete(filename)
                    index += 1
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The tool window is created on first use with the remembered position and size, and its
    ''' content is refreshed before the check box decides whether it is shown or hidden.
    ''' </summary>
    Private Sub BT_円形ハンドルtb(sender As Object, e As RoutedEventArgs) Handles CB_Is表示円形HP.Click
        If TypeOf sender Is ButtonUser1 Then
            CB_Is表示円形HP.IsChecked = Not CB_Is表示円形HP.IsChecked
        End If
        If GP.円形HPTB Is Nothing Then
            GP.円形HPTB = New 円形HPToolBox
            GP.円形HPTB.Owner = GP.MainWindow
            GP.円形HPTB.Top = 設定０.円形HPTBサイズ記憶.top
            GP.円形HPTB.Left = 設定０.円形HPTBサイズ記憶.left
            GP.円形HPTB.Width = 設定０.円形HPTBサイズ記憶.width
            GP.円形HPTB.Height = 設定０.円形HPTBサイズ記憶.height
        End If
        円形ハンドルポイント管理.最大値最小値格納()
        円形ハンドルポイント管理.円形HPTB表示更新()
        If CB_Is表示円形HP.IsChecked Then
            GP.円形HPTB.SetVisible()
        Else
            GP.円形HPTB.Hidden()
        End If
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' The menu flips the box itself; the shared handler flips it again only when the sender is a
    ''' ButtonUser1.
    ''' </summary>
    Private Sub Menu_円形HPTB_Click(sender As Object, e As RoutedEventArgs)
        CB_Is表示円形HP.IsChecked = Not CB_Is表示円形HP.IsChecked
        BT_円形ハンドルtb(sender, e)
    End Sub

    Private Sub BT_背景画像tb(sender As Object, e As RoutedEventArgs) Handles CB_Is表示背景画像.Click
        If TypeOf sender Is ButtonUser1 Then
            CB_Is表示背景画像.IsChecked = Not CB_Is表示背景画像.IsChecked
        End If
        ' This handler assumes GP.背景画像TB already exists and sets its owner on every call.
        GP.背景画像TB.Owner = GP.MainWindow
        If CB_Is表示背景画像.IsChecked Then
            GP.背景画像TB.SetVisible()
        Else
            GP.背景画像TB.Hidden()
        End If
    End Sub

    Private Sub Menu_背景画像TB_Click(sender As Object, e As RoutedEventArgs)
        CB_Is表示背景画像.IsChecked = Not CB_Is表示背景画像.IsChecked
        BT_背景画像tb(sender, e)
    End Sub

    Private Sub Menu_テクスチャー編集TB_Click(sender As Object, e As RoutedEventArgs)
        GP.テクスチャー編集TB.SetVisible()
    End Sub

#End Region

#Region "ツールバー"
    Private Sub BT_除外多角形tb(sender As Object, e As RoutedEventArgs) Handles CB_Is表示除外多角形.Click
        If TypeOf sender Is ButtonUser1 Then
            CB_Is表示除外多角形.IsChecked = Not CB_Is表示除外多角形.IsChecked
        End If
        If GP.多角形解除TB Is Nothing Then
            GP.多角形解除TB = New 多角形解除ToolBox
            GP.多角形解除TB.Owner = GP.MainWindow
            GP.多角形解除TB.Top = 設定０.多角形解除TBサイズ記憶.top
            GP.多角形解除TB.Left = 設定０.多角形解除TBサイズ記憶.left
            GP.多角形解除TB.Width = 設定０.多角形解除TBサイズ記憶.width
            GP.多角形解除TB.Height = 設定０.多角形解除TBサイズ記憶.height
        End If
        If CB_Is表示除外多角形.IsChecked Then
            GP.多角形解除TB.SetVisible()
        Else
            GP.多角形解除TB.Hidden()
        End If
    End Sub

    ''' <summary>
    ''' The menu flips the box, and the shared handler creates the window if needed and applies
    ''' visibility.
    ''' </summary>
    Private Sub Menu_多角形解除TB_Click(sender As Object, e As RoutedEventArgs)
        CB_Is表示除外多角形.IsChecked = Not CB_Is表示除外多角形.IsChecked
        BT_除外多角形tb(sender, e)
    End Sub

    ''' <summary>
    ''' メニュー、ボタン、チェックボックスから。初回に作成し、CB_Is表示ブロック変形 に従って表示・非表示する。
    ''' </summary>
    Private Sub Menu_ブロック変形TB_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック変形TB.Click, CB_Is表示ブロック変形.Click
        ' Any sender other than the check box flips it, because the check box has already changed
        ' its own state by the time this runs.
        If sender IsNot CB_Is表示ブロック変形 Then CB_Is表示ブロック変形.IsChecked = Not CB_Is表示ブロック変形.IsChecked
        If GP.ブロック変形TB Is Nothing Then
            GP.ブロック変形TB = New ブロック変形ToolBox
            GP.ブロック変形TB.Owner = GP.MainWindow
            GP.ブロック変形TB.Top = 設定０.ブロック変形TBサイズ記憶.top
            GP.ブロック変形TB.Left = 設定０.ブロック変形TBサイズ記憶.left
            GP.ブロック変形TB.Width = 設定０.ブロック変形TBサイズ記憶.width
            GP.ブロック変形TB.Height = 設定０.ブロック変形TBサイズ記憶.height
        End If
        If CB_Is表示ブロック変形.IsChecked Then
            GP.ブロック変形TB.SetVisible()
        Else
            GP.ブロック変形TB.Hidden()
        End If
    End Sub

    ''' <summary>
    ''' Only flips the check box; no window is created or shown here.
    ''' </summary>
    Private Sub BT_ブロック編集TB_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック編集TB.Click
        CB_Is表示ブロック編集.IsChecked = Not CB_Is表示ブロック編集.IsChecked
    End Sub

    ''' <summary>
    ''' ヘルプメニューから表示する。チェックボックスからは表示・非表示(閉じるボタンで隠れる)。
    ''' </summary>
    Private Sub BT_ShortCutkeys(sender As Object, e As RoutedEventArgs) Handles CB_Is表示ショートカットキー.Click
        ' A sender other than the check box always sets the box to True instead of toggling it, so
        ' the Help menu can only show the window.
        If sender IsNot CB_Is表示ショートカットキー Then CB_Is表示ショートカットキー.IsChecked = True
        If GP.ショートカットキー表示TB Is Nothing Then
            GP.ショートカットキー表示TB = New ショートカットキー表示ToolBox
            GP.ショートカットキー表示TB.Owner = GP.MainWindow
            GP.ショートカットキー表示TB.Top = 設定０.ショートカットキー表示TBサイズ記憶.top
            GP.ショートカットキー表示TB.Left = 設定０.ショートカットキー表示TBサイズ記憶.left
            GP.ショートカットキー表示TB.Width = 設定０.ショートカットキー表示TBサイズ記憶.width
            GP.ショートカットキー表示TB.Height = 設定０.ショートカットキー表示TBサイズ記憶.height
        End If
        If CB_Is表示ショートカットキー.IsChecked Then
            GP.ショートカットキー表示TB.SetVisible()
        Else
            GP.ショートカットキー表示TB.Hidden()
        End If
    End Sub

    ''' <summary>
    ''' プログラム名とバージョン
    ''' </summary>
    Private Sub BT_HelpMenu1(sender As Object, e As RoutedEventArgs)
        ' The program name is used both as the title and as the first line of the message, with
        ' the version on the second line.
        MessageBox.Show(String.Format("{0}{1}バージョン：{2}", プログラム名, vbCrLf, version), プログラム名)
    End Sub

    ''' <summary>
    ''' 起動時のログ(プログラム名、バージョン、OpenGLの情報)
    ''' </summary>
    Private Sub BT_HelpMenu2(sender As Object, e As RoutedEventArgs)
        ' The startup log lines are joined with CRLF and shown together in one message box.
        MessageBox.Show(String.Join(vbCrLf, GP.ログファイル), プログラム名)
    End Sub

    ''' <summary>
    ''' メーカーのホームページ
    ''' </summary>
    Private Sub BT_OpenHP(sender As Object, e As RoutedEventArgs)
        ' The maker's web page is opened by passing its address to Process.Start.
        Process.Start("https://beldelor.com/")
    End Sub

#End Region

End Class
