Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports OpenTK.Graphics.OpenGL

Public Class テクスチャー選択ToolBox
    ''' <summary>
    ''' Fixed at construction. 0 selects a texture, 1 picks a background and 2 edits the list, and
    ''' disp_選択中画像 reads it to decide which tile is marked.
    ''' </summary>
    Private Property 動作モード As Integer
    Public Property menuListBox As New ContextMenu
    ''' <summary>
    ''' Id of the texture shown as selected in mode 0. 0 means none.
    ''' </summary>
    Public Property 選択された番号 As Integer = 0

    Public Sub New(ByVal mode As Integer)
        '動作モード=1選択した画像を背景にする
        '動作モード=0テクスチャーを選択する
        '動作モード=2リストの削除・追加を行う

        動作モード = mode
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        GP.ToolBox移動制限(Me)
    End Sub

    Private Sub テクスチャー選択_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Double-clicking anywhere on the window opens the image file of the tile under the
        ' pointer.
        AddHandler Me.MouseDoubleClick, AddressOf me_MouseDoubleClick

        '画像追加のコンテキストメニュー表示
        Dim itemAdd As MenuItem = New MenuItem()
        ' Cancel gets no Click handler, so choosing it only dismisses the menu.
        Dim itemCancel As MenuItem = New MenuItem()
        itemAdd.Header = "テクスチャー追加"
        itemCancel.Header = "キャンセル"

        ' ContextMenu に MenuItem を追加
        menuListBox.Items.Add(itemAdd)
        ' Add must stay as item 0 because WP外_MouseEnter enables or disables menuListBox.Items(0)
        ' as the add entry.
        menuListBox.Items.Add(itemCancel)
        AddHandler itemAdd.Click, AddressOf 画像追加

        grid1.ContextMenu = menuListBox
        ' Builds the tiles once the menu exists, so the count label and the add entry state are
        ' set on first display.
        disp_選択中画像()
    End Sub

    Public Function get_pvsizeValue() As Integer
        Return CInt(Me.sl_pvSize.Value)
    End Function
    Public Sub 表示サイズスライダー設定(v As Integer)
        ' Clamps to the slider's Minimum and Maximum, so a stored size outside the range is still
        ' accepted.
        If v < Me.sl_pvSize.Minimum Then v = CInt(Me.sl_pvSize.Minimum)
        If v > Me.sl_pvSize.Maximum Then v = CInt(Me.sl_pvSize.Maximum)
        Me.sl_pvSize.Value = v
    End Sub
    '---------------------------------------------------------
    ' 画像追加が選択されたとき
    '---------------------------------------------------------
    Private Sub 画像追加(sender As Object, e As RoutedEventArgs)
        ' Usable ids run from 1 to OpenGL_最大テクスチャー数 - 1, so adding stops once that many tiles are
        ' shown.
        If Me.WP外.Children.Count > GP.OpenGL_最大テクスチャー数 - 1 Then
            Exit Sub
        End If

        Dim fileDialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
        fileDialog.Title = "テクスチャー画像ファイルの選択"
        fileDialog.Filter = "画像ファイル(*.jpg;*.jpeg;*.png;*.bmp)|*.jpg;*.jpeg;*.png;*.bmp|全てのファイル (*.*)|*.*"

        If fileDialog.ShowDialog() <> True Then
            Exit Sub
        End If
        ' Takes the lowest free id. With ids 1, 2 and 4 registered, 追加番号 becomes 3. It stays 0
        ' when every id is taken, and then nothing is added.
        Dim 追加番号 As Integer = 0
        For i = 1 To GP.OpenGL_最大テクスチャー数 - 1
            If GP.登録テクスチャー.Exists(Function(c) c.Item1 = i) = False Then
                追加番号 = i
                Exit For
            End If
        Next
        If 追加番号 = 0 Then Exit Sub

        ' The new entry is transparent and fully opaque (1.0) by default.
        GP.登録テクスチャー.Add(Tuple.Create(追加番号, fileDialog.FileName, True, 1.0F)) '番号,パス,透過,透明度
        GP.登録テクスチャー.Sort()
        ' The very first texture becomes the selection, so mode 0 never starts with no tile
        ' marked.
        If GP.登録テクスチャー.Count = 1 Then 選択された番号 = 1

        テクスチャー貼り付けClass.setupTexture(追加番号, fileDialog.FileName, True, 1.0F)
        '--------------------
        disp_選択中画像()
    End Sub

    '---------------------------------------------------------
    ' 画像削除
    '---------------------------------------------------------
    Public Sub 画像削除(ByVal id As Integer)
        ' Nothing is done on an empty list, so the selection is left as it is.
        If GP.登録テクスチャー.Count < 1 Then Exit Sub

        ' When the selected tile is deleted, the selection moves to the last lower id in comp1
        ' order. With no lower id it moves to the first higher id in list order, and with neither
        ' it falls back to 0.
        If Me.選択された番号 = id Then
            Dim list0 As List(Of Tuple(Of Integer, String, Boolean, Single))
            Dim list1 As List(Of Tuple(Of Integer, String, Boolean, Single))
            list0 = GP.登録テクスチャー.FindAll(Function(c) c.Item1 < id)
            If list0.Count < 1 Then
                list1 = GP.登録テクスチャー.FindAll(Function(c) c.Item1 > id)
                If list1.Count < 1 Then
                    Me.選択された番号 = 0
                Else
                    Me.選択された番号 = list1.First.Item1
                End If
            Else
                list0.Sort(テクスチャー貼り付けClass.comp1)
                Me.選択された番号 = list0.Last.Item1
            End If
        End If

        Dim item As Tuple(Of Integer, String, Boolean, Single)
        item = GP.登録テクスチャー.Find(Function(c) c.Item1 = id)
        If item Is Nothing = False Then
            GP.登録テクスチャー.Remove(item)
            Dim cache As Tuple(Of String, System.Windows.Media.Imaging.BitmapImage)
            ' The image cache is keyed by file path, so the cached bitmap for the removed entry's
            ' path is dropped too.
            cache = GP.テクスチャー画像キャッシュ.Find(Function(c) c.Item1 = item.Item2)
            If Not cache Is Nothing Then
                GP.テクスチャー画像キャッシュ.Remove(cache)
            End If

            ' Releases the OpenGL texture object stored for this id in slot id - 1 of texturesArr.
            GL.DeleteTexture(テクスチャー貼り付けClass.texturesArr(id - 1) + 1)
            disp_選択中画像()
        End If
        ' Passing Nothing is possible because the handler uses neither argument. It refreshes the
        ' count label and the add entry after the removal.
        WP外_MouseEnter(Nothing, Nothing)
    End Sub
    '---------------------------------------------------------
    ' 画像変更
    '---------------------------------------------------------
    Public Sub 画像変更(ByVal id As Integer)
        ' Only the path changes. The id, transparency flag and opacity are carried over from the
        ' old entry, and the texture is reloaded from the new file.
        If GP.登録テクスチャー.Count < 1 Then Exit Sub

        Dim item As Tuple(Of Integer, String, Boolean, Single)

        Dim fileDialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
        fileDialog.Title = "テクスチャー画像ファイルの選択"
        fileDialog.Filter = "画像ファイル(*.jpg;*.jpeg;*.png;*.bmp)|*.jpg;*.jpeg;*.png;*.bmp|全てのファイル (*.*)|*.*"

        If fileDialog.ShowDialog() <> True Then
            Exit Sub
        End If

        item = GP.登録テクスチャー.Find(Function(c) c.Item1 = id)
        If Not item Is Nothing Then
            GP.登録テクスチャー.Remove(item)
            ' The replacement is appended at the end, which changes the list order; disp_選択中画像
            ' sorts again before it draws.
            GP.登録テクスチャー.Add(Tuple.Create(item.Item1, _
                                                 fileDialog.FileName, _
                                                 item.Item3, _
                                                 item.Item4))
            テクスチャー貼り付けClass.setupTexture(item.Item1, fileDialog.FileName, item.Item3, item.Item4)
            disp_選択中画像()
        End If

    End Sub


    '---------------------------------------------------------
    ' リストから選択された画像をUIに貼り付ける
    '---------------------------------------------------------
    Public Sub disp_選択中画像()
        Dim item As Tuple(Of Integer, String, Boolean, Single)
        Dim uc As grid_user1 = Nothing

        ' The tiles are rebuilt from scratch on every call, so any earlier grid_user1 is discarded
        ' along with its slider and checkbox values.
        WP外.Children.Clear()
        GP.登録テクスチャー.Sort(テクスチャー貼り付けClass.comp1)
        Dim b_Selected As Boolean = False
        Dim str As String = ""
        For i = 1 To GP.OpenGL_最大テクスチャー数 - 1
            ' For each id a cover entry wins, unless the id is in the hidden-cover set; then the
            ' base entry is used. Ids with neither are skipped.
            item = GP.登録テクスチャー_カバー.Find(Function(c) c.Item1 = i)
            If item Is Nothing = False AndAlso GP.登録テクスチャー_カバー非表示要素.Contains(i) = False Then

            Else
                item = GP.登録テクスチャー.Find(Function(c) c.Item1 = i)
                If item Is Nothing = True Then Continue For
            End If
            ' In mode 2 b_Selected is never set, so no tile is marked. In mode 0 the tile whose id
            ' equals 選択された番号 is marked, and in mode 1 the tile whose id equals GP.背景テクスチャー番号.
            If Me.動作モード = 2 Then '2リストの削除・追加を行う
            ElseIf Me.動作モード = 0 Then '0テクスチャーを選択する
                str = "選択中"
                If item.Item1 = Me.選択された番号 Then
                    str = "選択中"
                    b_Selected = True
                Else
                    b_Selected = False
                End If
            ElseIf 動作モード = 1 Then '1選択した画像を背景にする
                If item.Item1 = GP.背景テクスチャー番号 Then
                    str = "背景に選択中"
                    b_Selected = True
                Else
                    b_Selected = False
                End If
            End If

            ' A tile whose constructor throws is left out, so one unreadable image does not stop
            ' the others from being listed.
            Try
                uc = New grid_user1(Me, _
                                    item.Item1, _
                                    b_Selected, _
                                    str)
            Catch ex As Exception
                Continue For
            End Try
            WP外.Children.Add(uc)

        Next
        ' Refreshes the count label and the add entry for the new tile count.
        WP外_MouseEnter(Nothing, Nothing)

    End Sub

    '----------------------------------
    ' 名前でシステムの関連付け起動する
    '----------------------------------
    Private Sub me_MouseDoubleClick(sender As Object, e As RoutedEventArgs)
        Dim FilePath As String

        ' Only the first tile reporting IsMouseEnter is used. Its bitmap's absolute URI is turned
        ' into a local path and started with the shell's file association.
        For Each item In WP外.Children
            If TypeOf item Is grid_user1 Then
                Dim c As grid_user1 = CType(item, grid_user1)
                If c.IsMouseEnter = True Then
                    Dim img As System.Windows.Controls.Image = c.image_背景
                    Dim bi As BitmapImage
                    bi = CType(img.Source, BitmapImage)
                    If bi.UriSource.IsAbsoluteUri Then
                        FilePath = bi.UriSource.LocalPath
                        Process.Start(FilePath)
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub sl_pvSize_ValueChanged(sender As Object, _
                                            e As RoutedPropertyChangedEventArgs(Of Double)) Handles sl_pvSize.ValueChanged
        ' Ignores the change before layout and when there are no tiles.
        If sl_pvSize.ActualHeight < 1 Then Exit Sub
        If Me.WP外.Children.Count < 1 Then Exit Sub
        ' Tiles stay square. At a slider value of 100 the tile is 100 by 100, the image and
        ' opacity slider are 92 wide, and the image is 100 minus 上マージン high.
        Dim wFull As Double = Me.sl_pvSize.Value
        For Each item In WP外.Children
            If TypeOf item Is grid_user1 Then
                With CType(item, grid_user1)
                    .sl1.Width = wFull - 8
                    .image_背景.Width = wFull - 8
                    .Width = wFull
                    .Height = wFull
                    .image_背景.Height = .Height - .上マージン
                End With
            End If
        Next

    End Sub

    Private Sub テクスチャー選択_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' On close, the tile settings are written to the roaming info file and then applied to the
        ' registered textures.
        Dim FilePath As String = GP.roamingフォルダー名 + GP.textures情報txt
        Dim encode As System.Text.Encoding
        Dim str1 As String = "" '出力文字列
        Dim str3 As String
        '数値をセットした文字列
        Dim str2 As String
        Dim list As New List(Of Tuple(Of Integer, String, Boolean, Single))
        GP.登録テクスチャー.Sort(テクスチャー貼り付けClass.comp1)
        Dim itemTex As Tuple(Of Integer, String, Boolean, Single)
        Dim itemBG As Tuple(Of Integer, String, Boolean, Single)
        ' Collects one row per tile: the visible cover's path, or the base path when there is no
        ' cover or it is hidden, plus the tile's checkbox state and opacity slider value.
        For Each item In WP外.Children
            If TypeOf item Is grid_user1 = False Then Continue For
            Dim uc As grid_user1 = CType(item, grid_user1)
            itemTex = GP.登録テクスチャー_カバー.Find(Function(c) c.Item1 = uc.id)
            itemBG = GP.登録テクスチャー.Find(Function(c) c.Item1 = uc.id)
            If Not itemTex Is Nothing Then
                If GP.登録テクスチャー_カバー非表示要素.Contains(uc.id) Then
                    list.Add(Tuple.Create(uc.id, itemBG.Item2, uc.cb1.IsChecked.Value, CSng(uc.sl1.Value)))
                Else
                    list.Add(Tuple.Create(uc.id, itemTex.Item2, uc.cb1.IsChecked.Value, CSng(uc.sl1.Value)))
                End If
            Else
                list.Add(Tuple.Create(uc.id, itemBG.Item2, uc.cb1.IsChecked.Value, CSng(uc.sl1.Value)))
            End If
        Next
        ' The info file is written as Shift_JIS text.
        encode = System.Text.Encoding.GetEncoding("Shift_JIS")

        list.Sort(テクスチャー貼り付けClass.comp1)
        '情報ファイル書き込み
        For Each item In list
            ' A hidden cover counts as absent, so a row is skipped only when a visible cover
            ' exists without a base entry.
            itemTex = GP.登録テクスチャー_カバー.Find(Function(c) c.Item1 = item.Item1)
            If GP.登録テクスチャー_カバー非表示要素.Contains(item.Item1) Then
                itemTex = Nothing
            End If
            itemBG = GP.登録テクスチャー.Find(Function(c) c.Item1 = item.Item1)
            If Not itemTex Is Nothing And itemBG Is Nothing Then Continue For

            ' Each line is "id,path,flag,opacity" using the base entry's path. VB converts True to
            ' -1, so a transparent texture at half opacity is written as "3,path,-1,0.50". Rows
            ' with an empty path are not written.
            str2 = itemBG.Item1.ToString
            str3 = If(itemBG.Item2 Is Nothing, "", itemBG.Item2.Trim)
            If str3 = "" Then Continue For
            str2 += ("," + str3)
            ' Without a shown cover the edited flag and opacity belong to the base texture.
            Dim 書く値 = If(itemTex Is Nothing, item, itemBG)
            str2 += ("," + CInt(書く値.Item3).ToString)
            str2 += String.Format(",{0:F2}", 書く値.Item4)
            str1 += str2 & vbCrLf
        Next
        ' WriteAllText replaces the whole file, so only the rows built above remain.
        System.IO.File.WriteAllText(FilePath, str1, encode)

        '-------------新しいテクスチャーを追加、もしくはテクスチャーに変更があった場合-------------

        For Each item In list

            ' Second pass: each tile row is compared with the registered entries, and only changed
            ' textures are replaced and reloaded.
            itemTex = GP.登録テクスチャー_カバー.Find(Function(c) c.Item1 = item.Item1)
            Dim indexTex As Integer = GP.登録テクスチャー_カバー.FindIndex(Function(c) c.Item1 = item.Item1)
            ' A hidden cover means the tile showed the base texture, so the base entry is replaced
            ' with the tile's values and reloaded.
            If GP.登録テクスチャー_カバー非表示要素.Contains(item.Item1) Then
                Dim indexBG As Integer = GP.登録テクスチャー.FindIndex(Function(c) c.Item1 = item.Item1)
                GP.登録テクスチャー.RemoveAt(indexBG)
                GP.登録テクスチャー.Add(Tuple.Create(item.Item1, item.Item2, item.Item3, item.Item4))
                テクスチャー貼り付けClass.setupTexture(item.Item1, item.Item2, item.Item3, item.Item4)
            Else
                itemBG = GP.登録テクスチャー.Find(Function(c) c.Item1 = item.Item1)
                Dim indexBG As Integer = GP.登録テクスチャー.FindIndex(Function(c) c.Item1 = item.Item1)

                ' When both a visible cover and a base entry exist, the cover is replaced and
                ' reloaded without checking for changes.
                If Not itemTex Is Nothing AndAlso Not itemBG Is Nothing Then
                    '両方Not Null＝2つに増やしている状態で片方（item)が除外された状態

                    GP.登録テクスチャー_カバー.RemoveAt(indexTex)
                    GP.登録テクスチャー_カバー.Add(Tuple.Create(item.Item1, item.Item2, item.Item3, item.Item4))
                    テクスチャー貼り付けClass.setupTexture(item.Item1, item.Item2, item.Item3, item.Item4)
                Else
                    If Not itemTex Is Nothing Then
                        ' A change is a different path, a different flag, or an opacity difference
                        ' above 0.05. 0.50 against 0.53 keeps the texture as it is; 0.50 against
                        ' 0.60 reloads it.
                        If item.Item2 = itemTex.Item2 AndAlso item.Item3 = itemTex.Item3 AndAlso
                            Math.Abs(item.Item4 - itemTex.Item4) <= 0.05 Then
                            '前面テクスチャーに変更がない場合 
                        Else          '前面テクスチャーに変更があった場合
                            GP.登録テクスチャー_カバー.RemoveAt(indexTex)
                            GP.登録テクスチャー_カバー.Add(Tuple.Create(item.Item1, item.Item2, item.Item3, item.Item4))
                            テクスチャー貼り付けClass.setupTexture(item.Item1, item.Item2, item.Item3, item.Item4)
                            ' After a cover is reloaded, the base entry for that id is left
                            ' untouched.
                            Continue For
                        End If
                    End If

                    If Not itemBG Is Nothing Then
                        ' Same test for a base-only id. When nothing differs, the texture is not
                        ' reloaded.
                        If item.Item2 = itemBG.Item2 AndAlso item.Item3 = itemBG.Item3 AndAlso
                            Math.Abs(item.Item4 - itemBG.Item4) <= 0.05 Then
                            '背景テクスチャーに変更がない場合 
                        Else          '背景テクスチャーに変更があった場合
                            GP.登録テクスチャー.RemoveAt(indexBG)
                            GP.登録テクスチャー.Add(Tuple.Create(item.Item1, item.Item2, item.Item3, item.Item4))
                            テクスチャー貼り付けClass.setupTexture(item.Item1, item.Item2, item.Item3, item.Item4)
                        End If
                    End If
                End If
            End If

        Next
    End Sub
    Private Sub WP外_MouseEnter(sender As Object, e As MouseEventArgs) Handles WP外.MouseEnter
        ' Capacity is OpenGL_最大テクスチャー数 - 1 because ids start at 1.
        LB1.Content = String.Format("登録テクスチャー数:{0}　最大登録数:{1}", Me.WP外.Children.Count, GP.OpenGL_最大テクスチャー数 - 1)
        ' The label turns pink only when the tile count equals capacity exactly.
        If Me.WP外.Children.Count = GP.OpenGL_最大テクスチャー数 - 1 Then
            LB1.Foreground = System.Windows.Media.Brushes.DeepPink
        Else
            LB1.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(241, 241, 241))
        End If
        Dim Add As MenuItem = Me.menuListBox.Items(0)
        ' At or above capacity the add entry is disabled and dimmed, matching the check in 画像追加.
        If Me.WP外.Children.Count >= GP.OpenGL_最大テクスチャー数 - 1 Then
            Add.IsEnabled = False
            Add.Opacity = 0.5
        Else
            Add.IsEnabled = True
            Add.Opacity = 1
        End If
    End Sub


End Class
'http://www.atmarkit.co.jp/ait/articles/0903/31/news146.html
