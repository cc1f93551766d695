Option Strict On

Option Explicit On

Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports OpenTK.Graphics

Imports System.IO.Compression

'!!!! 作成中に変更(サプライズ)!!!!
Partial Public Class GP

    '探索系
    '材質一覧txt
    Private Shared Property textures情報txt As String
    Public Shared Property temptexフォルダー名 As String
    Public Shared Property プリミティブフォルダー名 As String
    Public Shared Property 無料モデルフォルダー名 As String

    'カーソル
    Public Shared Property cursor_loupe As Windows.Forms.Cursor
    Public Shared Property cursor_spuit As Windows.Forms.Cursor

    '裏モード専用
    Public Shared Property 裏モード移行FG As Integer

    'スパイトモード(反転中)
    Public Shared Property IsSpuitMode As Boolean

    '拡大鏡(反転中)
    Public Shared Property IsZoomKeyPushed As Boolean

    '座標編集中の円形HP(01234階層)
    Public Shared Property 座標編集中HPID As Integer
    Public Shared Property IsIn座標値編集 As Boolean

    '多角形前後スライダー値(パーツ(アニメーション)用)
    Public Shared Property getSli_多角形前後Value As Single

    'MainWindow(GUIコントロール包含)
    Public Shared Property MainWindow As Object

    'Canvas反転中
    Public Shared Property 線2D_arr As List(Of 線2D_class)
    ''' <summary>
    ''' Nothing in this class keeps the set and the two lists in step with each other.
    ''' </summary>
    Public Shared Property ハンドルポイントHS As HashSet(Of ハンドルポイントclass)
    Public Shared Property ハンドルポイント As List(Of ハンドルポイントclass)
    ''' <summary>
    ''' Assigning a list here shares the same list object with its source, so edits through
    ''' either name change both.
    ''' </summary>
    Public Shared Property ハンドルポイントclone As List(Of ハンドルポイントclass)

    '多角形アニメーション専用
    Public Shared Property 除外多角形hash As List(Of String)

    '保存データ
    'ログデータ
    Public Shared Property ログファイル As List(Of String)

    '(GUI上の)メインウィンドウ
    ''' <summary>roamingフォルダー名_元 = vendor.example\ぷりスカ2</summary>
    Public Const roamingフォルダー名_元 As String = "vendor.example\ぷりスカ2"
    Public Shared Property Reg_key As String
    Public Shared Property roamingフォルダー名 As String
    ''' <summary>
    ''' WPF controls may only be accessed from the thread that created them, so these references
    ''' are for code running on the UI thread.
    ''' </summary>
    Public Shared Property MainW_grid1 As Windows.Controls.Grid
    Public Shared Property MainW_canvas1 As Windows.Forms.Integration.WindowsFormsHost

    Public Shared Property MainW_CB_IsOrtho As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is軸描画 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is光源表示 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Isマーク線のみ点表示 As Windows.Controls.CheckBox

    Public Shared Property MainW_CB_Isワイヤーフレーム表示 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is点表示 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is点をつかむ As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is線をつかむ As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is線表示 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is裏面表示 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_IsHighlightOn As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Isメッシュ描画 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_多角形検索高速化 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示円形HP As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示多角形表裏反転 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示背景画像 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示除外多角形 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示顔投影 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ショートカットキー As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ブロック変形 As Windows.Controls.CheckBox
    Public Shared Property MainW_CB_Is表示ブロック編集 As Windows.Controls.CheckBox
    Public Shared Property MainW_座標値編集 As Windows.Controls.TextBox
    Public Shared Property MainW_IM_テクスチャーサンプル As Windows.Controls.Image
    ''' <summary>
    ''' Slider.Value is a Double, so moving it into the Single properties below needs an
    ''' explicit conversion under Option Strict On, and precision is lost.
    ''' </summary>
    Public Shared Property MainW_slider_zoom As Windows.Controls.Slider
    Public Shared Property MainW_sli_fovy As Windows.Controls.Slider
    Public Shared Property MainW_sli_揺さぶり回転 As Windows.Controls.Slider
    Public Shared Property Mainw_sli_CamX As Windows.Controls.Slider
    Public Shared Property Mainw_sli_CamY As Windows.Controls.Slider
    Public Shared Property MainW_BT_Del選択 As Windows.Controls.Button
    Public Shared Property MainW_LB1 As Windows.Controls.Label
    Public Shared Property MainW_LB背景画像表示中注意1 As Windows.Controls.Label
    Public Shared Property MainW_LB_テクスチャー番号 As Windows.Controls.Label
    Public Shared Property MainW_LB14 As Windows.Controls.MenuItem
    Public Shared Property MainW_LB3 As Windows.Controls.Label
    Public Shared Property MainW_LB性能限界情報 As Windows.Controls.Label
    Public Shared Property MainW_TB_視点 As Windows.Controls.TextBlock
    Public Shared Property MainW_TB_単色サンプル As Windows.Controls.TextBox
    Public Shared Property MainW_RB_塗りつぶし選択1 As Windows.Controls.RadioButton
    Public Shared Property MainW_RB_塗りつぶし選択2 As Windows.Controls.RadioButton
    Public Shared Property MainW_BO_単色サンプル As Windows.Controls.Border

    Public Shared Property MainW_glHost As Windows.Forms.Integration.WindowsFormsHost

    '揺さぶり回転
    Public Shared Property MainW_Disable_slider_ValueChanged As Boolean
    Public Shared Property MainW_slider_揺さぶり回転v As Single      '揺さぶり回転角速度
    Public Shared Property MainW_カメラ左右角度old As Single
    Public Shared Property MainW_カメラ上下角度old As Single

    Public Shared Property コマンドボタンサイズ As Integer
    ''' <summary>
    ''' GL calls made for this control act on its context only while that context is current on
    ''' the calling thread.
    ''' </summary>
    Public Shared Property glc As OpenTK.GLControl

    '操作モード
    Public Shared Property 操作モード As Integer
    Public Shared Property 選択中テクスチャー As Integer
    ''' <summary>
    ''' 選択中がテクスチャなら True 背景画像ならFalse
    ''' </summary>
    ''' <returns></returns>
    Public Shared Property 選択中TexOrPict As Boolean

    '単色用カラーブラシ
    Public Shared Property _多角形単色 As Windows.Media.SolidColorBrush

    'ショートカット選択中テクスチャー
    Public Shared Property 登録テクスチャー As List(Of Tuple(Of Integer, String, Boolean, Single))
    ''' <summary>
    ''' Tuple items are read-only, so changing one registration means replacing the whole tuple
    ''' in the list.
    ''' </summary>
    Public Shared Property 登録テクスチャー_カバー As List(Of Tuple(Of Integer, String, Boolean, Single))
    ''' <summary>
    ''' Adding a number that is already present leaves the set unchanged.
    ''' </summary>
    Public Shared Property 登録テクスチャー_カバー非表示要素 As HashSet(Of Integer)

    '背景画像
    Public Shared Property 背景テクスチャー番号 As Integer

    'ログファイル char動作情報を含める
    Public Shared Property 直線描画用端点座標 As List(Of Point3DUser)
    Public Shared Property 追従ポイント As Point3DUser

    Public Shared Property 最後にクリックされた点 As Integer

    '--カメラワーク系--
    'カメラ位置違いエラー表示
    Public Shared Property カメラ位置_const As Object
    Public Shared Property カメラ位置_private As Point3DUser

    ''''ポジション
    Public Shared Property 注視点 As Point3DUser

    'ズーム(視点操作)
    ''' <summary>最大128</summary>
    Public Shared Property 表示倍率 As Single
    ''' <summary>
    ''' Public Const values are copied into calling code at build time, so a new value takes
    ''' effect only where that code is rebuilt.
    ''' </summary>
    Public Const const接近倍率変化度 As Single = 1.3F
    ''' <summary>拡大率変更時の視点座標と注視点間の距離の比率の基準値 ズームのリセット(変更)時に0になる</summary>
    Public Shared Property ズーム時距離初期値 As Single  'ズームフォーカスと_ズーム時距離初期値と倍率計算速度で拡大率リセット直後の速度が決まる

    'パース(Perspective)視錐台平行移動(視点操作)
    Public Shared Property 光源位置 As Point3DUser
    ''' <summary>
    ''' Windows.Point is a structure returned by value, so one coordinate cannot be assigned
    ''' through the property. A whole new Point has to be assigned.
    ''' </summary>
    Public Shared Property 光源移動距離 As Windows.Point
    Public Shared Property _pan As Windows.Point

    'glc.Context.versionInfo--->は情報の羅列
    'バージョン情報取得
    Public Shared Property グラフィックボードタイプ As Integer

    ''' <summary>
    ''' Until set these hold 0, which GL treats as no program, so using one before the shaders
    ''' are built draws nothing instead of raising an error here.
    ''' </summary>
    Public Shared Property shaderProg As Integer
    Public Shared Property shaderProg_LineObj破線 As Integer
    Public Shared Property TestshaderProg_球 As Integer
    Public Shared Property shaderProg_2DTexture As Integer

    Public Shared Property shaderProg_三角形曲面 As Integer
    Public Shared Property shaderProg_四角形曲面 As Integer

    Public Shared Property shaderProg_三四角形1 As Integer

    Public Shared Property shaderProg_Circle As Integer
    Public Shared Property shaderProg_LineObj As Integer
    Public Shared Property shaderProg_三角形ポリゴン As Integer
    Public Shared Property shaderProg_Tess曲線 As Integer
    Public Shared Property shaderProg_直線破線3d As Integer

    Public Shared Property shaderProg__エルミート曲線 As Integer

    'defineData
    Public Shared Property AttribLocation_pos2 As Integer
    ''' <summary>
    ''' Integer defaults to 0, which is a valid GL attribute location, so an attribute never
    ''' looked up cannot be told apart from location 0. GL reports a missing attribute as -1.
    ''' </summary>
    Public Shared Property AttribLocation_頂点 As Integer
    Public Shared Property AttribLocation_頂点2 As Integer 'LineObj

    Public Shared Property AttribLocation_vec1 As Integer
    Public Shared Property AttribLocation_vec2 As Integer
    Public Shared Property AttribLocation_分割数 As Integer
    Public Shared Property AttribLocation_uv As Integer
    Public Shared Property AttribLocation_color As Integer
    Public Shared Property AttribLocation_various As Integer
    Public Shared Property AttribLocation_various2 As Integer
    Public Shared Property AttribLocation_半径 As Integer

    Public Shared Property AttribLocation_テクスチャーxy As Integer
    Public Shared Property AttribLocation_normal As Integer

    Public Shared Property ハンドルポイント最大数 As Integer
    Public Shared Property 線最大数 As Integer

    'テクスチャ―ユニット数
    Public Const OpenGL_最大テクスチャー数限界値 As Integer = 64
    Public Shared Property OpenGL_最大テクスチャー数 As Integer
    Public Shared Property OpenGL_バージョン情報 As Single
    Public Shared Property Mat4_Viewport As Integer()
    Public Shared Property Mat4_viewProjection As Matrix4
    ''' <summary>
    ''' Matrix4 is a structure whose default is all zeros, not identity, so a matrix read before
    ''' it is first computed maps every vertex to the origin.
    ''' </summary>
    Public Shared Property projectionMatrix As Matrix4

    'パース(Perspective)
    ''' <summary>パースペクティブ幅を高さからの比率で決める</summary>
    Public Shared Property Perspective縦横比率 As Single
    Public Const PerspectiveFovy初期値 As Single = 1.245F  'パースペクティブの視野角
    Public Shared Property PerspectiveFovy As Single '視野角
    ''' <summary>平行表示での視体積の幅</summary>
    Public Shared Property Ortho視体積幅 As Single
    ''' <summary>平行表示での視体積の高さ</summary>
    Public Shared Property Ortho視体積高さ As Single

    '描画速度フレーム毎の時間
    Public Shared Property 描画速度fps As Double

    'ラバーバンドボックス
    Public Shared Property v_position_g As Single()
    ''' <summary>
    ''' Arrays are reference types, so assigning v_position_g here shares one array, and later
    ''' edits to it show through. A snapshot taken at drag start needs a separate copy.
    ''' </summary>
    Public Shared Property v_position_g_ドラッグ開始時 As Single()
    Public Shared Property v_uv_g As Single()
    Public Shared Property 顔投影TB As 顔投影ToolBox
    Public Shared Property 多角形反転管理TB As 多角形反転管理ToolBox
    Public Shared Property 多角形解除TB As 多角形解除ToolBox
    Public Shared Property 円形HPTB As 円形HPToolBox
    Public Shared Property 背景画像TB As 背景画像ToolBox
    Public Shared Property ブロック変形TB As ブロック変形ToolBox
    Public Shared Property テクスチャー編集TB As テクスチャー編集ToolBox
    Public Shared Property ショートカットキー表示TB As ショートカットキー表示ToolBox
    Public Shared Property テクスチャー選択TB As テクスチャー選択ToolBox
    Public Shared Property char選択TB As char選択ToolBox
    Public Shared Property SVG出力TB As SVG出力ToolBox
    Public Shared Property 線チューブ化TB As 線チューブ化ToolBox
    Public Shared Property ログ表示TB As ログ表示ToolBox
    Public Shared Property オプションTB As オプションToolBox

    '美しい角度用
    ''' <summary>カメラ初期配置で画面上方向に対応する世界座標での方向</summary>
    Public Shared Property 垂直方向ベクトル As Point3DUser
    ''' <summary>カメラ初期配置で画面右方向に対応する世界座標での方向</summary>
    Public Shared Property 水平方向ベクトル As Point3DUser

    'ブロック選択
    Public Shared Property ブロック選択移動 As Boolean
    Public Shared Property ブロック選択重心 As Point3DUser
    Public Shared Property ブロック選択された点 As HashSet(Of Integer)

    Public Shared Property glControl_Load_戻り値 As Integer

    Public Shared Property IsResize完了 As Boolean
    Public Shared Property IsOnResize As Boolean
    Public Shared Property 破線描画用線座標 As List(Of Windows.Point)
    Public Shared Property Is選択範囲選択中 As Boolean

    Public Shared Property 追加線起点HP As Integer
    ''' <summary>
    ''' System.Drawing.Point is also a structure. Both start at (0, 0) and can only be replaced
    ''' as a whole through these properties.
    ''' </summary>
    Public Shared Property マウスポイント_前 As System.Drawing.Point
    Public Shared Property マウスポイント0 As System.Drawing.Point

    '点ハイライト表示
    Public Shared Property 点ハイライト表示集合 As List(Of Tuple(Of Point3DUser, Integer))

    ''' <summary>
    ''' A List accepts the same path twice and is searched item by item. Nothing here prevents
    ''' duplicate entries.
    ''' </summary>
    Public Shared Property テクスチャー画像キャッシュ As List(Of Tuple(Of String, Windows.Media.Imaging.BitmapImage))

    ''' <summary>
    ''' This is typed as Object, so with Option Strict On every use needs an explicit conversion
    ''' to its real type.
    ''' </summary>
    Public Shared Property 表示状態記号 As Object  'Vertexシェーダーとフラグメントシェーダーへのスイッチ

End Class
