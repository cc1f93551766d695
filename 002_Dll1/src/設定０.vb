Option Explicit On
Option Infer On
Imports System.Windows.Media

''' <summary>
''' Shared defaults (const-prefixed) and current values initialised from them when the type
''' initialises; the current values are the ones edited at run time.
''' </summary>
Public Class 設定０

    ''' <summary>
    ''' Only step 1 of getブロックtoコマンドボタンサイズ uses this minimum; steps 2 to 5 are literals. Raising it
    ''' to 50 would make step 1 match step 3.
    ''' </summary>
    Public Const constコマンドボタンサイズmin As Integer = 40
    '#####################################
    'デフォルト設定用
    Public Shared Property constモデル線_表示色 As SolidColorBrush = Brushes.Blue
    ''' <summary>
    ''' These defaults are settable Shared properties rather than Const, so code can replace them at
    ''' run time.
    ''' </summary>
    Public Shared Property const補助線_表示色 As SolidColorBrush = Brushes.Salmon
    Public Shared Property constCanvas背景色 As SolidColorBrush = Brushes.AntiqueWhite

    Public Shared Property constHP色 As SolidColorBrush = Brushes.Black '#FF000000
    Public Shared Property constHPハイライト色 As SolidColorBrush = Brushes.Aqua
    Public Shared Property const円形HP連結色 As SolidColorBrush = Brushes.DeepPink

    Public Shared Property constSVG実線表示色 As SolidColorBrush = Brushes.Brown
    Public Shared Property constSVG補助線表示色 As SolidColorBrush = Brushes.Salmon
    Public Shared Property constSVG実線出力色 As SolidColorBrush = Brushes.Black
    Public Shared Property constSVG補助線出力色 As SolidColorBrush = Brushes.SlateGray

    ''' <summary>
    ''' These have no As clause, so they are Object properties holding Integer slider steps 1 to 5;
    ''' the current values below convert them with CInt.
    ''' </summary>
    Public Shared Property constブロックctrl_ボタンサイズ5分割値 = 1
    ''' <summary>
    ''' With these defaults, the mapping functions below give a button size of 40, a movement
    ''' sensitivity of 1.25 and an opacity of 0.8.
    ''' </summary>
    Public Shared Property constブロックctrl_移動感度5分割値 = 3
    Public Shared Property constブロックctrl_不透明度5分割値 = 4
    '#####################################

    '#####################################
    ' Windowサイズ記憶
    Public Shared Property 背景画像TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    ''' <summary>
    ''' With no As clause, these are Object properties, so members of Windowサイズ記憶 are reached
    ''' through late binding.
    ''' </summary>
    Public Shared Property 多角形解除TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property ブロック変形TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property 多角形反転管理TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property テクスチャー編集TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property 円形HPTBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)

    Public Shared Property 顔投影TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property ショートカットキー表示TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    ''' <summary>
    ''' These two pass a fifth zero argument, unlike the other window records, which pass four.
    ''' </summary>
    Public Shared Property テクスチャー選択TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0, 0)
    Public Shared Property char選択TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0, 0)
    Public Shared Property 線チューブ化TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property ログ表示TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property SVG出力TBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)
    Public Shared Property オプションTBサイズ記憶 = New Windowサイズ記憶(0, 0, 0, 0)


    '#####################################

    '▽起動後の値
    Public Shared Property 背景色 As SolidColorBrush = constCanvas背景色

    ''' <summary>
    ''' Shared property initialisers run in declaration order, so these current values must stay
    ''' below the defaults they read; moved above them, they would start as Nothing. Each current
    ''' value starts as the same brush object as its default, and later reassigning a default does
    ''' not change a current value already set.
    ''' </summary>
    Public Shared Property SVG実線表示色 As SolidColorBrush = constSVG実線表示色
    Public Shared Property SVG補助線表示色 As SolidColorBrush = constSVG補助線表示色
    Public Shared Property SVG実線出力色 As SolidColorBrush = constSVG実線出力色
    Public Shared Property SVG補助線出力色 As SolidColorBrush = constSVG補助線出力色

    ''' <summary>
    ''' Line colours follow the same rule: each starts from its default and is what gets edited
    ''' after startup.
    ''' </summary>
    Public Shared Property モデル線_表示色 As SolidColorBrush = constモデル線_表示色
    Public Shared Property 補助線_表示色 As SolidColorBrush = const補助線_表示色

    Public Shared Property HP色 As SolidColorBrush = constHP色
    Public Shared Property HPハイライト色 As SolidColorBrush = constHPハイライト色
    Public Shared Property 円形HP連結線色 As SolidColorBrush = const円形HP連結色

    ''' <summary>
    ''' False keeps the wheel in its unreversed direction.
    ''' </summary>
    Public Shared Property マウスホイール向き反転 As Boolean = False

    ''' <summary>
    ''' Display thickness starts at 1 and output thickness at 2, for both solid and auxiliary SVG
    ''' lines.
    ''' </summary>
    Public Shared Property SVG実線太さ As Integer = 1
    Public Shared Property SVG補助線太さ As Integer = 1
    Public Shared Property SVG実線出力太さ As Integer = 2
    Public Shared Property SVG補助線出力太さ As Integer = 2

    ''' <summary>
    ''' If a default held Nothing when this runs, CInt would give 0, and 0 maps to the Case Else
    ''' branch, the largest value. A non-numeric default would instead make CInt throw during type
    ''' initialisation.
    ''' </summary>
    Public Shared Property ブロックctrl_ボタンサイズ5分割値 As Integer = CInt(constブロックctrl_ボタンサイズ5分割値)
    Public Shared Property ブロックctrl_移動感度5分割値 As Integer = CInt(constブロックctrl_移動感度5分割値)
    Public Shared Property ブロックctrl_不透明度5分割値 As Integer = CInt(constブロックctrl_不透明度5分割値)


    '－－－－－－－－－－－－－－－－－－－
    Public Shared Function getブロックtoコマンドボタンサイズ(v As Integer) As Integer '5分割
        ' Any v outside 1 to 4, including 0 or negative, falls to the largest size, 60.
        Select Case v
        Case 1
            ' Sizes rise by 5 per step from the minimum: 40, 45, 50, 55, 60.
            Return constコマンドボタンサイズmin
        ' The steps are literals rather than offsets from the minimum, so they stay ordered only
        ' while the minimum is below 45.
        Case 2
            Return 45
        Case 3
            Return 50
        Case 4
            Return 55
        Case Else
            Return 60
        End Select
    End Function

    '－－－－－－－－－－－－－－－－－－－
    Public Shared Function getブロックto移動感度(v As Integer) As Single '5分割
        ' Any v outside 1 to 4, such as 0 or 6, gives the top sensitivity, 2.0.
        Select Case v
        Case 1
            ' Steps of about 0.375 from 0.5 to 2.0, rounded, so 0.875 becomes 0.88.
            Return 0.5F
        Case 2
            Return 0.88F
        Case 3
            Return 1.25F
        Case 4
            Return 1.63F
        Case Else
            Return 2.0F
        End Select
    End Function

    '－－－－－－－－－－－－－－－－－－－
    Public Shared Function getブロックto不透明度(v As Integer) As Single '5分割
        ' The lowest result is 0.2, at step 1, and no input gives 0.
        Select Case v
        Case 1
            ' Steps of 0.2, and out-of-range input gives full opacity.
            Return 0.2F
        Case 2
            Return 0.4F
        Case 3
            Return 0.6F
        Case 4
            Return 0.8F
        Case Else
            Return 1.0F
        End Select
    End Function


End Class
