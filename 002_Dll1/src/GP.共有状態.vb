' Holds the shared state of GP that the rest of the program reads and writes: folder-name
' suffixes, cursors, edit-mode flags, handle-point lists, texture registration lists, and camera,
' zoom, light and pan settings. It also keeps references to the main window's controls. These
' start as Nothing and must be assigned before the setters of 多角形単色 and カメラ位置 run, because those
' setters write straight into labels, borders and text boxes. Shared initializers run top to
' bottom when GP is first touched, so a value that reads another, like カメラ位置_private, depends on
' its place in the file.
Imports OpenTK
Imports System.Windows
Imports System.Math
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls
Imports OpenTK.Graphics.OpenGL
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.Windows.Ink
Imports System.Windows.Media.Media3D
Imports System.Drawing.Imaging
Imports System.Windows.Media.TextFormatting
Imports System.Xml.Serialization
Imports System.Windows.Threading

Partial Public Class GP

    '探索系
    '材質一覧txt
    ''' <summary>
    ''' These names each begin with a backslash, and that separator is part of the stored value.
    ''' </summary>
    Public Shared Property textures情報txt() As String = "\textures.txt"
    ''' <summary>
    ''' Each value is rooted, so passing it as the second argument of Path.Combine would drop the
    ''' base path and return only the suffix. Joining by plain concatenation, as in base &amp;
    ''' temptexフォルダー名, keeps both parts with one separator.
    ''' </summary>
    Public Shared Property temptexフォルダー名() As String = "\temptexture"
    Public Shared Property プリミティブフォルダー名() As String = "\プリミティブ"
    Public Shared Property 無料モデルフォルダー名() As String = "\models"
    'カーソル
    Public Shared Property cursor_loupe As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Neither cursor has an initializer, so both are Nothing until something assigns them.
    ''' </summary>
    Public Shared Property cursor_spuit As System.Windows.Forms.Cursor
    '裏モード専用
    Public Shared Property 裏モード移行FG As Integer = 0
    'スパイトモード(反転中)
    Public Shared Property IsSpuitMode As Boolean = False
    '拡大鏡(反転中)
    Public Shared Property IsZoomKeyPushed As Boolean = False
    '座標編集中の円形HP(01234階層)
    Public Shared Property 座標編集中HPID As Integer = -1
    ''' <summary>
    ''' Both start in their idle values, -1 and False, and nothing in this class changes them.
    ''' </summary>
    Public Shared Property IsIn座標値編集 As Boolean = False
    '多角形前後スライダー値(パーツ(アニメーション)用)
    Public Shared Property getSli_多角形前後Value() As Single
    'MainWindow(GUIコントロール包含)
    ''' <summary>
    ''' MainWindow_Closingがツールボックスを閉じる間True。それ以外でタイトルバーから閉じたツールボックスは非表示になる
    ''' </summary>
    Public Shared Property Is終了処理中 As Boolean = False
    Public Shared Property MainWindow As Object '本体ウインドへの参照(メインスレッドで作成した本体ウインドの参照を別スレッドのウインドから呼ぶと例外エラーになることがあるので)
    'Canvas反転中
    Public Shared Property 線2D_arr As New List(Of 線2D_class)
    ''' <summary>
    ''' The HashSet gives fast membership tests and holds each point once. The List beside it keeps
    ''' insertion order and may hold the same point more than once.
    ''' </summary>
    Public Shared Property ハンドルポイントHS As New HashSet(Of ハンドルポイントclass)
    Public Shared Property ハンドルポイント As New List(Of ハンドルポイントclass)
    ''' <summary>
    ''' Filled separately from ハンドルポイント so that later edits to the working list leave these copies
    ''' untouched.
    ''' </summary>
    Public Shared Property ハンドルポイントclone As New List(Of ハンドルポイントclass) '元の値を保持する為にコーンをDBから作る場合に使用
    '多角形アニメーション専用
    Public Shared Property 除外多角形hash As New List(Of String) '除外多角形を入れる
    '保存データ
    'ログデータ
    Public Shared Property ログファイル As New List(Of String)
    ''' <summary>
    ''' A relative subkey path with no leading backslash, in the form RegistryKey.OpenSubKey and
    ''' CreateSubKey expect beneath a root key.
    ''' </summary>
    Public Shared Property Reg_key() As String = "Software\maker.example\ぷりスカ2"
    Public Shared Property roamingフォルダー名() As String
    ''' <summary>
    ''' This and every following MainW_ reference has no initializer and stays Nothing until the
    ''' main window assigns it. Code that reaches one earlier throws a NullReferenceException.
    ''' </summary>
    Public Shared Property MainW_grid1() As System.Windows.Controls.Grid
    Public Shared Property MainW_canvas1() As System.Windows.Forms.Integration.WindowsFormsHost
    Public Shared Property MainW_CB_IsOrtho() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is軸描画() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is光源表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Isマーク線のみ点表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Isワイヤーフレーム表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is点表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is点をつかむ() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is線をつかむ() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is線表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is裏面表示() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_IsHighlightOn() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Isメッシュ描画() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_多角形検索高速化() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示円形HP() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示多角形表裏反転() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示背景画像() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示除外多角形() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示顔投影() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ショートカットキー() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ブロック変形() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ブロック編集() As System.Windows.Controls.CheckBox
    Public Shared Property MainW_座標値編集() As System.Windows.Controls.TextBox
    Public Shared Property MainW_IM_テクスチャーサンプル() As System.Windows.Controls.Image
    Public Shared Property MainW_slider_zoom() As System.Windows.Controls.Slider
    Public Shared Property MainW_sli_fovy() As System.Windows.Controls.Slider
    Public Shared Property MainW_sli_揺さぶり回転() As System.Windows.Controls.Slider
    Public Shared Property Mainw_sli_CamX() As System.Windows.Controls.Slider
    Public Shared Property Mainw_sli_CamY() As System.Windows.Controls.Slider
    Public Shared Property MainW_BT_Del選択() As System.Windows.Controls.Button
    Public Shared Property MainW_LB1() As System.Windows.Controls.Label
    Public Shared Property MainW_LB背景画像表示中注意1() As System.Windows.Controls.Label
    Public Shared Property MainW_LB_テクスチャー番号() As System.Windows.Controls.Label
    Public Shared Property MainW_LB14() As System.Windows.Controls.MenuItem
    Public Shared Property MainW_LB3() As System.Windows.Controls.Label
    Public Shared Property MainW_LB性能限界情報() As System.Windows.Controls.Label
    Public Shared Property MainW_TB_視点() As System.Windows.Controls.TextBlock
    Public Shared Property MainW_TB_単色サンプル() As System.Windows.Controls.TextBox
    Public Shared Property MainW_RB_塗りつぶし選択1() As System.Windows.Controls.RadioButton
    Public Shared Property MainW_RB_塗りつぶし選択2() As System.Windows.Controls.RadioButton
    Public Shared Property MainW_BO_単色サンプル() As System.Windows.Controls.Border
    Public Shared Property MainW_glHost() As System.Windows.Forms.Integration.WindowsFormsHost
    '揺さぶり回転
    Public Shared Property MainW_Disable_slider_ValueChanged() As Boolean
    ''' <summary>
    ''' Starts at 0, so the shake rotation has no speed until a value is set.
    ''' </summary>
    Public Shared Property MainW_slider_揺さぶり回転v As Single = 0  '揺さぶり回転角速度
    ''' <summary>
    ''' Neither old angle has an initializer, so both read 0 until first stored.
    ''' </summary>
    Public Shared Property MainW_カメラ左右角度old As Single
    Public Shared Property MainW_カメラ上下角度old As Single

    Public Shared Property コマンドボタンサイズ As Integer = 40
    ''' <summary>
    ''' As a Shared property initializer, this GLControl is constructed when GP is first accessed.
    ''' That happens on whichever thread touches GP first.
    ''' GL calls made for this control act on its context only while that context is current on
    ''' the calling thread.
    ''' </summary>
    Public Shared Property glc As New OpenTK.GLControl
    '操作モード
    ''' <summary>
    ''' 0:視点移動モード
    ''' 3:全てのXY平面が操作対象
    ''' 13:多角形編集モード
    ''' 14:多角形削除モード
    ''' </summary>
    Public Shared Property 操作モード As Integer = 0
    Public Shared Property 選択中テクスチャー As Integer = 0
    ''' <summary>
    ''' 選択中がテクスチャなら True 背景画像ならFalse
    ''' </summary>
    ''' <returns></returns>
    Public Shared Property 選択中TexOrPict As Boolean = True 'テクスチャー選択中はTrue 画像選択中はFalse
    '単色用カラーブラシ
    ''' <summary>
    ''' 多角形の単色色設定(サンプルテクスチャー用)
    ''' </summary>
    Private Shared Property _多角形単色 As SolidColorBrush = Brushes.Gray
    ''' <summary>
    ''' The Get returns the backing field as it is. The Set stores the brush first and then pushes
    ''' it to three places: the editor's BO_1 background, the sample border and the sample text box.
    ''' If any of those targets is still Nothing, the field has already changed before the
    ''' exception. The initial Gray is assigned to the backing field, not through this setter, so
    ''' the UI shows nothing until the first assignment.
    ''' </summary>
    Public Shared Property 多角形単色 As SolidColorBrush
        Get
            Return _多角形単色
        End Get
        Set(ByVal colorに変えたい色 As SolidColorBrush)
            _多角形単色 = colorに変えたい色
            テクスチャー編集TB.BO_1.Background = colorに変えたい色
            MainW_BO_単色サンプル.Background = colorに変えたい色
            ' SolidColorBrush.ToString gives the colour as #AARRGGBB, so the default gray appears
            ' as #FF808080.
            MainW_TB_単色サンプル.Text = colorに変えたい色.ToString
        End Set
    End Property
    'ショートカット選択中テクスチャー
    ''' <summary>
    ''' テクスチャーまたはカラーを管理する
    ''' </summary>
    Public Shared Property 登録テクスチャー As New List(Of Tuple(Of Integer, String, Boolean, Single))
    'integer:テクスチャーID 　string:ファイル名 Boolean:リフレクションFG Single:リフレクターレベル
    'フレーム内に登録されているテクスチャーを登録する登録後フレーム内のテクスチャーは全てこのリストの同じインデックス位置のテクスチャーを含む配列が使用される？

    ''' <summary>
    ''' カバー用で使用済のテクスチャー及び単色等を管理する 
    ''' Tuple items are read-only, so changing one registration means replacing the whole tuple
    ''' in the list.
    ''' </summary>
    Public Shared Property 登録テクスチャー_カバー As New List(Of Tuple(Of Integer, String, Boolean, Single))
    'integer:テクスチャーID 　string:ファイル名 Boolean:リフレクションFG Single:リフレクターレベル

    Public Shared Property 登録テクスチャー_カバー非表示要素 As New HashSet(Of Integer)

    '背景画像
    Public Shared Property 背景テクスチャー番号 As Integer = 0

    'ログファイル char動作情報を含める
    ''' <summary>
    ''' 多角形描画時直線描画用端点座標        '直線のモードが線以外の場合は使用しないこと(データが前回のデータが残っている為直線モード中はココにデータを新規追加は不可)
    ''' </summary>
    Public Shared Property 直線描画用端点座標 As New List(Of Point3DUser)
    ''' <summary>
    ''' 画面上マウス追従座標、vertex座標系、ワールド座標系
    ''' </summary>
    Public Shared Property 追従ポイント As New Point3DUser(0, 0, 0)
    ''' <summary>
    ''' Starts at -1 and is not changed in this class.
    ''' </summary>
    Public Shared Property 最後にクリックされた点 As Integer = -1
    '--カメラワーク系--
    'カメラ位置違いエラー表示
    ''' <summary>
    ''' アクセスPGで設定された値(私が自由に動かす値)
    ''' </summary>
    Public Shared Property カメラ位置_const As Object = New Point3DUser(100, 0, 0)
    ''' <summary>
    ''' Reads カメラ位置_const, which is declared above and so is already set. Initialising the backing
    ''' field rather than カメラ位置 keeps カメラ位置表示 from running during type initialisation, while
    ''' MainW_LB1 is still Nothing.
    ''' </summary>
    Public Shared Property カメラ位置_private As Point3DUser = カメラ位置_const
    ''' <summary>
    ''' Every assignment refreshes the label, even when the same point is assigned again.
    ''' </summary>
    Public Shared Property カメラ位置 As Point3DUser
        Get
            Return カメラ位置_private
        End Get
        Set(value As Point3DUser)
            カメラ位置_private = value
            カメラ位置表示()
        End Set
    End Property
    ''' <summary>
    ''' Builds the status text from カメラ位置, 注視点, カメラ距離() and 表示倍率. Only the setter of カメラ位置 calls it
    ''' in this class, so changing 注視点 or 表示倍率 alone leaves the label stale until it is called.
    ''' </summary>
    Public Shared Sub カメラ位置表示()
        ' While element 2 of Mat4_Viewport is 0, the label keeps whatever text it last showed.
        If Mat4_Viewport(2) = 0 Then Exit Sub '負荷軽減の為サイズ0である場合は処理しない
        ' F2 rounds to two decimals, so a distance of 28.456 and a zoom of 1.0 show as 28.46 and
        ' 1.00.
        MainW_LB1.Content = String.Format("視点:({0}) 注視点:({1}) 視点距離:{2:F2} 表示倍率:{3:F2}", カメラ位置.ToString, GP.注視点.ToString, カメラ距離(), 表示倍率)
    End Sub
    ''''ポジション
    Public Shared Property 注視点 As New Point3DUser(0, 0, 0) 'アクセスPGで設定された値(私が自由に動かす値)

    'ズーム(視点操作)
    ''' <summary>最大128</summary>
    Public Shared Property 表示倍率 As Single = 1.0  'ズームの、乗数、1.03なら１回クリック当たり3％大きくなる(基準は直交投影の時10㎜が4cmに表示される大きさ)

    ''' <summary>拡大率変更時の視点座標と注視点間の距離の比率の基準値 ズームのリセット(変更)時に0になる</summary>
    Public Shared Property ズーム時距離初期値 As Single = 28  'ズームフォーカスと_ズーム時距離初期値と倍率計算速度で拡大率リセット直後の速度が決まる

    'パース(Perspective)視錐台平行移動(視点操作)
    ''' <summary>
    ''' 光が当る位置(注視点からの相対座標)
    ''' </summary>
    Public Shared Property 光源位置 As Point3DUser = New Point3DUser(200, 60, 0)
    ''' <summary>
    ''' Point here is System.Windows.Point, with Double coordinates.
    ''' </summary>
    Public Shared Property 光源移動距離 As Point    ' 光源移動中のマウス移動距離

    Private Shared Property _pan As Point = New Point(0, 0)
    ''' <summary>
    ''' A plain pass-through with no side effect, unlike カメラ位置. Point is a structure, so the getter
    ''' returns a copy. Changing one coordinate therefore means assigning a whole new Point, as in
    ''' pan = New Point(x, pan.Y).
    ''' </summary>
    Public Shared Property pan As Point
        Get
            Return _pan            'ドラッグ(横)
        End Get
        Set(ByVal 値 As Point)
            _pan = 値 'スライドの場合はここにも移動するピクセル数をセット
        End Set
    End Property
    'glc.Context.versionInfo--->は情報の羅列
    'バージョン情報取得
    ''' <summary>
    ''' OpenGLバージョン取得後に初期化されるFG,1:初期化済 0:未初期化
    ''' </summary>
    Public Shared Property グラフィックボードタイプ As Integer = 0

End Class
