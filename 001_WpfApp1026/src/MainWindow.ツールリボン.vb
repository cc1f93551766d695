' Builds a two-row tool ribbon of command buttons on a canvas inside a horizontal scroll viewer,
' and lets other code enable or disable its overwrite-save buttons. ツールリボン設置 first sizes and
' positions grid1, SV1, the two scroll buttons and menu1 from the configured button size. It then
' waits until WPF layout reports a new SV1 height, and only then rebuilds CV1. The rebuild loads
' the button resources into ボタン初期設定情報 and walks two layout strings token by token. It wires each
' button's click to a BT_ method found by reflection and binds some buttons' opacity to checkbox
' states. BT上書きセーブChgEnable acts on whatever ButtonUser1 children CV1 holds at the time, and
' change_ボタンサイズ reruns the whole build.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Dll_1
Imports OpenTK
Imports OpenTK.Graphics.OpenGL4
Imports Microsoft.Win32
Imports System.IO


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Async Sub, so callers cannot await it: each call returns at the first Await, and the
    ''' measuring and button building run later on the UI thread.
    ''' </summary>
    Private Async Sub ツールリボン設置()

        ' Top-row layout. Each comma-separated token is trimmed and lower-cased, so padding and
        ' case do not matter. BO draws a 7-pixel divider, SP leaves one empty button slot, and a
        ' number is an index into ボタン初期設定情報. Every number must therefore be below the count of
        ' resources kept after the 000 filter, and reordering or adding resources changes which
        ' button a number picks.
        Dim sBB1 As String = "BO,0,5,3,7,BO,8,9,BO   ,11,12,15,17,18,BO, 35,33,32,BO,   21,22,25,26,28,27"
        ' Second-row layout, read the same way. Both rows hold 20 slots and 5 dividers, so they
        ' end at the same x position.
        Dim sBB2 As String = "BO,1,2,4,6,BO,10,SP,BO ,13,14,16,19,20,BO, 31,34,SP,BO,   23,24,30,29,36,37"

        'コマンドボタン生成
        GP.コマンドボタンサイズ = 設定０.getブロックtoコマンドボタンサイズ(設定０.ブロックctrl_ボタンサイズ5分割値)

        '水平スクロールバーの高さ設定
        Dim 現在のSV1高さ As Double = SV1.ActualHeight

        ' Worked example with a button size of 40: grid1's top margin becomes 40*2.2+15+20 = 123.
        ' SV1's top margin becomes -123+5+20 = -98, pulling the scroll viewer up into the space
        ' above grid1. SV1's height becomes 123-30 = 93, and menu1's top becomes -98-20 = -118.
        Dim 水平スクロールバーの下のMarginTop = GP.コマンドボタンサイズ * 2.2
        Dim 間隔 As Integer = 20
        Dim 余白 As Thickness = grid1.Margin
        余白.Top = 水平スクロールバーの下のMarginTop + 15 + 間隔
        grid1.Margin = 余白
        'gird1の枠の上端とSV1下端の間隔
        余白 = SV1.Margin
        余白.Top = (grid1.Margin.Top * -1) + 5 + 間隔
        余白.Bottom = grid1.Margin.Bottom
        SV1.Margin = 余白
        ' SV1 gets a fixed height derived from the button size; the wait loop below relies on this
        ' changing SV1.ActualHeight once layout runs.
        SV1.Height = grid1.Margin.Top - 30

        '水平スクロールバー両端のボタン更新
        余白 = BT_SVscllL.Margin
        余白.Top = SV1.Margin.Top
        余白.Bottom = SV1.Margin.Bottom
        ' Both scroll buttons copy SV1's top margin and height so they line up with the scroll
        ' viewer. The right one takes grid1's bottom margin, which is the same value SV1's bottom
        ' margin was given above.
        BT_SVscllL.Margin = 余白
        BT_SVscllL.Height = SV1.Height
        余白 = BT_SVscllR.Margin
        余白.Top = SV1.Margin.Top
        余白.Bottom = grid1.Margin.Bottom
        BT_SVscllR.Margin = 余白
        BT_SVscllR.Height = SV1.Height

        余白 = menu1.Margin
        余白.Top = SV1.Margin.Top - 間隔    'メニューバーの上位置に応じて、ツールリボン上部と空間の大きさ＝チェックボックス周辺の上下空間の大きさを設定
        menu1.Margin = 余白

        ' After each 5 ms delay, the actual height is compared with the height saved before the
        ' margins changed. If SV1.ActualHeight never differs, the Else branch is skipped and CV1
        ' keeps its existing buttons, so the ribbon is rebuilt only when this pass changes SV1's
        ' rendered height.
        Dim 再試行カウント As Integer = 0
再計測:
        Await Task.Delay(5)

        '現在の高さと計算した SV1の高さが変わらなければ再試行
        If SV1.ActualHeight = 現在のSV1高さ Then
            再試行カウント = 再試行カウント + 1
            ' The counter reaches 10 on the tenth unchanged check, which ends the loop after at
            ' least 50 ms of delays.
            If 再試行カウント <= 9 Then
                GoTo 再計測
            End If
        Else

            'リソースにあるbitmapcacheも表示
            Dim リソース名一覧 = リソース要素列挙()
            ボタン初期設定情報.Clear()

            ' The list is cleared and refilled on every build, so the layout indexes refer to the
            ' current resource order. Names whose file part starts with 000 are dropped before
            ' indexing, which shifts every later index down.
            For Each 追加するリソース名 In リソース名一覧
                Dim file_name = System.IO.Path.GetFileNameWithoutExtension(追加するリソース名)
                Dim 追加する情報 = New ボタン初期設定情報class(file_name, 追加するリソース名)
                If file_name.StartsWith("000") = False Then 'chromeで保存できない000***ごと偽のpngファイルを非表示にする仮対応
                    ボタン初期設定情報.Add(追加する情報)
                End If
            Next

            ' Each binding feeds a checkbox's IsChecked through MyConverter4_inst into a button's
            ' Opacity, so toggling the checkbox changes the button's look with no handler code.
            ' New Binding objects are made on each build and attached only to the button whose
            ' stripped name matches.
            Dim binding_Isワイヤーフレーム表示 = New Binding : binding_Isワイヤーフレーム表示.Source = CB_Isワイヤーフレーム表示 : binding_Isワイヤーフレーム表示.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Isワイヤーフレーム表示.Converter = MyConverter4_inst
            Dim binding_Is線表示 = New Binding : binding_Is線表示.Source = CB_Is線表示 : binding_Is線表示.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is線表示.Converter = MyConverter4_inst
            Dim binding_Is点表示 = New Binding : binding_Is点表示.Source = CB_Is点表示 : binding_Is点表示.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is点表示.Converter = MyConverter4_inst
            Dim binding_Is線をつかむ = New Binding : binding_Is線をつかむ.Source = CB_Is線をつかむ : binding_Is線をつかむ.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is線をつかむ.Converter = MyConverter4_inst
            Dim binding_Is点をつかむ = New Binding : binding_Is点をつかむ.Source = CB_Is点をつかむ : binding_Is点をつかむ.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is点をつかむ.Converter = MyConverter4_inst
            Dim binding_IsY軸回転 = New Binding : binding_IsY軸回転.Source = CB_IsY軸回転 : binding_IsY軸回転.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_IsY軸回転.Converter = MyConverter4_inst
            Dim binding_Is軸描画 = New Binding : binding_Is軸描画.Source = CB_Is軸描画 : binding_Is軸描画.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is軸描画.Converter = MyConverter4_inst
            Dim binding_IsHighlightOn = New Binding : binding_IsHighlightOn.Source = CB_IsHighlightOn : binding_IsHighlightOn.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_IsHighlightOn.Converter = MyConverter4_inst
            Dim binding_Is裏面表示 = New Binding : binding_Is裏面表示.Source = CB_Is裏面表示 : binding_Is裏面表示.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is裏面表示.Converter = MyConverter4_inst
            Dim binding_IsOrtho = New Binding : binding_IsOrtho.Source = CB_IsOrtho : binding_IsOrtho.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_IsOrtho.Converter = MyConverter4_inst
            Dim binding_Is表示顔投影 = New Binding : binding_Is表示顔投影.Source = CB_Is表示顔投影 : binding_Is表示顔投影.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is表示顔投影.Converter = MyConverter4_inst
            Dim binding_Is表示円形HP = New Binding : binding_Is表示円形HP.Source = CB_Is表示円形HP : binding_Is表示円形HP.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is表示円形HP.Converter = MyConverter4_inst
            Dim binding_Is表示除外多角形 = New Binding : binding_Is表示除外多角形.Source = CB_Is表示除外多角形 : binding_Is表示除外多角形.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is表示除外多角形.Converter = MyConverter4_inst
            Dim binding_Is表示多角形表裏反転 = New Binding : binding_Is表示多角形表裏反転.Source = CB_Is表示多角形表裏反転 : binding_Is表示多角形表裏反転.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is表示多角形表裏反転.Converter = MyConverter4_inst
            Dim binding_Is表示背景画像 = New Binding : binding_Is表示背景画像.Source = CB_Is表示背景画像 : binding_Is表示背景画像.Path = New PropertyPath(ToggleButton.IsCheckedProperty) : binding_Is表示背景画像.Converter = MyConverter4_inst

            ' Removes every previous button and divider, so a rebuild starts from an empty canvas
            ' and any state set on old buttons, such as IsEnabled, is lost.
            CV1.Children.Clear()


            ' Gap between buttons: 5% of the button size, rounded by CInt. For size 40 it is 2,
            ' making each button slot 42 pixels.
            Dim SP As Integer = CInt(GP.コマンドボタンサイズ * 0.05)
            ' Holds the x position reached at the end of each row; the largest value sets the
            ' canvas width.
            Dim 列ごと終わりすぎた現在地 As New List(Of Integer)
            Dim 左端からのx座標 As Integer = 0
            Dim 列の上端 As Integer = 0
            Dim ボタン番号 As Integer

            ' Runs exactly twice, with row tops 0 and size+SP (0 and 42 for size 40), because a
            ' step equal to the end value allows no third pass.
            For 列の上端 = 0 To GP.コマンドボタンサイズ + SP Step GP.コマンドボタンサイズ + SP

                Dim buttontext As String
                If 列の上端 = 0 Then
                    buttontext = sBB1
                Else
                    buttontext = sBB2
                End If

                左端からのx座標 = 10
                Dim objS1 As String

                For Each sBB In buttontext.Split(","c)
                    objS1 = sBB
                    objS1 = objS1.Trim                  '右、左の半角スペース取る
                    objS1 = objS1.ToLower
                    If objS1 = "bo" Then

                        '仕切り線を置く
                        Dim rect仕切り As New Border With {
                            .Width = 1,
                            .BorderThickness = New Thickness(1, 1, 1, 1),
                            .Height = GP.コマンドボタンサイズ + 2, '仕切り枠のy軸長さ＝見えるボタンと同じにする
                            .BorderBrush = Brushes.DarkRed
                        }
                        ' The 1-pixel divider sits 4 pixels into its 7-pixel slot. It starts 1
                        ' pixel above the buttons, and its height of size+2 makes it reach 1 pixel
                        ' past their bottom edge too.
                        Canvas.SetLeft(rect仕切り, length:=左端からのx座標 + 4)
                        Canvas.SetTop(rect仕切り, length:=列の上端 + SP - 1)
                        CV1.Children.Add(rect仕切り)

                        左端からのx座標 += 7                                                '仕切り枠のx軸長さ＝7

                    Else
                        ' An SP token skips straight to the x advance below without creating a
                        ' button, which leaves an empty slot.
                        If objS1 <> "sp" Then
                            ' A token that is not an integer ends this iteration early and takes
                            ' no space. A negative number parses but creates no button, while
                            ' still advancing x like SP.
                            If Not Int32.TryParse(objS1, ボタン番号) Then Continue For
                            If ボタン番号 >= 0 Then
                                Dim ボタンtooltip As String = ""
                                Dim toolb As ボタン初期設定情報class = ボタン初期設定情報(ボタン番号)
                                ' Not Default sets every BindingFlags bit, including IgnoreCase
                                ' and DeclaredOnly. The BT_ name below therefore matches
                                ' case-insensitively, finds public or non-public methods, and only
                                ' finds methods declared on the window's runtime type itself.
                                Dim 検索フラグ As Reflection.BindingFlags = Not Reflection.BindingFlags.Default
                                Dim delegateType As Type = GetType(RoutedEventHandler)


                                ' Parameter types of RoutedEventHandler.Invoke, Object and
                                ' RoutedEventArgs, so GetMethod picks the overload that fits a
                                ' click handler.
                                Dim parameterTypes As IEnumerable(Of Type) =
                                    From p In delegateType.GetMethod("Invoke").GetParameters
                                    Select p.ParameterType

                                Dim ボタン名str As String = toolb.ボタン名
                                Dim 除去後ボタン名 = ボタン名ヘッダー除去(toolb.ボタン名)
                                ' The header is removed only for names starting with p00 through
                                ' p37. Any other name keeps its header and gets an empty tooltip,
                                ' and its full name is used in the handler lookup.
                                If ボタン名str.StartsWith("p00") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "新規モデル作成"
                                ElseIf ボタン名str.StartsWith("p01") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "SVG形式で出力"
                                ElseIf ボタン名str.StartsWith("p02") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "旧版形式で名前を付けて保存"
                                ElseIf ボタン名str.StartsWith("p03") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "上書き保存"
                                ElseIf ボタン名str.StartsWith("p04") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "名前を付けて保存"
                                ElseIf ボタン名str.StartsWith("p05") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "モデルファイルのロード"
                                ElseIf ボタン名str.StartsWith("p06") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "キャンバス画像をクリップボードにコピー"
                                ElseIf ボタン名str.StartsWith("p07") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "結合（旧版形式のみ)"
                                ElseIf ボタン名str.StartsWith("p08") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "商品モデルのロード"
                                ElseIf ボタン名str.StartsWith("p09") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "システムフォルダーを開く"
                                ElseIf ボタン名str.StartsWith("p10") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "商品モデルのインストール"
                                ElseIf ボタン名str.StartsWith("p11") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "線のロック切り替え"
                                ElseIf ボタン名str.StartsWith("p12") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "線表示切り替え"
                                ElseIf ボタン名str.StartsWith("p13") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "ハンドルポイントのロック切り替え"
                                ElseIf ボタン名str.StartsWith("p14") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "ハンドルポイント表示切り替え"
                                ElseIf ボタン名str.StartsWith("p15") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "ワイヤーフレーム表示切り替え"
                                ElseIf ボタン名str.StartsWith("p16") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "Y軸で回転切り替え"
                                ElseIf ボタン名str.StartsWith("p17") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "座標軸表示切り替え"
                                ElseIf ボタン名str.StartsWith("p18") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "ハイライト使用切り替え"
                                ElseIf ボタン名str.StartsWith("p19") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "裏面表示切り替え"
                                ElseIf ボタン名str.StartsWith("p20") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "平行投影/ 透視投影"
                                ElseIf ボタン名str.StartsWith("p21") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "操作を戻す(Undo)"
                                ElseIf ボタン名str.StartsWith("p22") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "操作をやり直す(Redo)"
                                ElseIf ボタン名str.StartsWith("p23") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "モデルを横から表示"
                                ElseIf ボタン名str.StartsWith("p24") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "モデルを上から表示"
                                ElseIf ボタン名str.StartsWith("p25") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "孤立ハンドルポイント削除"
                                ElseIf ボタン名str.StartsWith("p26") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "オプション設定"
                                ElseIf ボタン名str.StartsWith("p27") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "カメラ位置ロード"
                                ElseIf ボタン名str.StartsWith("p28") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "カメラ位置セーブ"
                                ElseIf ボタン名str.StartsWith("p29") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "全体表示"
                                ElseIf ボタン名str.StartsWith("p30") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "Y軸を縦にして表示"
                                ElseIf ボタン名str.StartsWith("p31") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "円形ハンドルポイントツールボックス"
                                ElseIf ボタン名str.StartsWith("p32") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "顔投影ツールボックス"
                                ElseIf ボタン名str.StartsWith("p33") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "除外多角形管理ツールボックス"
                                ElseIf ボタン名str.StartsWith("p34") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "多角形反転管理ツールボックス"
                                ElseIf ボタン名str.StartsWith("p35") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "背景画像ツールボックス"
                                ElseIf ボタン名str.StartsWith("p36") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "線のチューブ化ツールボックス"
                                ElseIf ボタン名str.StartsWith("p37") Then
                                    ボタン名str = 除去後ボタン名
                                    ボタンtooltip = "スポイトツール　画面から色を拾い単色に設定"
                                End If

                                ' Each stripped name must match a method named BT_ plus that name
                                ' with the click-handler signature, or the delegate on the next
                                ' line cannot be created.
                                Dim method1 As Reflection.MethodInfo = Me.GetType().GetMethod(name:="BT_" & ボタン名str,
                                                                  bindingAttr:=検索フラグ, binder:=Type.DefaultBinder,
                                                                  types:=parameterTypes.ToArray, modifiers:=Nothing)
                                Dim handler1 As RoutedEventHandler = [Delegate].CreateDelegate(delegateType, Me, method1)

                                Dim ボタン = New ButtonUser1(toolb.ボタン画像ファイル名, toolb.ボタン名, handler1)

                                With ボタン
                                    .ToolTip = ボタンtooltip
                                    .Width = GP.コマンドボタンサイズ
                                    .Height = GP.コマンドボタンサイズ
                                    ' Name uses the unstripped resource name with a BT_ prefix,
                                    ' whereas the handler lookup used the stripped name.
                                    ' BT上書きセーブChgEnable finds buttons by the ending of this Name.
                                    .Name = "BT_" & toolb.ボタン名

                                    'ボタンを⽚付ける(Fade Out)
                                    If ボタン名str = "ワイヤーフレーム表示" Then .SetBinding(OpacityProperty, binding_Isワイヤーフレーム表示)
                                    ' An opacity binding is attached only when the stripped name
                                    ' equals one of these strings exactly. This comparison is
                                    ' case-sensitive, unlike the handler lookup.
                                    If ボタン名str = "線表示" Then .SetBinding(OpacityProperty, binding_Is線表示)
                                    If ボタン名str = "点表示" Then .SetBinding(OpacityProperty, binding_Is点表示)
                                    If ボタン名str = "線ロック" Then .SetBinding(OpacityProperty, binding_Is線をつかむ)
                                    If ボタン名str = "点ロック" Then .SetBinding(OpacityProperty, binding_Is点をつかむ)
                                    If ボタン名str = "y軸で回転" Then .SetBinding(OpacityProperty, binding_IsY軸回転)
                                    If ボタン名str = "座標軸表示" Then .SetBinding(OpacityProperty, binding_Is軸描画)
                                    If ボタン名str = "ハイライト" Then .SetBinding(OpacityProperty, binding_IsHighlightOn)
                                    If ボタン名str = "裏面表示" Then .SetBinding(OpacityProperty, binding_Is裏面表示)
                                    If ボタン名str = "平行投影" Then .SetBinding(OpacityProperty, binding_IsOrtho)
                                    If ボタン名str = "顔投影tb" Then .SetBinding(OpacityProperty, binding_Is表示顔投影)
                                    If ボタン名str = "円形ハンドルtb" Then .SetBinding(OpacityProperty, binding_Is表示円形HP)
                                    If ボタン名str = "除外多角形tb" Then .SetBinding(OpacityProperty, binding_Is表示除外多角形)
                                    If ボタン名str = "多角形表裏反転tb" Then .SetBinding(OpacityProperty, binding_Is表示多角形表裏反転)
                                    If ボタン名str = "背景画像tb" Then .SetBinding(OpacityProperty, binding_Is表示背景画像)

                                End With

                                ' Each button sits SP pixels inside its slot. For size 40, the
                                ' first top-row button comes after a divider, so it lands at x
                                ' 10+7+2 = 19 and y 2.
                                Canvas.SetLeft(ボタン, length:=左端からのx座標 + SP)
                                Canvas.SetTop(ボタン, length:=列の上端 + SP)
                                CV1.Children.Add(ボタン)

                            End If
                        End If
                        左端からのx座標 += GP.コマンドボタンサイズ + SP
                    End If
                Next

                列ごと終わりすぎた現在地.Add(左端からのx座標)
            Next

            ' With size 40, both rows end at x = 10 + 5*7 + 20*42 = 885, so CV1 becomes 885 + 60 +
            ' 10 = 955 pixels wide, leaving room after the last button.
            CV1.Width = 列ごと終わりすぎた現在地.Max + GP.コマンドボタンサイズ * 1.5 + 10

            ' The saved scroll position is reset before the SV1 size-changed handler is called
            ' directly with Nothing as sender and arguments, so that handler must not depend on
            ' either.
            SV1Offset = 0
            SV1_SizeChanged(Nothing, Nothing)
            ' Buttons from this build start with overwrite save disabled. Enabling it again needs
            ' another BT上書きセーブChgEnable(True) call after each rebuild.
            BT上書きセーブChgEnable(False)
            SV1.ScrollToHorizontalOffset(SV1Offset)
        End If
    End Sub

    ''' <summary>
    ''' ツールリボンの上書きセーブボタンの有効、無効(ライブラリからも呼ばれる)
    ''' </summary>
    Public Sub BT上書きセーブChgEnable(ByVal Is有効 As Boolean)
        ' Only ButtonUser1 children are checked, so dividers are skipped. The setting applies only
        ' to buttons present now; a later rebuild replaces them and disables overwrite save again.
        For Each ボタン In CV1.Children.OfType(Of ButtonUser1)()
            If ボタン.Name.EndsWith("上書きセーブ") Then ボタン.IsEnabled = Is有効
        Next
    End Sub

    ''' <summary>
    ''' オプションで変えたボタンサイズでツールリボンを作り直す(ライブラリから呼ばれる)
    ''' </summary>
    Public Sub change_ボタンサイズ()
        ツールリボン設置()
    End Sub

End Class
