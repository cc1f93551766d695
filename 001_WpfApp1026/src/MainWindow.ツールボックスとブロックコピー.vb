' Handlers on the main window that open tool windows, rename the model, turn the light, save and
' restore one viewpoint, and make block copies. The polygon-flip and face-projection toolboxes are
' built once, kept in GP and then only shown or hidden. The options, log and line-tube windows are
' built anew and shown modally, and their position and size go back into 設定０ once they close.
' Block copy offsets the block-selected geometry by a screen-scaled vector. It then uses 点対応リスト前/後
' to carry excluded-polygon keys, flip elements and texture attributes over to the copies.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports Dll_1

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Parallel lists: entry k of 点対応リスト前 is an original point index, and entry k of 点対応リスト後 is the
    ''' index of its copy. Both are cleared before each block copy. A point missing from 前 has no
    ''' counterpart, so anything that uses it is skipped.
    ''' </summary>
    Private Property 点対応リスト前 As New List(Of Integer)
    Private Property 点対応リスト後 As New List(Of Integer)

    ''' <summary>
    ''' The checkbox state decides whether the toolbox is shown or hidden. When the sender is a
    ''' ButtonUser1, the click does not toggle the checkbox, so it is flipped here first.
    ''' </summary>
    Private Sub BT_多角形表裏反転tb(sender As Object, e As RoutedEventArgs) Handles CB_Is表示多角形表裏反転.Click
        If TypeOf sender Is ButtonUser1 Then
            CB_Is表示多角形表裏反転.IsChecked = Not CB_Is表示多角形表裏反転.IsChecked
        End If
        ' Built only on the first call and then reused, so the stored position and size in 設定０ are
        ' applied only once.
        If GP.多角形反転管理TB Is Nothing Then
            GP.多角形反転管理TB = New 多角形反転管理ToolBox()
            GP.多角形反転管理TB.Owner = GP.MainWindow
            GP.多角形反転管理TB.Top = 設定０.多角形反転管理TBサイズ記憶.top
            GP.多角形反転管理TB.Left = 設定０.多角形反転管理TBサイズ記憶.left
            GP.多角形反転管理TB.Width = 設定０.多角形反転管理TBサイズ記憶.width
            GP.多角形反転管理TB.Height = 設定０.多角形反転管理TBサイズ記憶.height
        End If
        If CB_Is表示多角形表裏反転.IsChecked Then
            GP.多角形反転管理TB.SetVisible()
        Else
            GP.多角形反転管理TB.Hidden()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the checkbox and then runs the shared handler. That handler toggles again only for a
    ''' ButtonUser1 sender, which would cancel this flip.
    ''' </summary>
    Private Sub Menu_多角形反転管理TB_Click(sender As Object, e As RoutedEventArgs)
        CB_Is表示多角形表裏反転.IsChecked = Not CB_Is表示多角形表裏反転.IsChecked
        BT_多角形表裏反転tb(sender, e)
    End Sub

    Private Sub BT_顔投影tb(sender As Object, e As RoutedEventArgs) Handles CB_Is表示顔投影.Click
        If TypeOf sender Is ButtonUser1 Then
            CB_Is表示顔投影.IsChecked = Not CB_Is表示顔投影.IsChecked
        End If
        ' Same lazy creation as the polygon-flip toolbox. Later calls only change its visibility.
        If GP.顔投影TB Is Nothing Then
            GP.顔投影TB = New 顔投影ToolBox()
            GP.顔投影TB.Owner = GP.MainWindow
            GP.顔投影TB.Top = 設定０.顔投影TBサイズ記憶.top
            GP.顔投影TB.Left = 設定０.顔投影TBサイズ記憶.left
            GP.顔投影TB.Width = 設定０.顔投影TBサイズ記憶.width
            GP.顔投影TB.Height = 設定０.顔投影TBサイズ記憶.height
        End If
        If CB_Is表示顔投影.IsChecked Then
            GP.顔投影TB.SetVisible()
        Else
            ' Hiding keeps the window alive in GP.顔投影TB, so showing it again keeps its current
            ' state.
            GP.顔投影TB.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub Menu_顔投影TB_Click(sender As Object, e As RoutedEventArgs)
        CB_Is表示顔投影.IsChecked = Not CB_Is表示顔投影.IsChecked
        BT_顔投影tb(sender, e)
    End Sub

    ''' <summary>
    ''' A new options window is made on each call.
    ''' </summary>
    Private Sub BT_設定(sender As Object, e As RoutedEventArgs)
        GP.オプションTB = New オプションToolBox()
        GP.オプションTB.Owner = GP.MainWindow
        GP.オプションTB.Top = 設定０.オプションTBサイズ記憶.top
        GP.オプションTB.Left = 設定０.オプションTBサイズ記憶.left
        GP.オプションTB.Width = 設定０.オプションTBサイズ記憶.width
        GP.オプションTB.Height = 設定０.オプションTBサイズ記憶.height

        ' ShowDialog blocks until the window closes, so the next line records its final geometry.
        ' The GP reference is then cleared.
        GP.オプションTB.ShowDialog()
        設定０.オプションTBサイズ記憶 = New Windowサイズ記憶(GP.オプションTB.Left, GP.オプションTB.Top, GP.オプションTB.Width, GP.オプションTB.Height)
        GP.オプションTB = Nothing
    End Sub

    ''' <summary>
    ''' ログ表示はモーダル。閉じた後に位置とサイズを記憶する。
    ''' </summary>
    Private Sub BT_ログ表示_Click(sender As Object, e As RoutedEventArgs) Handles BT_ログ表示.Click
        ' Same modal pattern as the options window.
        GP.ログ表示TB = New ログ表示ToolBox()
        GP.ログ表示TB.Owner = GP.MainWindow
        GP.ログ表示TB.Top = 設定０.ログ表示TBサイズ記憶.top
        GP.ログ表示TB.Left = 設定０.ログ表示TBサイズ記憶.left
        GP.ログ表示TB.Width = 設定０.ログ表示TBサイズ記憶.width
        GP.ログ表示TB.Height = 設定０.ログ表示TBサイズ記憶.height

        GP.ログ表示TB.ShowDialog()
        設定０.ログ表示TBサイズ記憶 = New Windowサイズ記憶(GP.ログ表示TB.Left, GP.ログ表示TB.Top, GP.ログ表示TB.Width, GP.ログ表示TB.Height)
        GP.ログ表示TB = Nothing
    End Sub

    ''' <summary>
    ''' モデル名とコメント(.psk2に保存される)を変更する。空欄はキャンセル扱いで元のまま
    ''' </summary>
    Private Sub BT_モデル名変更(sender As Object, e As RoutedEventArgs)
        ' InputBox returns an empty string when cancelled or left blank. Both cases keep the old
        ' value.
        Dim 名前 As String = InputBox("モデル名", プログラム名, アプリ保存情報.name)
        If 名前 = "" Then 名前 = アプリ保存情報.name
        Dim コメント As String = InputBox("コメント", プログラム名, アプリ保存情報.comment)
        If コメント = "" Then コメント = アプリ保存情報.comment
        ' When both values are unchanged, no undo entry is recorded.
        If 名前 = アプリ保存情報.name AndAlso コメント = アプリ保存情報.comment Then Exit Sub
        ' The undo entry is added before the fields change, so it captures the previous state.
        undoRedoClass.addNew(10)
        アプリ保存情報.name = 名前
        アプリ保存情報.comment = コメント
    End Sub

    ''' <summary>
    ''' 光源を注視点を通る縦の軸の周りにCBO_光源回転の角度(度)だけ回す
    ''' </summary>
    Private Sub BT_光源回転_Click(sender As Object, e As RoutedEventArgs)
        ' The selected combo item's Content is parsed as the angle in degrees.
        Dim 角度 As Single = CSng(CType(CBO_光源回転.SelectedItem, ComboBoxItem).Content)
        ' The axis runs from 注視点 to the point one unit above it in y, so the light turns about a
        ' vertical line through 注視点.
        GP.光源位置 = GP.任意方向の軸で回転2(GP.光源位置, New Point3DUser(GP.注視点.x, GP.注視点.y + 1, GP.注視点.z), 角度, GP.注視点)
        GP.drawobj()
    End Sub

    Private Sub BT_線チューブ化(sender As Object, e As RoutedEventArgs)
        ' index is advanced by hand to stay in step with the For Each over GP.線2D_arr.
        Dim index = 0
        GP.線チューブ化TB = New 線チューブ化ToolBox()
        GP.線チューブ化TB.選択された線.Clear()
        For Each item In GP.線2D_arr
            If item.IsSelected Then
                ' Only selected lines that GP.Is孤立線 accepts are passed to the toolbox.
                If GP.Is孤立線(index) Then
                    GP.線チューブ化TB.選択された線.Add(index)
                End If
            End If
            index += 1
        Next
        ' With no usable line, the dialog still opens, but it shows a message and its slider is
        ' disabled.
        If GP.線チューブ化TB.選択された線.Count < 1 Then
            GP.線チューブ化TB.DispMessage("線が未選択です。" & vbCrLf & "先に多角形に属しない線をマークして下さい。")
            GP.線チューブ化TB.Sli_disable()
        Else
            GP.線チューブ化TB.DispMessage("このツールボックスを閉じると処理が実行されます。")
        End If

        GP.線チューブ化TB.Owner = Me
        GP.線チューブ化TB.Top = 設定０.線チューブ化TBサイズ記憶.top
        GP.線チューブ化TB.Left = 設定０.線チューブ化TBサイズ記憶.left
        GP.線チューブ化TB.Width = 設定０.線チューブ化TBサイズ記憶.width
        GP.線チューブ化TB.Height = 設定０.線チューブ化TBサイズ記憶.height

        ' Undo is recorded before the dialog because the processing happens when the toolbox
        ' closes.
        undoRedoClass.addNew(New Integer() {UndoRedoKind.点移動, UndoRedoKind.新規線追加, UndoRedoKind.新規線追加除外多角形})
        GP.線チューブ化TB.ShowDialog()
        設定０.線チューブ化TBサイズ記憶 = New Windowサイズ記憶(GP.線チューブ化TB.Left, GP.線チューブ化TB.Top, GP.線チューブ化TB.Width, GP.線チューブ化TB.Height)
        ' After the dialog closes, polygon extraction is rerun with argument 1 so the lines made
        ' by the toolbox are picked up, and the view is redrawn.
        GP.線チューブ化TB = Nothing
        組み合わせテストClass.三角形四角形抽出(1)
        GP.drawobj()
    End Sub


    ''' <summary>
    ''' Each direction button sets its radio button and then runs the shared copy handler.
    ''' </summary>
    Private Sub BT_ブロックコピー_水平(sender As Object, e As RoutedEventArgs)
        RB1_水平.IsChecked = True
        BT_ブロックCopy_Click(sender, e)
    End Sub
    Private Sub BT_ブロックコピー_垂直(sender As Object, e As RoutedEventArgs)
        RB2_垂直.IsChecked = True
        BT_ブロックCopy_Click(sender, e)
    End Sub
    Private Sub BT_ブロックコピー_近く(sender As Object, e As RoutedEventArgs)
        RB3_近く.IsChecked = True
        BT_ブロックCopy_Click(sender, e)
    End Sub

    Private Sub BT_ブロックCopy_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロックコピー.Click
        ' Does anything only if at least one line is block-selected.
        If GP.線2D_arr.FindIndex(Function(c) c.IsBLKSelect) >= 0 Then
            'ブロック選択された点を線から求め直す(点の番号が変わっていることがある)
            GP.ブロック重心求積()
            ' Undo covers point moves, new lines and new excluded polygons, which are the kinds a
            ' copy produces.
            undoRedoClass.addNew(New Integer() {UndoRedoKind.点移動, UndoRedoKind.新規線追加, UndoRedoKind.新規線追加除外多角形})
            uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
            uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
            ' 注視点 and the handle point are projected to the screen to measure how many pixels the
            ' handle spans.
            Dim pt1 = uprojectLIB._2D投影(New Point3DUser(GP.注視点.x, GP.注視点.y, GP.注視点.z), GP.pan)
            Dim pt2 = uprojectLIB._2D投影(GP.ハンドルポイント移動(1, 1, -1, False), GP.pan)
            Const [step] = 20.0
            ' Viewport element 2 (element 3 for vertical) is split into 20 steps. Example: element
            ' 2 is 800, so a step is 40 px. A handle span of 80 px gives scale 2, and h_vector
            ' ends up 0.5 long.
            Dim 水平scale As Single = CSng(Math.Abs(pt2.X - pt1.X) / (GP.Mat4_Viewport(2) / [step]))
            Dim 垂直scale As Single = CSng(Math.Abs(pt2.Y - pt1.Y) / (GP.Mat4_Viewport(3) / [step]))
            ' The 0.001 floor avoids dividing by zero and caps the offset length at 1000.
            If 水平scale < 0.001 Then
                水平scale = 0.001
            End If
            If 垂直scale < 0.001 Then
                垂直scale = 0.001
            End If
            ' The direction is normalised and then divided by the scale, so its length is
            ' 1/垂直scale.
            Dim v_vector As Vector3 = New Vector3(GP.垂直方向ベクトル.x, GP.垂直方向ベクトル.y, GP.垂直方向ベクトル.z)
            v_vector.NormalizeFast()
            v_vector /= 垂直scale
            Dim h_vector As Vector3 = New Vector3(GP.水平方向ベクトル.x, GP.水平方向ベクトル.y, GP.水平方向ベクトル.z)
            h_vector.NormalizeFast()
            h_vector /= 水平scale
            点対応リスト前.Clear()
            点対応リスト後.Clear()
            選択範囲オブジェクトコピー2(v_vector, h_vector)
            ' New keys are gathered here and added after the loop. Adding to GP.除外多角形hash while
            ' enumerating it would break the For Each.
            Dim pat1_data = New HashSet(Of String) '除外候補としてのデータ
            Dim ptoint_list = New List(Of Integer)

            '多角形の表裏反転は反転条件が複雑. よって処理を単純化させる為多角形要素に対する処理を除外多角形処理で探して処理する。
            'コピーされた多角形に対して辺を求めて対象があったもの即ち、存在する多角形対象を登録する。（構造は同じ）
            '次に要素に対して辺を求めて多角形のコピー元を探しだす。事前に登録していないか調べる。(存在するということは構造は同じと保証される。）存在しなかったら登録
            '後に要素の多角形の構造を反転すれば良い。
            'あと、コピー元をもとにテクスチャー関連属性もコピーされている。
            'テクスチャー関連属性に表裏反転に係わる情報は無い。要は反転と無関係である。
            For Each item In GP.除外多角形hash
                Dim 頂点行列 = 除外多角形処理Class.頂点配列作成(item)
                ptoint_list.Clear()
                ' A two-entry item is read as two line indices. Each is mapped to its copied line
                ' with get対応する辺, and the item is kept only if both lines have a copy.
                If 頂点行列.Length = 2 Then
                    Dim n1 As Integer = get対応する辺(頂点行列(0))
                    If n1 >= 0 Then
                        Dim n2 As Integer = get対応する辺(頂点行列(1))
                        If n2 >= 0 Then
                            pat1_data.Add(除外多角形処理Class.頂点配列文字列化({n1, n2}))
                        End If
                    End If
                    Continue For
                End If
                For Each index In 頂点行列   '除外多角形は点辺対応以前の除外されていた時のままの番号
                    ' Each vertex is looked up in the point map. A vertex without a copy ends the
                    ' loop early, so the count check below rejects the item.
                    Dim k = 点対応リスト前.FindIndex(Function(c) c = index)
                    If k < 0 Then
                        Exit For
                    End If
                    ptoint_list.Add(点対応リスト後(k))
                Next
                If ptoint_list.Count = 頂点行列.Length Then
                    ' Sorted before building the key, so a vertex set gives the same string
                    ' whatever order the map produced.
                    ptoint_list.Sort()
                    pat1_data.Add(除外多角形処理Class.頂点配列文字列化(ptoint_list.ToArray))
                End If
            Next

            For Each str As String In pat1_data
                GP.除外多角形hash.Add(str)
            Next


            Dim pat2_data = New HashSet(Of String)
            ' Same mapping for flip elements, again collected apart because 要素第一次 is being
            ' enumerated.
            For Each item In 多角形表裏反転Class.要素第一次
                Dim 頂点行列 = 除外多角形処理Class.頂点配列作成(item)
                ptoint_list.Clear()
                If 頂点行列.Length = 2 Then
                    Dim n1 As Integer = get対応する辺(頂点行列(0))
                    If n1 < 0 Then
                        Continue For
                    End If
                    Dim n2 As Integer = get対応する辺(頂点行列(1))
                    If n2 < 0 Then
                        Continue For
                    End If
                    pat2_data.Add(除外多角形処理Class.頂点配列文字列化({n1, n2}))
                    Continue For
                End If

                For Each index In 頂点行列
                    Dim k = 点対応リスト前.FindIndex(Function(c) c = index)
                    If k < 0 Then
                        Exit For
                    End If
                    ptoint_list.Add(点対応リスト後(k))
                Next
                If ptoint_list.Count = 頂点行列.Length Then
                    ptoint_list.Sort()
                    pat2_data.Add(除外多角形処理Class.頂点配列文字列化(ptoint_list.ToArray))
                End If
            Next

            For Each str As String In pat2_data
                多角形表裏反転Class.要素第一次.Add(str)
            Next

            組み合わせテストClass.三角形四角形抽出(1)

            ' After re-extraction, both polygon lists include the copies. Each original whose
            ' vertices all map is matched to its copy by vertex key, and the copy receives its
            ' texture attributes.
            Dim list2 = New List(Of 多角形表現Class)
            list2.AddRange(組み合わせテストClass.多角形表現list)
            list2.AddRange(組み合わせテストClass.多角形表現list_被除外)
            For index = 0 To list2.Count - 1
                Dim po1 As 多角形表現Class = list2(index)
                ptoint_list.Clear()
                For Each index1 In po1.頂点
                    Dim k = 点対応リスト前.FindIndex(Function(c) c = index1)
                    If k > (-1) Then
                        ptoint_list.Add(点対応リスト後(k))
                    Else
                        Exit For
                    End If
                Next
                If ptoint_list.Count = po1.頂点.Length Then
                    ptoint_list.Sort()
                    Dim rr = 多角形表裏反転Class.頂点配列toString(ptoint_list.ToArray())
                    ' A key equal to the polygon's own key means it mapped onto itself, so it is
                    ' skipped.
                    If rr <> po1.頂点str Then
                        Dim k = list2.FindIndex(Function(c) c.頂点str = rr)
                        If k > (-1) Then
                            Dim p As 多角形基本Class = list2(k)
                            p.テクスチャー関連属性コピー(po1)
                            po1 = p
                        End If
                    End If
                End If
            Next

            ' Lips shapes are identified by two lines rather than vertices, so both lines are
            ' mapped with get対応する辺 before the copy is looked up.
            Dim list3 = New List(Of Lips型表現Class)
            list3.AddRange(組み合わせテストClass.Lips形表現list)
            list3.AddRange(組み合わせテストClass.Lips形表現list_被除外)

            For index = 0 To list3.Count - 1
                Dim po1 As Lips型表現Class = list3(index)
                ptoint_list.Clear()
                Dim n1 As Integer = get対応する辺(po1.辺(0))
                If n1 >= 0 Then
                    Dim n2 As Integer = get対応する辺(po1.辺(1))
                    If n2 >= 0 Then
                        ptoint_list.Add(n1)
                        ptoint_list.Add(n2)
                        ptoint_list.Sort()
                        Dim rr = 多角形表裏反転Class.頂点配列toString(ptoint_list.ToArray())
                        If rr <> po1.頂点str Then
                            Dim k = list3.FindIndex(Function(c) c.頂点str = rr)
                            If k > (-1) Then
                                Dim p As Lips型表現Class = list3(k)
                                ' The copy's near-straight edge is set before the texture
                                ' attributes are copied onto it.
                                p.直線に近い辺設定()
                                p.テクスチャー関連属性コピー(po1)
                                po1 = p
                            End If
                        End If
                    End If
                End If
            Next
            GP.drawobj()
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the copied line that matches line k, or -1 if k is out of range, if an
    ''' endpoint or a Bezier control point has no copy, or if no such line exists. Example: a line
    ''' from point 3 to point 7, with 3 mapped to 12 and 7 mapped to 10, is searched as 起点 10 and 終点
    ''' 12.
    ''' </summary>
    Private Function get対応する辺(ByVal k As Integer) As Integer
        If k < 0 Or k > GP.線2D_arr.Count - 1 Then
            Return (-1)
        End If
        Dim tgt = GP.線2D_arr(k)
        Dim v1 As Integer = 点対応リスト前.FindIndex(Function(c As Integer) c = tgt.起点Index)
        If v1 < 0 Then
            Return (-1)
        End If
        v1 = 点対応リスト後(v1)
        Dim v2 As Integer = 点対応リスト前.FindIndex(Function(c As Integer) c = tgt.終点Index)
        If v2 < 0 Then
            Return (-1)
        End If
        v2 = 点対応リスト後(v2)
        Dim index1 As Integer
        If tgt.type1 = 線2DType1.ベジエ Then
            Dim v12 As Integer = 点対応リスト前.FindIndex(Function(c As Integer) c = tgt.制御点Index)
            If v12 < 0 Then
                Return (-1)
            End If
            v12 = 点対応リスト後(v12)
            ' A line stores the smaller end index as 起点, so the copy is searched with the mapped ends
            ' in that order. For ベジエ the mapped 制御点 must match too, or the candidate's 制御点
            ' must be -1.
            index1 = GP.線2D_arr.FindIndex(Function(c As 線2D_class) ((c.起点Index = Math.Min(v1, v2)) And (c.終点Index = Math.Max(v1, v2)) And ((c.制御点Index = v12) Or (c.制御点Index = -1))))
        Else
            ' A non-Bezier original matches only a 直線 candidate, so a Bezier between the same
            ' points is not taken.
            index1 = GP.線2D_arr.FindIndex(Function(c As 線2D_class) (((c.起点Index = Math.Min(v1, v2)) And (c.終点Index = Math.Max(v1, v2))) And (c.type1 = 線2DType1.直線)))
        End If
        If index1 > (-1) Then
            Return index1
        End If
        Return (-1)
    End Function
    Private Sub BT_表示FIT(sender As Object, e As RoutedEventArgs)
        GP.表示Fit()
        GP.drawobj()
    End Sub
    ''' <summary>
    ''' One save slot: each save overwrites it and sets IsEnable so that load takes effect.
    ''' </summary>
    Private Sub BT_視点セーブ(sender As Object, e As RoutedEventArgs)
        簡易セーブ内容.カメラ位置 = GP.カメラ位置
        簡易セーブ内容.注視点 = GP.注視点
        簡易セーブ内容.水平方向ベクトル = GP.水平方向ベクトル
        簡易セーブ内容.垂直方向ベクトル = GP.垂直方向ベクトル
        簡易セーブ内容.pan = GP.pan
        簡易セーブ内容.表示倍率 = GP.表示倍率
        簡易セーブ内容.sli_揺さぶり回転Val = CSng(GP.MainW_sli_揺さぶり回転.Value)
        簡易セーブ内容.sli_CamXVal = CSng(GP.Mainw_sli_CamX.Value)
        簡易セーブ内容.sli_CamYVal = CSng(GP.Mainw_sli_CamY.Value)
        簡易セーブ内容.sli_fovy = CSng(GP.MainW_sli_fovy.Value)
        簡易セーブ内容.CB_IsOrtho = GP.MainW_CB_IsOrtho.IsChecked.Value
        簡易セーブ内容.IsEnable = True
    End Sub
    Private Sub BT_視点ロード(sender As Object, e As RoutedEventArgs)
        If 簡易セーブ内容.IsEnable Then
            GP.カメラ位置 = 簡易セーブ内容.カメラ位置
            GP.注視点 = 簡易セーブ内容.注視点
            GP.水平方向ベクトル = 簡易セーブ内容.水平方向ベクトル
            GP.垂直方向ベクトル = 簡易セーブ内容.垂直方向ベクトル
            GP.pan = 簡易セーブ内容.pan
            ' Slider values and their stored old values are written while this flag is True. The
            ' fovy slider is set only after the flag is reset to False.
            GP.MainW_Disable_slider_ValueChanged = True
            GP.MainW_sli_揺さぶり回転.Value = 簡易セーブ内容.sli_揺さぶり回転Val
            GP.MainW_slider_揺さぶり回転v = 簡易セーブ内容.sli_揺さぶり回転Val
            GP.Mainw_sli_CamX.Value = 簡易セーブ内容.sli_CamXVal
            GP.MainW_カメラ左右角度old = 簡易セーブ内容.sli_CamXVal
            GP.Mainw_sli_CamY.Value = 簡易セーブ内容.sli_CamYVal
            GP.MainW_カメラ上下角度old = 簡易セーブ内容.sli_CamYVal
            GP.MainW_CB_IsOrtho.IsChecked = 簡易セーブ内容.CB_IsOrtho
            GP.表示倍率 = 簡易セーブ内容.表示倍率
            ' The direction from 注視点 to the camera. If the two coincide, the camera falls back to
            ' the +x side.
            Dim dd As Vector3 = New Vector3(GP.カメラ位置.x - GP.注視点.x, GP.カメラ位置.y - GP.注視点.y, GP.カメラ位置.z - GP.注視点.z)
            dd.NormalizeFast()
            If (dd.Length < 0.0001) Then
                GP.カメラ位置 = New Point3DUser(0.001, 0, 0)
                dd = New Vector3(1, 0, 0)
            End If
            Dim cam As Point3DUser = GP.カメラ位置
            ' The camera is placed along that direction at ズーム時距離初期値 × 表示倍率. Example: 10 × 2 puts
            ' it 20 units from 注視点.
            cam.x = GP.注視点.x + dd.X * GP.ズーム時距離初期値 * GP.表示倍率
            cam.y = GP.注視点.y + dd.Y * GP.ズーム時距離初期値 * GP.表示倍率
            cam.z = GP.注視点.z + dd.Z * GP.ズーム時距離初期値 * GP.表示倍率
            GP.カメラ位置 = cam
            GP.表示倍率反映()
            GP.MainW_Disable_slider_ValueChanged = False
            GP.MainW_sli_fovy.Value = 簡易セーブ内容.sli_fovy
            GP.視点移動()
            GP.drawobj()
        End If
    End Sub
    Private Sub BT_スポイト(sender As Object, e As RoutedEventArgs)
        ' Turns on spuit mode and then runs the same routine as the P key.
        GP.IsSpuitMode = True
        Key_p_KeyDown()
    End Sub
    Private Sub BT_yを上に(sender As Object, e As RoutedEventArgs)
        uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
        uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
        ' Projects a point 10 units above 注視点 and 注視点 itself to find the screen angle of world y.
        Dim pt1 = uprojectLIB._2D投影(New Point3DUser(0 + GP.注視点.x, 10 + GP.注視点.y, 0 + GP.注視点.z), GP.pan)
        Dim pt2 = uprojectLIB._2D投影(GP.注視点, GP.pan)
        ' Example: with equal X values and pt1.Y smaller than pt2.Y, r is 90 degrees and the
        ' slider receives 0, so no rotation is applied.
        Dim r As Double = Math.Atan2(pt2.Y - pt1.Y, pt1.X - pt2.X)
        Dim dn = 180 / Math.PI * r
        slider_揺さぶり回転2((-dn) + 90)
        GP.視点移動()
        GP.drawobj()
    End Sub
End Class
