' Holds the editor's process-wide state as shared properties of GP: shader program handles, vertex
' attribute locations, view and projection values, rubber-band box geometry, tool window
' references, block selection, mouse positions and a texture image cache. It also provides helpers
' that use that state. The handle point helpers keep the ハンドルポイント list and the ハンドルポイントHS set in
' step, and keep each item's index equal to its list position. Other helpers clamp tool windows to
' the work area, format colours, delete unlocked temporary files, load and cache thumbnails, and
' bind textures only within a checked unit range. The right-click builders pass label and delegate
' pairs to ListBox_Custom.init.
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Math
Imports System.Windows.Threading
Imports System.Drawing
Imports OpenTK
Imports OpenTK.Graphics.OpenGL

Partial Public Class GP

    Private Shared _shaderProg As Integer = -1
    ''' <summary>
    ''' These shader program handles start at -1, meaning not built yet: glControl_Load builds a program
    ''' only while its handle is negative.
    ''' </summary>
    Public Shared Property shaderProg As Integer
        Get
            Return _shaderProg
        End Get
        Set(value As Integer)
            _shaderProg = value
        End Set
    End Property

    Private Shared _shaderProg_LineObj破線 As Integer = -1
    Public Shared Property shaderProg_LineObj破線 As Integer
        Get
            Return _shaderProg_LineObj破線
        End Get
        Set(value As Integer)
            _shaderProg_LineObj破線 = value
        End Set
    End Property

    Private Shared _shaderProg_球 As Integer = -1
    Public Shared Property shaderProg_球 As Integer
        Get
            Return _shaderProg_球
        End Get
        Set(value As Integer)
            _shaderProg_球 = value
        End Set
    End Property

    Private Shared _shaderProg_2DTexture As Integer = -1
    Public Shared Property shaderProg_2DTexture As Integer
        Get
            Return _shaderProg_2DTexture
        End Get
        Set(value As Integer)
            _shaderProg_2DTexture = value
        End Set
    End Property

    Private Shared _shaderProg_三角形曲面 As Integer = -1
    Public Shared Property shaderProg_三角形曲面 As Integer
        Get
            Return _shaderProg_三角形曲面
        End Get
        Set(value As Integer)
            _shaderProg_三角形曲面 = value
        End Set
    End Property

    Private Shared _shaderProg_四角形曲面 As Integer = -1
    Public Shared Property shaderProg_四角形曲面 As Integer
        Get
            Return _shaderProg_四角形曲面
        End Get
        Set(value As Integer)
            _shaderProg_四角形曲面 = value
        End Set
    End Property

    Private Shared _shaderProg_三四角形1 As Integer = -1
    Public Shared Property shaderProg_三四角形1 As Integer
        Get
            Return _shaderProg_三四角形1
        End Get
        Set(value As Integer)
            _shaderProg_三四角形1 = value
        End Set
    End Property

    Private Shared _shaderProg_Circle As Integer = -1
    Public Shared Property shaderProg_Circle As Integer
        Get
            Return _shaderProg_Circle
        End Get
        Set(value As Integer)
            _shaderProg_Circle = value
        End Set
    End Property

    Private Shared _shaderProg_LineObj As Integer = -1
    Public Shared Property shaderProg_LineObj As Integer
        Get
            Return _shaderProg_LineObj
        End Get
        Set(value As Integer)
            _shaderProg_LineObj = value
        End Set
    End Property

    Private Shared _shaderProg_三角形ポリゴン As Integer = -1
    Public Shared Property shaderProg_三角形ポリゴン As Integer
        Get
            Return _shaderProg_三角形ポリゴン
        End Get
        Set(value As Integer)
            _shaderProg_三角形ポリゴン = value
        End Set
    End Property

    Private Shared _shaderProg_Tess曲線 As Integer = -1
    Public Shared Property shaderProg_Tess曲線 As Integer
        Get
            Return _shaderProg_Tess曲線
        End Get
        Set(value As Integer)
            _shaderProg_Tess曲線 = value
        End Set
    End Property

    Private Shared _shaderProg_直線破線3d As Integer = -1
    Public Shared Property shaderProg_直線破線3d As Integer
        Get
            Return _shaderProg_直線破線3d
        End Get
        Set(value As Integer)
            _shaderProg_直線破線3d = value
        End Set
    End Property

    Private Shared _shaderProg__エルミート曲線 As Integer = -1
    Public Shared Property shaderProg__エルミート曲線 As Integer
        Get
            Return _shaderProg__エルミート曲線
        End Get
        Set(value As Integer)
            _shaderProg__エルミート曲線 = value
        End Set
    End Property

    'defineData
    Private Shared _AttribLocation_pos2 As Integer
    ''' <summary>
    ''' The attribute locations below have no initializer, so they start at 0. Zero is also a valid
    ''' attribute location, so a value that was never set cannot be told apart from location 0.
    ''' </summary>
    Public Shared Property AttribLocation_pos2 As Integer
        Get
            Return _AttribLocation_pos2
        End Get
        Set(value As Integer)
            _AttribLocation_pos2 = value
        End Set
    End Property

    Private Shared _AttribLocation_頂点 As Integer
    Public Shared Property AttribLocation_頂点 As Integer
        Get
            Return _AttribLocation_頂点
        End Get
        Set(value As Integer)
            _AttribLocation_頂点 = value
        End Set
    End Property

    Private Shared _AttribLocation_頂点2 As Integer
    Public Shared Property AttribLocation_頂点2 As Integer  'LineObj
        Get
            Return _AttribLocation_頂点2
        End Get
        Set(value As Integer)
            _AttribLocation_頂点2 = value
        End Set
    End Property

    Private Shared _AttribLocation_vec1 As Integer
    Public Shared Property AttribLocation_vec1 As Integer
        Get
            Return _AttribLocation_vec1
        End Get
        Set(value As Integer)
            _AttribLocation_vec1 = value
        End Set
    End Property

    Private Shared _AttribLocation_vec2 As Integer
    Public Shared Property AttribLocation_vec2 As Integer
        Get
            Return _AttribLocation_vec2
        End Get
        Set(value As Integer)
            _AttribLocation_vec2 = value
        End Set
    End Property

    Private Shared _AttribLocation_分割数 As Integer
    Public Shared Property AttribLocation_分割数 As Integer
        Get
            Return _AttribLocation_分割数
        End Get
        Set(value As Integer)
            _AttribLocation_分割数 = value
        End Set
    End Property

    Private Shared _AttribLocation_uv As Integer
    Public Shared Property AttribLocation_uv As Integer
        Get
            Return _AttribLocation_uv
        End Get
        Set(value As Integer)
            _AttribLocation_uv = value
        End Set
    End Property

    Private Shared _AttribLocation_color As Integer
    Public Shared Property AttribLocation_color As Integer
        Get
            Return _AttribLocation_color
        End Get
        Set(value As Integer)
            _AttribLocation_color = value
        End Set
    End Property

    Private Shared _AttribLocation_various As Integer
    Public Shared Property AttribLocation_various As Integer
        Get
            Return _AttribLocation_various
        End Get
        Set(value As Integer)
            _AttribLocation_various = value
        End Set
    End Property

    Private Shared _AttribLocation_various2 As Integer
    Public Shared Property AttribLocation_various2 As Integer
        Get
            Return _AttribLocation_various2
        End Get
        Set(value As Integer)
            _AttribLocation_various2 = value
        End Set
    End Property

    Private Shared _AttribLocation_半径 As Integer
    Public Shared Property AttribLocation_半径 As Integer
        Get
            Return _AttribLocation_半径
        End Get
        Set(value As Integer)
            _AttribLocation_半径 = value
        End Set
    End Property

    Private Shared _AttribLocation_テクスチャーxy As Integer
    Public Shared Property AttribLocation_テクスチャーxy As Integer
        Get
            Return _AttribLocation_テクスチャーxy
        End Get
        Set(value As Integer)
            _AttribLocation_テクスチャーxy = value
        End Set
    End Property

    Private Shared _AttribLocation_normal As Integer
    Public Shared Property AttribLocation_normal As Integer
        Get
            Return _AttribLocation_normal
        End Get
        Set(value As Integer)
            _AttribLocation_normal = value
        End Set
    End Property

    ''' <summary>
    ''' Both caps default to (1 &lt;&lt; 20) - 1, which is 1048575. The setters do not check the
    ''' value, so any caller can change either cap.
    ''' </summary>
    Private Shared _ハンドルポイント最大数 As Integer = (1 << 20) - 1
    Public Shared Property ハンドルポイント最大数 As Integer
        Get
            Return _ハンドルポイント最大数
        End Get
        Set(value As Integer)
            _ハンドルポイント最大数 = value
        End Set
    End Property

    Private Shared _線最大数 As Integer = (1 << 20) - 1
    Public Shared Property 線最大数 As Integer
        Get
            Return _線最大数
        End Get
        Set(value As Integer)
            _線最大数 = value
        End Set
    End Property

    ''' <summary>
    ''' This starts at 0. Until it is set, BindTexture and ActiveTexture reject every texNum,
    ''' because any texNum of 1 or more also satisfies texNum &gt;= 0.
    ''' </summary>
    Private Shared _OpenGL_最大テクスチャー数 As Integer
    Public Shared Property OpenGL_最大テクスチャー数 As Integer
        Get
            Return _OpenGL_最大テクスチャー数
        End Get
        Set(value As Integer)
            _OpenGL_最大テクスチャー数 = value
        End Set
    End Property

    Private Shared _OpenGL_バージョン情報 As Single
    Public Shared Property OpenGL_バージョン情報 As Single
        Get
            Return _OpenGL_バージョン情報
        End Get
        Set(value As Single)
            _OpenGL_バージョン情報 = value
        End Set
    End Property

    ''' <summary>
    ''' New Integer(3) allocates four elements, indices 0 to 3, because VB gives the upper bound
    ''' rather than the length. The getter returns this same array, so a caller that writes an
    ''' element changes the shared value.
    ''' </summary>
    Private Shared _Mat4_Viewport As Integer() = New Integer(3) {}
    Public Shared Property Mat4_Viewport As Integer()
        Get
            Return _Mat4_Viewport
        End Get
        Set(value As Integer())
            _Mat4_Viewport = value
        End Set
    End Property

    ''' <summary>
    ''' Matrix4 is a structure, so the getter returns a copy. To change the stored matrix, assign a
    ''' whole new value through the setter.
    ''' </summary>
    Private Shared _Mat4_viewProjection As OpenTK.Matrix4
    Public Shared Property Mat4_viewProjection As OpenTK.Matrix4
        Get
            Return _Mat4_viewProjection
        End Get
        Set(value As Matrix4)
            _Mat4_viewProjection = value
        End Set
    End Property

    Private Shared _projectionMatrix As OpenTK.Matrix4
    Public Shared Property projectionMatrix As OpenTK.Matrix4
        Get
            Return _projectionMatrix
        End Get
        Set(value As Matrix4)
            _projectionMatrix = value
        End Set
    End Property

    'パース(Perspective)
    Private Shared _Perspective縦横比率 As Single
    ''' <summary>パースペクティブ幅を高さからの比率で決める</summary>
    Public Shared Property Perspective縦横比率 As Single
        Get
            Return _Perspective縦横比率
        End Get
        Set(value As Single)
            _Perspective縦横比率 = value
        End Set
    End Property

    Private Shared _PerspectiveFovy As Single
    Public Shared Property PerspectiveFovy As Single  '視野角
        Get
            Return _PerspectiveFovy
        End Get
        Set(value As Single)
            _PerspectiveFovy = value
        End Set
    End Property

    Private Shared _Ortho視体積幅 As Single
    ''' <summary>平行表示での視体積の幅</summary>
    Public Shared Property Ortho視体積幅 As Single
        Get
            Return _Ortho視体積幅
        End Get
        Set(value As Single)
            _Ortho視体積幅 = value
        End Set
    End Property

    Private Shared _Ortho視体積高さ As Single
    ''' <summary>平行表示での視体積の高さ</summary>
    Public Shared Property Ortho視体積高さ As Single
        Get
            Return _Ortho視体積高さ
        End Get
        Set(value As Single)
            _Ortho視体積高さ = value
        End Set
    End Property

    '描画速度フレーム毎の時間
    Private Shared _描画速度fps As Double
    Public Shared Property 描画速度fps As Double
        Get
            Return _描画速度fps
        End Get
        Set(value As Double)
            _描画速度fps = value
        End Set
    End Property

    'ラバーバンドボックス
    Private Shared _v_position_g As Single() = {0.5F, 0.5F, -0.5F, 0.5F, -0.5F, -0.5F, 0.5F, -0.5F}
    ''' <summary>
    ''' The eight values are four x,y corners of a unit square centred on the origin: (0.5,0.5),
    ''' (-0.5,0.5), (-0.5,-0.5), (0.5,-0.5). This array is replaceable through the setter.
    ''' </summary>
    Public Shared Property v_position_g As Single()
        Get
            Return _v_position_g
        End Get
        Set(value As Single())
            _v_position_g = value
        End Set
    End Property

    ''' <summary>
    ''' This has no initializer, so it stays Nothing until it is assigned. Code reading it must not
    ''' assume that a drag has started.
    ''' </summary>
    Private Shared _v_position_g_ドラッグ開始時 As Single()
    Public Shared Property v_position_g_ドラッグ開始時 As Single()
        Get
            Return _v_position_g_ドラッグ開始時
        End Get
        Set(value As Single())
            _v_position_g_ドラッグ開始時 = value
        End Set
    End Property

    ''' <summary>
    ''' Each pair is the texture coordinate for the corner at the same position in v_position_g:
    ''' (1,0), (0,0), (0,1) and (1,1), in that order.
    ''' </summary>
    Private Shared _v_uv_g As Single() = {1, 0, 0, 0, 0, 1, 1, 1}
    Public Shared Property v_uv_g As Single()
        Get
            Return _v_uv_g
        End Get
        Set(value As Single())
            _v_uv_g = value
        End Set
    End Property

    ''' <summary>
    ''' Each tool window slot below starts as Nothing and holds at most one shared instance. Reading
    ''' one before it is assigned yields Nothing.
    ''' </summary>
    Private Shared _顔投影TB As 顔投影ToolBox
    Public Shared Property 顔投影TB As 顔投影ToolBox
        Get
            Return _顔投影TB
        End Get
        Set(value As 顔投影ToolBox)
            _顔投影TB = value
        End Set
    End Property

    Private Shared _多角形反転管理TB As 多角形反転管理ToolBox
    Public Shared Property 多角形反転管理TB As 多角形反転管理ToolBox
        Get
            Return _多角形反転管理TB
        End Get
        Set(value As 多角形反転管理ToolBox)
            _多角形反転管理TB = value
        End Set
    End Property

    Private Shared _多角形解除TB As 多角形解除ToolBox
    Public Shared Property 多角形解除TB As 多角形解除ToolBox
        Get
            Return _多角形解除TB
        End Get
        Set(value As 多角形解除ToolBox)
            _多角形解除TB = value
        End Set
    End Property

    Private Shared _円形HPTB As 円形HPToolBox
    Public Shared Property 円形HPTB As 円形HPToolBox
        Get
            Return _円形HPTB
        End Get
        Set(value As 円形HPToolBox)
            _円形HPTB = value
        End Set
    End Property

    Private Shared _背景画像TB As 背景画像ToolBox
    Public Shared Property 背景画像TB As 背景画像ToolBox
        Get
            Return _背景画像TB
        End Get
        Set(value As 背景画像ToolBox)
            _背景画像TB = value
        End Set
    End Property

    Private Shared _ブロック変形TB As ブロック変形ToolBox
    Public Shared Property ブロック変形TB As ブロック変形ToolBox
        Get
            Return _ブロック変形TB
        End Get
        Set(value As ブロック変形ToolBox)
            _ブロック変形TB = value
        End Set
    End Property

    Private Shared _テクスチャー編集TB As テクスチャー編集ToolBox
    Public Shared Property テクスチャー編集TB As テクスチャー編集ToolBox
        Get
            Return _テクスチャー編集TB
        End Get
        Set(value As テクスチャー編集ToolBox)
            _テクスチャー編集TB = value
        End Set
    End Property

    Private Shared _ショートカットキー表示TB As ショートカットキー表示ToolBox
    Public Shared Property ショートカットキー表示TB As ショートカットキー表示ToolBox
        Get
            Return _ショートカットキー表示TB
        End Get
        Set(value As ショートカットキー表示ToolBox)
            _ショートカットキー表示TB = value
        End Set
    End Property

    Private Shared _テクスチャー選択TB As テクスチャー選択ToolBox
    Public Shared Property テクスチャー選択TB As テクスチャー選択ToolBox
        Get
            Return _テクスチャー選択TB
        End Get
        Set(value As テクスチャー選択ToolBox)
            _テクスチャー選択TB = value
        End Set
    End Property

    Private Shared _char選択TB As char選択ToolBox
    Public Shared Property char選択TB As char選択ToolBox
        Get
            Return _char選択TB
        End Get
        Set(value As char選択ToolBox)
            _char選択TB = value
        End Set
    End Property

    Private Shared _SVG出力TB As SVG出力ToolBox
    Public Shared Property SVG出力TB As SVG出力ToolBox
        Get
            Return _SVG出力TB
        End Get
        Set(value As SVG出力ToolBox)
            _SVG出力TB = value
        End Set
    End Property

    Private Shared _線チューブ化TB As 線チューブ化ToolBox
    Public Shared Property 線チューブ化TB As 線チューブ化ToolBox
        Get
            Return _線チューブ化TB
        End Get
        Set(value As 線チューブ化ToolBox)
            _線チューブ化TB = value
        End Set
    End Property

    Private Shared _ログ表示TB As ログ表示ToolBox
    Public Shared Property ログ表示TB As ログ表示ToolBox
        Get
            Return _ログ表示TB
        End Get
        Set(value As ログ表示ToolBox)
            _ログ表示TB = value
        End Set
    End Property

    Private Shared _オプションTB As オプションToolBox
    Public Shared Property オプションTB As オプションToolBox
        Get
            Return _オプションTB
        End Get
        Set(value As オプションToolBox)
            _オプションTB = value
        End Set
    End Property

    '美しい角度用
    Private Shared _垂直方向ベクトル As New Point3DUser(0, 1, 0)
    ''' <summary>カメラ初期配置で画面上方向に対応する世界座標での方向</summary>
    Public Shared Property 垂直方向ベクトル As Point3DUser
        Get
            Return _垂直方向ベクトル
        End Get
        Set(value As Point3DUser)
            _垂直方向ベクトル = value
        End Set
    End Property

    Private Shared _水平方向ベクトル As New Point3DUser(0, 0, -1)
    ''' <summary>カメラ初期配置で画面右方向に対応する世界座標での方向</summary>
    Public Shared Property 水平方向ベクトル As Point3DUser
        Get
            Return _水平方向ベクトル
        End Get
        Set(value As Point3DUser)
            _水平方向ベクトル = value
        End Set
    End Property

    'ブロック選択
    Private Shared _ブロック選択移動 As Boolean
    Public Shared Property ブロック選択移動 As Boolean
        Get
            Return _ブロック選択移動
        End Get
        Set(value As Boolean)
            _ブロック選択移動 = value
        End Set
    End Property

    Private Shared _ブロック選択重心 As New Point3DUser(0, 0, 0)
    Public Shared Property ブロック選択重心 As Point3DUser
        Get
            Return _ブロック選択重心
        End Get
        Set(value As Point3DUser)
            _ブロック選択重心 = value
        End Set
    End Property

    ''' <summary>
    ''' Being a HashSet, this holds each point number once. Adding the same number again leaves the
    ''' set unchanged.
    ''' </summary>
    Private Shared _ブロック選択された点 As New HashSet(Of Integer)
    Public Shared Property ブロック選択された点 As HashSet(Of Integer)
        Get
            Return _ブロック選択された点
        End Get
        Set(value As HashSet(Of Integer))
            _ブロック選択された点 = value
        End Set
    End Property

    ''' <summary>
    ''' This starts at -1, like the shader handles, until it is assigned.
    ''' </summary>
    Private Shared _glControl_Load_戻り値 As Integer = -1
    Public Shared Property glControl_Load_戻り値 As Integer
        Get
            Return _glControl_Load_戻り値
        End Get
        Set(value As Integer)
            _glControl_Load_戻り値 = value
        End Set
    End Property

    Private Shared _IsResize完了 As Boolean
    Public Shared Property IsResize完了 As Boolean
        Get
            Return _IsResize完了
        End Get
        Set(value As Boolean)
            _IsResize完了 = value
        End Set
    End Property

    Private Shared _IsOnResize As Boolean
    Public Shared Property IsOnResize As Boolean
        Get
            Return _IsOnResize
        End Get
        Set(value As Boolean)
            _IsOnResize = value
        End Set
    End Property

    ''' <summary>
    ''' These are WPF points with Double coordinates, unlike the System.Drawing.Point integer fields
    ''' used for mouse positions below.
    ''' </summary>
    Private Shared _破線描画用線座標 As New List(Of System.Windows.Point)
    Public Shared Property 破線描画用線座標 As List(Of System.Windows.Point)
        Get
            Return _破線描画用線座標
        End Get
        Set(value As List(Of System.Windows.Point))
            _破線描画用線座標 = value
        End Set
    End Property

    Private Shared _Is選択範囲選択中 As Boolean
    Public Shared Property Is選択範囲選択中 As Boolean
        Get
            Return _Is選択範囲選択中
        End Get
        Set(value As Boolean)
            _Is選択範囲選択中 = value
        End Set
    End Property

    Private Shared _追加線起点HP As Integer
    Public Shared Property 追加線起点HP As Integer
        Get
            Return _追加線起点HP
        End Get
        Set(value As Integer)
            _追加線起点HP = value
        End Set
    End Property

    ''' <summary>
    ''' 右クリック処理1, 3 and 4 place their menus at this point. 右クリック処理2_線 uses マウスポイント0 instead.
    ''' </summary>
    Private Shared _マウスポイント_前 As System.Drawing.Point
    Public Shared Property マウスポイント_前 As System.Drawing.Point
        Get
            Return _マウスポイント_前
        End Get
        Set(value As System.Drawing.Point)
            _マウスポイント_前 = value
        End Set
    End Property

    Private Shared _マウスポイント0 As System.Drawing.Point
    Public Shared Property マウスポイント0 As System.Drawing.Point
        Get
            Return _マウスポイント0
        End Get
        Set(value As System.Drawing.Point)
            _マウスポイント0 = value
        End Set
    End Property


    '点ハイライト表示
    Private Shared _点ハイライト表示集合 As New List(Of Tuple(Of Point3DUser, Integer))
    ''' <summary>
    ''' Each entry pairs a 3D point with an Integer. The list allows duplicates and keeps insertion
    ''' order.
    ''' </summary>
    Public Shared Property 点ハイライト表示集合 As List(Of Tuple(Of Point3DUser, Integer))
        Get
            Return _点ハイライト表示集合
        End Get
        Set(value As List(Of Tuple(Of Point3DUser, Integer)))
            _点ハイライト表示集合 = value
        End Set
    End Property


    ''' <summary>
    ''' The path in Item1 is compared as an exact string, so two spellings of the same file are
    ''' cached as separate entries.
    ''' </summary>
    Private Shared _テクスチャー画像キャッシュ As New List(Of Tuple(Of String, BitmapImage))
    ''' <summary>
    ''' Entries are path and decoded image pairs, filled by getキャッシュ画像.
    ''' A List accepts the same path twice and is searched item by item. Nothing here prevents
    ''' duplicate entries.
    ''' </summary>
    Public Shared Property テクスチャー画像キャッシュ As List(Of Tuple(Of String, BitmapImage))
        Get
            Return _テクスチャー画像キャッシュ
        End Get
        Set(value As List(Of Tuple(Of String, BitmapImage)))
            _テクスチャー画像キャッシュ = value
        End Set
    End Property

    ''' <summary>
    ''' This auto-implemented property is typed Object and starts as Nothing, so readers must check
    ''' its runtime type.
    ''' </summary>
    Public Shared Property 表示状態記号 As Object  'Vertexシェーダーとフラグメントシェーダーへのスイッチ

    'バイト配列からCursorオブジェクトを作成する
    Public Shared Function CreateCursorFromByteArray2(ByVal binary As Byte()) As Cursor
        ' New Cursor(ms) runs inside the Using, so the stream is still open while the cursor is
        ' built. The stream is disposed when the function returns, and also when the constructor
        ' throws.
        Using ms As New MemoryStream(binary)
            Return New Cursor(ms)
        End Using
    End Function


    ''' <summary>
    ''' Copies the layout of the text block so the new control sits where the text block is. Height
    ''' is 1.3 times its height (20 becomes 26), with the same width and margin. Top-left alignment
    ''' makes the margin work as an offset from the grid's corner. value is set before valueを表示 so
    ''' that the display shows value0. The control is added to the grid last.
    ''' </summary>
    Public Shared Sub Setブロックctrl(ByRef Bctrl As ブロック選択コントロールv2, ByRef tbx1 As Controls.TextBlock, value0 As Integer, ByRef mygrid As Controls.Grid)
        Bctrl.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        Bctrl.VerticalAlignment = System.Windows.VerticalAlignment.Top
        Bctrl.Height = tbx1.Height * 1.3
        Bctrl.Width = tbx1.Width
        Bctrl.Margin = tbx1.Margin
        Bctrl.value = value0
        Bctrl.valueを表示()
        mygrid.Children.Add(Bctrl)
    End Sub

    ''' <summary>
    ''' Both collections are cleared together so the list and the set stay matched.
    ''' </summary>
    Public Shared Sub ハンドルポイント_clear()
        ハンドルポイントHS.Clear()
        ハンドルポイント.Clear()
    End Sub

    ''' <summary>
    ''' ToolBox位置変更イベントに追加
    ''' </summary>
    Public Shared Sub ToolBox移動制限(ByRef TB As System.Windows.Window)
        ' Returns when there is no window, or when ActualWidth is below 1, as it is before layout
        ' has measured the window.
        If TB Is Nothing Then Exit Sub
        If TB.ActualWidth < 1 Then Exit Sub
        Dim area As System.Windows.Rect = System.Windows.SystemParameters.WorkArea

        '左固定
        If TB.Left < 0 Then TB.Left = 0
        ' The clamps keep the window's top-left corner inside the ranges Left 0 to Width-80 and
        ' Top 0 to Height-60. For a 1920×1040 work area, Left is capped at 1840 and Top at 980, so
        ' at least an 80×60 part of the window can stay on screen.
        If TB.Left > area.Width - 80 Then TB.Left = area.Width - 80
        If TB.Top < 0 Then TB.Top = 0
        If TB.Top > area.Height - 60 Then TB.Top = area.Height - 60
    End Sub

    ''' <summary>#FFFFFF 形式</summary>
    Public Shared Function get色名16進数(ByVal br As System.Windows.Media.SolidColorBrush) As String
        ' X2 writes each channel as two uppercase hex digits and drops alpha. For example, R=255,
        ' G=128, B=0 gives "#FF8000".
        Return String.Format("#{0:X2}{1:X2}{2:X2}", br.Color.R, br.Color.G, br.Color.B)
    End Function

    Public Shared Sub ハンドルポイント_remove(i As Integer)
        ' Indices outside 0 to Count-1 are ignored. Nothing is removed and the set is not rebuilt.
        If i < 0 Or i > ハンドルポイント.Count - 1 Then Exit Sub

        ハンドルポイント.RemoveAt(i)
        ' RemoveAt moves every later item down one position, so their index fields are decremented
        ' to match. Removing position 2 of five turns indexes 3 and 4 into 2 and 3. This relies on
        ' the indexes matching positions before the call. The set is then rebuilt from the list so
        ' that it holds exactly the list's items.
        For ii As Integer = i To ハンドルポイント.Count - 1
            ハンドルポイント(ii).index -= 1
        Next
        ハンドルポイントHS = ハンドルポイント.ToHashSet
    End Sub

    Public Shared Sub ハンドルポイント_remove(ByRef arr1 As List(Of Integer))
        ' Sort and Reverse act on the caller's list object itself, so the caller sees it in
        ' descending order afterwards. Removing the highest position first keeps the lower
        ' positions still waiting valid. For {1,3}, position 3 goes, then 1. In ascending order,
        ' removing 1 would shift the item meant for 3 to position 2. A repeated number removes two
        ' different items, because the second RemoveAt hits the item that moved up.
        arr1.Sort()
        arr1.Reverse()
        For Each i In arr1
            If i < 0 Or i > ハンドルポイント.Count - 1 Then Continue For

            ハンドルポイント.RemoveAt(i)
        Next

        ' Removals can fall anywhere in the list, so every item is renumbered from 0 instead of
        ' only adjusting the tail.
        Dim ii = 0
        For Each hp In ハンドルポイント
            hp.index = ii
            ii += 1
        Next
        ハンドルポイントHS = ハンドルポイント.ToHashSet
    End Sub


    ''' <returns>list id</returns>
    Public Shared Function ハンドルポイント_add(ByRef newHP As ハンドルポイントclass) As Integer
        ' Membership is decided by the handle point class's own equality and hash. A new point
        ' gets the set's count as its index, which equals its list position only while the list
        ' and the set have the same count. The return value equals that index.
        If ハンドルポイントHS.Contains(newHP) = False Then
            '追加

            newHP.index = ハンドルポイントHS.Count
            ハンドルポイントHS.Add(newHP)
            ハンドルポイント.Add(newHP)
            Return ハンドルポイントHS.Count - 1 '新追加分
        Else
            '変更
            Dim retHP As ハンドルポイントclass = Nothing
            ' For a point already present, TryGetValue returns the stored equal instance, and its
            ' index is returned. newHP itself is not stored or changed. -1 comes back only if
            ' TryGetValue fails after Contains succeeded.
            If ハンドルポイントHS.TryGetValue(newHP, retHP) Then
                Return retHP.index
            End If

            Return -1
        End If
    End Function

    ''' <summary>
    ''' There is no bounds check, so an i outside the list throws. hp's index field is not set here,
    ''' so the caller must make it equal i. The set is rebuilt afterwards to match the list.
    ''' </summary>
    Public Shared Sub ハンドルポイント_modify(ByVal i As Integer, ByRef hp As ハンドルポイントclass)
        ハンドルポイント(i) = hp
        ハンドルポイントHS = ハンドルポイント.ToHashSet
    End Sub

    Public Shared Sub Del_TempPict()
        Try
            ' Only files directly in the folder are listed. Any exception, such as a missing
            ' directory, is swallowed, and the method then does nothing. Files still open
            ' elsewhere are skipped and can be deleted on a later call.
            Dim ffs As String() = Directory.GetFiles(roamingフォルダー名 & temptexフォルダー名)
            For Each fff In ffs
                If IsFileLocked(fff) = False Then File.Delete(fff)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <returns>True=ファイル使用中</returns>
    Public Shared Function IsFileLocked(ByRef fs As String) As Boolean
        Try
            ' Opening with FileShare.None fails while any other handle is open on the file. Every
            ' exception counts as locked, so a missing or access-denied file also returns True.
            Using fs0 As FileStream = File.Open(fs, FileMode.Open, FileAccess.Read, FileShare.None)

            End Using
        Catch ex As Exception
            Return True
        End Try
        Return False
    End Function

    Public Shared Function getキャッシュ画像(ByRef fs As String) As BitmapImage

        ' A Nothing path is looked up as "". Find scans the list item by item and returns the
        ' first match, and a hit returns the same BitmapImage instance each time. File.Exists is
        ' False for Nothing, so such a call returns Nothing.
        Dim key As String = If(fs Is Nothing, "", fs)
        Dim tpl_bmp = テクスチャー画像キャッシュ.Find(Function(p) p.Item1 = key)
        If tpl_bmp IsNot Nothing Then
            Return tpl_bmp.Item2
        End If

        If System.IO.File.Exists(fs) Then
            Dim bmp As New BitmapImage()
            Try
                bmp.BeginInit()
                ' UriKind.Absolute makes a relative path throw. That exception is caught below and
                ' shown in a message box.
                bmp.UriSource = New Uri(fs, UriKind.Absolute)
                ' Only the width is set, so WPF decodes the image to 320 pixels wide and keeps the
                ' aspect ratio. For example, a 1280×960 file decodes to 320×240.
                bmp.DecodePixelWidth = 320

                bmp.EndInit()

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
                ' A failed image is not returned or cached, so the next call for the same path
                ' tries again and shows the message again.
                Return Nothing
            End Try
            テクスチャー画像キャッシュ.Add(Tuple.Create(fs, bmp))
            Return bmp
        End If
        Return Nothing
    End Function


    Public Shared Sub BindTexture(ByVal texNum As Integer)
        ' The accepted range is 1 to OpenGL_最大テクスチャー数 - 1, so 0 is always rejected. With a value
        ' of 16, texNum 1 to 15 pass and index texturesArr directly.
        If texNum < 1 Or texNum >= OpenGL_最大テクスチャー数 Then Exit Sub
        GL.BindTexture(TextureTarget.Texture2D, テクスチャー貼り付けClass.texturesArr(texNum))
    End Sub


    Public Shared Sub ActiveTexture(ByVal texNum As Integer)
        If texNum < 1 Or texNum >= OpenGL_最大テクスチャー数 Then Exit Sub
        ' TextureUnit values are consecutive, so Texture0 + texNum selects unit texNum. For
        ' example, 3 gives Texture3. Unit 0 is never activated through this helper.
        GL.ActiveTexture(TextureUnit.Texture0 + texNum)
    End Sub


    Public Shared Sub 右クリック処理1_ハンドルポイント()
        ' Each menu item pairs a label with the delegate to run. キャンセル has Nothing as its
        ' delegate. The array, マウスポイント_前 and 140 are passed to ListBox_Custom.init.
        ListBox_Custom.init(New Tuple(Of String, ListBox_Custom.MyDelegate)() {
Tuple.Create(Of String, ListBox_Custom.MyDelegate)("ベジエ曲線追加", AddressOf ベジエ曲線追加),
Tuple.Create(Of String, ListBox_Custom.MyDelegate)("直線追加", AddressOf 直線追加),
Tuple.Create(Of String, ListBox_Custom.MyDelegate)("座標値編集", AddressOf 座標値編集),
Tuple.Create(Of String, ListBox_Custom.MyDelegate)("注視点に設定", AddressOf 注視点に設定),
Tuple.Create(Of String, ListBox_Custom.MyDelegate)("キャンセル", Nothing)},
マウスポイント_前, 140)
    End Sub

#Region "右クリック処理2_線"
    Public Shared Sub 右クリック処理2_線()
        Dim index0 = マウスが乗ったObj.ID
        ' Returns without a menu unless the hovered object's ID is a valid position in 線2D_arr.
        If index0 < 0 OrElse index0 > 線2D_arr.Count - 1 Then Exit Sub

        Dim Is選択中 = 線2D_arr(index0).IsSelected
        Dim ベジエ直線strg As String

        ' The label names the conversion away from the line's current type. Both labels call the
        ' same handler, 線右クリック＿線種変更.
        If 線2D_arr(index0).type1 = 線2DType1.ベジエ Then
            ベジエ直線strg = "ベジエ→直線"
        Else
            ベジエ直線strg = "直線→ベジエ"
        End If

        Dim menu As Tuple(Of String, ListBox_Custom.MyDelegate)() =
            New Tuple(Of String, ListBox_Custom.MyDelegate)() {
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("マークON", AddressOf 線右クリック＿マークON),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("削除", AddressOf 線右クリック＿線削除),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("分割", AddressOf 線右クリック＿線分割),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)(ベジエ直線strg, AddressOf 線右クリック＿線種変更),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("キャンセル", Nothing)
            }

        ' For a selected line, only the first entry is replaced, with マーク解除. The menu keeps the
        ' same five positions.
        If Is選択中 = True Then
            menu(0) = Tuple.Create(Of String, ListBox_Custom.MyDelegate)("マーク解除", AddressOf 線右クリック＿マークOFF)
        End If

        ' Unlike the other menus here, this one is placed at マウスポイント0.
        ListBox_Custom.init(menu, マウスポイント0, 140)

    End Sub
#End Region


#Region "右クリック処理3_面"
    Public Shared Sub 右クリック処理3_面()

        ' No hovered-object check is made here before the face menu is shown.
        ListBox_Custom.init(
            New Tuple(Of String, ListBox_Custom.MyDelegate)() {
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("非表示", AddressOf 面右クリック＿非表示),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("テクスチャー編集", AddressOf 面右クリック＿Tex編集),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("除外", AddressOf 面右クリック＿面除外),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("表裏反転", AddressOf 面右クリック＿表裏反転),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("キャンセル", Nothing)
            }, マウスポイント_前, 140)
    End Sub

#End Region


#Region "右クリック処理4_キャンバス背景"
    Public Shared Sub 右クリック処理4_キャンバス背景()

        ' Two entries call MainWindow shared methods through lambdas, and one uses AddressOf.
        ' Either way, each item carries a delegate that runs when the item is picked.
        ListBox_Custom.init(
            New Tuple(Of String, ListBox_Custom.MyDelegate)() {
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("孤立点削除", Sub() MainWindow.BT_孤立点削除_Click()),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("ブロック選択全解除", Sub() MainWindow.ブロック選択全解除()),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("注視点を原点に", AddressOf キャンバス背景右クリック＿注視点解除),
                Tuple.Create(Of String, ListBox_Custom.MyDelegate)("キャンセル", Nothing)
            }, マウスポイント_前, 140)
    End Sub
#End Region


End Class
