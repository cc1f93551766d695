' Holds the main window's state and its named controls: display strings, a current-file property
' that keeps the window title in step, a few mode and flag values, and the control fields that the
' XAML fills in. Construction only runs InitializeComponent, so every control field stays Nothing
' until that call has loaded the markup. The file-name property is the one place where setting a
' value has a visible side effect. The other members are plain storage that the rest of the
' partial class reads and writes.
Imports System.Drawing.Design.UITypeEditor
Imports System.Windows.Interop
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Display string kept as an auto-property with an initial value, so other code can read it or
    ''' replace it at run time.
    ''' </summary>
    Public Property プログラム名 As String = "イラスト作成支援ソフト ぷりスカ(R)"
    Public Property version As String = "2.0"

    ''' <summary>
    ''' Backing store for the property below. It starts as "" rather than Nothing, so the getter
    ''' returns an empty string before any file has been set.
    ''' </summary>
    Private Property _編集中ファイル名 As String = ""
    ''' <summary>
    ''' The setter stores the path and then rebuilds Me.Title from it, so assigning this property is
    ''' enough to update the caption.
    ''' </summary>
    Public Property 編集中ファイル名 As String
        Get
            Return _編集中ファイル名
        End Get
        Set
            _編集中ファイル名 = Value
            ' GetFileName drops the directory part, so "C:\work\a.txt" shows as "a.txt" after the
            ' title and the full-width spaces. An empty value leaves only the title and the
            ' spaces, and VB's & treats Nothing as "". This reads the property back through its
            ' getter, so the backing field must already be assigned on the line above.
            Me.Title = getProgTitle() & "　　　" & System.IO.Path.GetFileName(編集中ファイル名)
        End Set
    End Property


    ''' <summary>
    ''' Typed As Object, so callers must cast it to MyConverter4 before using its members. One
    ''' instance is created per window.
    ''' </summary>
    Public Property MyConverter4_inst As Object = New MyConverter4

    ''' <summary>
    ''' Integer mode value that starts at 0 and is private to this class.
    ''' </summary>
    Private Property 真上クリックモード As Integer = 0
    Private Property 真横クリックモード As Integer = 0
    ''' <summary>
    ''' Public and False by default, so code outside this class can switch it before changing slider
    ''' values.
    ''' </summary>
    Public Property Disable_slider_ValueChanged As Boolean = False
    ''' <summary>
    ''' Starts False and is private, so only this class updates it.
    ''' </summary>
    Private Property _IsSpaceKeyPushed As Boolean = False

    ''' <summary>
    ''' Created empty at construction, so items can be added straight away without a Nothing check.
    ''' </summary>
    Private ボタン初期設定情報 As New List(Of ボタン初期設定情報class)

    ''' <summary>
    ''' WithEvents lets methods in this class attach to these controls' events through Handles
    ''' clauses. Friend scope makes the fields reachable from anywhere in the assembly. WPF assigns
    ''' each field when InitializeComponent connects the element with the matching x:Name, and
    ''' before that the field is Nothing.
    ''' </summary>
    Friend WithEvents grid1 As System.Windows.Controls.Grid
    Friend WithEvents menu1 As System.Windows.Controls.Menu
    Friend WithEvents Menu_BT_表示FIT As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_ワイヤーフレーム表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_線表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_HP表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_線ロック As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_HPロック As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_背景画像 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_顔投影 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_多角形反転管理 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_多角形解除 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_円形HP As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_ブロック変形 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_テクスチャー編集 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_裏面表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_ハイライト表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_座標軸表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_Y軸回転 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_マーク線のみHP表示 As System.Windows.Controls.MenuItem
    Friend WithEvents Menu_メッシュ表示 As System.Windows.Controls.MenuItem
    Friend WithEvents menu_LB14 As System.Windows.Controls.MenuItem
    Friend WithEvents CV04_Copy1 As System.Windows.Controls.Canvas
    Friend WithEvents 座標値編集用 As System.Windows.Controls.TextBox
    Friend WithEvents SV1 As System.Windows.Controls.ScrollViewer
    Friend WithEvents CV1 As System.Windows.Controls.Canvas
    Friend WithEvents BT_SVscllL As System.Windows.Controls.Button
    Friend WithEvents BT_SVscllR As System.Windows.Controls.Button
    ''' <summary>
    ''' A WindowsFormsHost places a Windows Forms control inside the WPF layout, so whatever it
    ''' hosts follows Windows Forms rules for input and painting.
    ''' </summary>
    Friend WithEvents glHost As System.Windows.Forms.Integration.WindowsFormsHost
    Friend WithEvents slider_CamY As System.Windows.Controls.Slider
    Friend WithEvents slider_CamX As System.Windows.Controls.Slider
    Friend WithEvents LBm1 As System.Windows.Controls.Label
    Friend WithEvents LBm2 As System.Windows.Controls.Label
    Friend WithEvents Main_LB1 As System.Windows.Controls.Label
    Friend WithEvents slider_揺さぶり回転 As System.Windows.Controls.Slider
    Friend WithEvents LB2 As System.Windows.Controls.Label
    Friend WithEvents LB3 As System.Windows.Controls.Label
    Friend WithEvents sli_点前後 As System.Windows.Controls.Slider
    Friend WithEvents CB_Isワイヤーフレーム表示 As System.Windows.Controls.CheckBox
    Friend WithEvents slider_zoom As System.Windows.Controls.Slider
    Friend WithEvents CB_Is線をつかむ As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is裏面表示 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is点をつかむ As System.Windows.Controls.CheckBox
    Friend WithEvents BT_load_obj As System.Windows.Controls.Button
    Friend WithEvents CB_Is点表示 As System.Windows.Controls.CheckBox
    Friend WithEvents CV01 As System.Windows.Controls.Canvas
    Friend WithEvents BT_選択線削除 As System.Windows.Controls.Button
    Friend WithEvents BT_t3 As System.Windows.Controls.Button
    Friend WithEvents BT_t4 As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック全解除 As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック全選択 As System.Windows.Controls.Button
    Friend WithEvents BT_SelToBlk As System.Windows.Controls.Button
    Friend WithEvents BT_BlkToSel As System.Windows.Controls.Button
    Friend WithEvents BT_SelToDel As System.Windows.Controls.Button
    Friend WithEvents BT_DelToSel As System.Windows.Controls.Button
    Friend WithEvents BT_DelToBlk As System.Windows.Controls.Button
    Friend WithEvents BT_BlkToDel As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック編集TB As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック変形TB As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック横回転 As System.Windows.Controls.Button
    Friend WithEvents BT_ブロック縦回転 As System.Windows.Controls.Button
    Friend WithEvents CV03 As System.Windows.Controls.Canvas
    Friend WithEvents BT_ブロックコピー As System.Windows.Controls.Button
    Friend WithEvents CV04 As System.Windows.Controls.Canvas
    Friend WithEvents BT_光源回転 As System.Windows.Controls.Button
    Friend WithEvents CB_IsOrtho As System.Windows.Controls.CheckBox
    Friend WithEvents RB1_水平 As System.Windows.Controls.RadioButton
    Friend WithEvents RB2_垂直 As System.Windows.Controls.RadioButton
    Friend WithEvents RB3_近く As System.Windows.Controls.RadioButton
    Friend WithEvents CB_Is連結 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is光源表示 As System.Windows.Controls.CheckBox
    Friend WithEvents BT_ログ表示 As System.Windows.Controls.Button
    Friend WithEvents CB_IsY軸回転 As System.Windows.Controls.CheckBox
    Friend WithEvents CV02 As System.Windows.Controls.Canvas
    Friend WithEvents RB_塗りつぶし選択1 As System.Windows.Controls.RadioButton
    Friend WithEvents WP_g21 As System.Windows.Controls.WrapPanel
    Friend WithEvents LB_テクスチャー番号 As System.Windows.Controls.Label
    Friend WithEvents IM_テクスチャーサンプル As System.Windows.Controls.Image
    Friend WithEvents RB_塗りつぶし選択2 As System.Windows.Controls.RadioButton
    Friend WithEvents WP_g22 As System.Windows.Controls.WrapPanel
    Friend WithEvents BO_単色サンプル As System.Windows.Controls.Border
    Friend WithEvents TB_単色サンプル As System.Windows.Controls.TextBox
    Friend WithEvents BT_テクスチャー設定 As System.Windows.Controls.Button
    Friend WithEvents BT_単色設定 As System.Windows.Controls.Button
    Friend WithEvents CB_Is軸描画 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示顔投影 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示円形HP As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示背景画像 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示多角形表裏反転 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示除外多角形 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示ブロック変形 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示ブロック編集 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is表示ショートカットキー As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Isメッシュ描画 As System.Windows.Controls.CheckBox
    Friend WithEvents Main_LB12 As System.Windows.Controls.Label
    Friend WithEvents LB13 As System.Windows.Controls.Label
    Friend WithEvents CB_IsHighlightOn As System.Windows.Controls.CheckBox
    Friend WithEvents sli_fovy As System.Windows.Controls.Slider
    Friend WithEvents CB_Isマーク線のみ点表示 As System.Windows.Controls.CheckBox
    Friend WithEvents CB_Is線表示 As System.Windows.Controls.CheckBox
    Friend WithEvents LB背景画像表示中注意 As System.Windows.Controls.Label
    Friend WithEvents CBO_光源回転 As System.Windows.Controls.ComboBox
    Friend WithEvents LB_性能限界情報 As System.Windows.Controls.Label
    Friend WithEvents CB_多角形検索高速化 As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Typed as a DockPanel, unlike the CV fields above, which are Canvas. Code that uses it needs
    ''' DockPanel members, not Canvas ones.
    ''' </summary>
    Friend WithEvents CV14 As System.Windows.Controls.DockPanel
    ''' <summary>
    ''' These three radio buttons are declared side by side. WPF makes radio buttons that share a
    ''' parent or a GroupName mutually exclusive.
    ''' </summary>
    Friend WithEvents RB_sli方向注視点 As System.Windows.Controls.RadioButton
    Friend WithEvents RB_sli方向光源 As System.Windows.Controls.RadioButton
    Friend WithEvents RB_sli方向中心 As System.Windows.Controls.RadioButton

    ''' <summary>
    ''' InitializeComponent must run first, so any code added to this constructor that touches the
    ''' control fields has to come after it, or it will hit Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
