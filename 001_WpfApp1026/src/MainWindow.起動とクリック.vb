' Sets up the main window at load and handles left-button presses and releases on the OpenGL
' control. Loading builds the cursors, reads a file path from the command line, hands the window's
' controls to Dll_1.GP, prepares the per-user data folders and wires the control's mouse and size
' events. It then calls init00, 起動待ちと初期ロード and readREG in that order. The button-down handler
' stores the drag start state (pan, pixel position, handle point copies, drag points in normalized
' device coordinates) and adds undo steps according to what the pointer is over. The button-up
' handler reads that state to tell a click from a drag.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Dll_1
Imports Point = System.Windows.Point
Imports Brushes = System.Windows.Media.Brushes
Imports Vector2 = OpenTK.Vector2
Imports WinForms = System.Windows.Forms

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Setting this property also switches GP.glc's cursor between Hand and Default. Assigning
    ''' _IsSpaceKeyPushed directly would leave the cursor out of step with the flag.
    ''' </summary>
    Public Property IsSpaceKeyPushed() As Boolean
        Get
            Return _IsSpaceKeyPushed
        End Get
        Set(ByVal value As Boolean)
            _IsSpaceKeyPushed = value
            If _IsSpaceKeyPushed Then
                GP.glc.Cursor = WinForms.Cursors.Hand
            Else
                GP.glc.Cursor = WinForms.Cursors.Default
            End If
        End Set
    End Property
    ''' <summary>
    ''' Pixel position inside glc, taken at button down. Button up compares against it, so a move of
    ''' under 2 pixels counts as a click.
    ''' </summary>
    Public Property Drag開始時mouse座標() As System.Drawing.Point
    Public Property mouse中ボタン_isDrag As Boolean
    Public Property mouse_isDrag As Boolean
    ''' <summary>
    ''' Held in normalized device coordinates (-1 to 1), not pixels.
    ''' </summary>
    Private Property ドラッグ開始点() As Point
    ''' <summary>
    ''' Press point minus the values at indices 2 and 7 of GP.v_position_g, in the same normalized
    ''' coordinates.
    ''' </summary>
    Private Property 画像ドラッグ開始点左下より() As Point
    Public Property Drag開始時pan() As Point
    Public Property sli_点前後valueOLD() As Single
    Public Property 関連付け起動ファイルパス() As String

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' 座標を補完しない
        RenderOptions.SetBitmapScalingMode(grid1, BitmapScalingMode.LowQuality)

        'WinFormsHost内の画像もアンチエイリアス対象となる
        RenderOptions.SetEdgeMode(grid1, EdgeMode.Unspecified)

        'Grid内の全てのオブジェクトのキャッシュオプションを設定
        'キャッシュを有効にする
        RenderOptions.SetCachingHint(grid1, CachingHint.Cache)

        ' Both cursors are built from byte-array resources once, before any mouse handler is
        ' attached.
        GP.cursor_loupe = GP.CreateCursorFromByteArray2(My.Resources._000zoom1)

        GP.cursor_spuit = GP.CreateCursorFromByteArray2(My.Resources._000spuit)

        関連付け起動処理()

        ' Library code in Dll_1 reaches these window controls through GP, so the references are
        ' set before init00, 起動待ちと初期ロード and readREG run.
        Dll_1.GP.MainW_grid1 = grid1
        Dll_1.GP.MainW_canvas1 = glHost
        Dll_1.GP.MainW_CB_IsOrtho = CB_IsOrtho
        Dll_1.GP.MainW_Disable_slider_ValueChanged = Disable_slider_ValueChanged
        Dll_1.GP.MainW_slider_zoom = slider_zoom
        Dll_1.GP.MainWindow = Me
        Dll_1.GP.MainW_CB_Is軸描画 = CB_Is軸描画
        Dll_1.GP.MainW_CB_Is表示円形HP = CB_Is表示円形HP
        Dll_1.GP.MainW_CB_Is表示多角形表裏反転 = CB_Is表示多角形表裏反転
        Dll_1.GP.MainW_CB_Is表示背景画像 = CB_Is表示背景画像
        Dll_1.GP.MainW_CB_Is表示除外多角形 = CB_Is表示除外多角形
        Dll_1.GP.MainW_CB_Is表示顔投影 = CB_Is表示顔投影
        Dll_1.GP.MainW_CB_Is表示ショートカットキー = CB_Is表示ショートカットキー
        Dll_1.GP.MainW_CB_Is表示ブロック変形 = CB_Is表示ブロック変形
        Dll_1.GP.MainW_CB_Is表示ブロック編集 = CB_Is表示ブロック編集

        Dll_1.GP.MainW_CB_Is光源表示 = CB_Is光源表示
        Dll_1.GP.MainW_CB_Isワイヤーフレーム表示 = CB_Isワイヤーフレーム表示
        Dll_1.GP.MainW_CB_Isマーク線のみ点表示 = CB_Isマーク線のみ点表示
        Dll_1.GP.MainW_CB_Is点表示 = CB_Is点表示
        Dll_1.GP.MainW_CB_Is線表示 = CB_Is線表示
        Dll_1.GP.MainW_CB_Is点をつかむ = CB_Is点をつかむ
        Dll_1.GP.MainW_CB_Is線をつかむ = CB_Is線をつかむ
        Dll_1.GP.MainW_CB_Isメッシュ描画 = CB_Isメッシュ描画
        Dll_1.GP.MainW_CB_多角形検索高速化 = CB_多角形検索高速化
        Dll_1.GP.MainW_CB_Is裏面表示 = CB_Is裏面表示
        Dll_1.GP.MainW_CB_IsHighlightOn = CB_IsHighlightOn

        Dll_1.GP.MainW_座標値編集 = 座標値編集用
        Dll_1.GP.MainW_slider_zoom = slider_zoom
        Dll_1.GP.MainW_sli_fovy = sli_fovy
        Dll_1.GP.MainW_sli_揺さぶり回転 = slider_揺さぶり回転
        Dll_1.GP.Mainw_sli_CamX = slider_CamX
        Dll_1.GP.Mainw_sli_CamY = slider_CamY

        Dll_1.GP.MainW_BT_Del選択 = BT_Del選択
        Dll_1.GP.MainW_LB1 = Main_LB1

        Dll_1.GP.MainW_LB背景画像表示中注意1 = LB背景画像表示中注意
        Dll_1.GP.MainW_BO_単色サンプル = BO_単色サンプル

        Dll_1.GP.MainW_TB_単色サンプル = TB_単色サンプル
        Dll_1.GP.MainW_RB_塗りつぶし選択1 = RB_塗りつぶし選択1
        Dll_1.GP.MainW_RB_塗りつぶし選択2 = RB_塗りつぶし選択2
        Dll_1.GP.MainW_glHost = glHost
        Dll_1.GP.MainW_LB_テクスチャー番号 = LB_テクスチャー番号
        Dll_1.GP.MainW_LB14 = menu_LB14
        Dll_1.GP.MainW_LB3 = LB3
        Dll_1.GP.MainW_LB性能限界情報 = LB_性能限界情報
        Dll_1.GP.MainW_IM_テクスチャーサンプル = IM_テクスチャーサンプル

        ' The drawing reads these three tool windows on every frame and init00 sets their Owner,
        ' so they exist from the start.
        GP.背景画像TB = New 背景画像ToolBox()
        GP.顔投影TB = New 顔投影ToolBox()
        GP.テクスチャー編集TB = New テクスチャー編集ToolBox()

        ' Starts with the 水平 radio button checked.
        Me.RB1_水平.IsChecked = True

        '■プロパティをmainwindowのプロパティセットする
        GP.roamingフォルダー名 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\beldelor.com\ぷりスカ2"
        ' The base folder is created first because every later path is built by appending a
        ' subfolder name to it.
        If Directory.Exists(GP.roamingフォルダー名) = False Then
            Directory.CreateDirectory(GP.roamingフォルダー名)
        End If

        If Directory.Exists(GP.roamingフォルダー名 + GP.temptexフォルダー名) = False Then
            Directory.CreateDirectory(GP.roamingフォルダー名 + GP.temptexフォルダー名)
        End If

        ' Primitives are only seeded when the primitive folder is missing from the data folder,
        ' which in practice means the first start.
        If Directory.Exists(GP.roamingフォルダー名 + GP.プリミティブフォルダー名) = False Then

            Dim exeフォルダー As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) '起動しているプログラムのパスとファイル名を取得する

            If Directory.Exists(exeフォルダー + GP.プリミティブフォルダー名) Then
                '(roamingフォルダーに)「プリミティブ」フォルダーが見つかりません忘れがち
                My.Computer.FileSystem.CopyDirectory(exeフォルダー + "\プリミティブ", GP.roamingフォルダー名 + GP.プリミティブフォルダー名, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)

                ' Each free-model file goes into the base data folder itself, not a subfolder.
                ' Deleting first lets File.Copy, which does not overwrite, succeed when the file
                ' already exists.
                Dim diInfo As DirectoryInfo = New DirectoryInfo(exeフォルダー + GP.無料モデルフォルダー名)
                Dim files2 As FileInfo() = diInfo.GetFiles()

                For Each fi In files2
                    Dim path2 = GP.roamingフォルダー名 + "\" + fi.Name
                    File.Delete(path2)
                    File.Copy(fi.FullName, path2)
                Next
            Else
                ' Without a source folder, an empty primitive folder is created so this branch is
                ' not taken again on the next start.
                System.Windows.Forms.MessageBox.Show(String.Format("{0}フォルダーに「プリミティブ」フォルダーが見つかりません。", exeフォルダー))
                Directory.CreateDirectory(GP.roamingフォルダー名 + GP.プリミティブフォルダー名)

            End If

        End If

        'temptexフォルダーにファイルがあればデリート
        Dim diInfo2 As DirectoryInfo = New DirectoryInfo(GP.roamingフォルダー名 + GP.temptexフォルダー名)
        ' Temporary textures from earlier runs are removed on every start.
        Dim Files As FileInfo() = diInfo2.GetFiles()
        For Each file2 In Files
            file2.Delete()
        Next

        'sliderイベントキャンセル
        Disable_slider_ValueChanged = True
        ' Centres the slider, e.g. Minimum 10 and Maximum 90 give 50. The flag is held around the
        ' assignment and PerspectiveFovy is set directly just after.
        sli_fovy.Value = (sli_fovy.Minimum + sli_fovy.Maximum) / 2
        Disable_slider_ValueChanged = False

        Dll_1.GP.PerspectiveFovy = sli_fovy.Value
        ' Color.ToString gives the #AARRGGBB form, upper-cased here.
        TB_単色サンプル.Text = Dll_1.GP.多角形単色.Color.ToString.ToUpper

        '▲OpenGLの初期化処理▲
        AddHandler GP.glc.Load, AddressOf Dll_1.GP.glControl_Load
        'OpenGL
        AddHandler GP.glc.Resize, AddressOf GP.glControl_Resize ' sizeが変わった時にもLoad時と同じ処理をする

        'panとzoomの初期化処理
        AddHandler GP.glc.MouseMove, AddressOf glHost_MouseMove         '移動

        ' Wheel zoom goes straight to the Dll_1 handler, while the other mouse events go to this
        ' window's handlers.
        AddHandler GP.glc.MouseWheel, AddressOf Dll_1.GP.glHost_MouseWheel
        AddHandler GP.glc.MouseEnter, AddressOf glHost_MouseEnter
        AddHandler GP.glc.MouseLeave, AddressOf glHost_MouseLeave
        AddHandler GP.glc.MouseDown, AddressOf glHost_MouseDown
        AddHandler GP.glc.MouseUp, AddressOf glHost_MouseUp
        AddHandler GP.glc.MouseDoubleClick, AddressOf glHost_MouseDoubleClick
        AddHandler GP.glc.SizeChanged, AddressOf glHost_SizeChanged


        ' The GL control is placed in the host only after its Load and Resize handlers are
        ' attached.
        Me.glHost.Child = GP.glc
        GP.glc.Margin = New WinForms.Padding(0, 0, 0, 0)
        円形ハンドルポイント管理.円形ハンドル追加(円形ハンドルポイント管理.ハンドル分割数初期値)
        ' init00 runs after the controls, tool windows and folders above are set up.
        Dll_1.GP.init00()
        起動待ちと初期ロード()

        'レジストリ読み込み
        readREG()
        'windows formsフォーカスセット
        GP.glc.Focus()
        ' Focus is given to the WinForms control and then to its host so that keys reach the GL
        ' view.
        Me.glHost.Focus()

    End Sub

    ''' <summary>
    ''' Gets the file passed on the command line when the program is started from a file
    ''' association. It splits the command line on double quotes so that paths containing spaces
    ''' stay whole. For example, "C:\app\a.exe" "C:\d\m x.prs" splits into "", the exe path, " ",
    ''' "C:\d\m x.prs" and "". After trimming and dropping empty parts, two entries remain and the
    ''' second one is used.
    ''' </summary>
    Private Sub 関連付け起動処理()
        'ダブルクリックでソフト起動、処理メモ
        '・関連付け処理(VB.netの場合)
        ' ※分かりやすい様にコードを並べています


        Dim cm() As String = Environment.CommandLine.Split(Chr(34))
        'スペースでファイル名と判定されない為
        '先頭に起動パス後ろにパラメーターが格納
        Dim myCM As New List(Of String)
        For Each sp As String In cm
            sp = sp.Trim
            If sp <> "" Then
                myCM.Add(sp)
            End If
        Next
        関連付け起動ファイルパス = ""
        ' Only the first argument is kept. An empty string means there was no argument.
        If myCM.Count > 1 Then
            関連付け起動ファイルパス = myCM(1) '今回は最初の一つしか要らない…
        End If

    End Sub

    Private _IsGlHost_SizeChanged As Boolean

    Public Property IsGlHost_SizeChanged() As Boolean
        Get
            Return _IsGlHost_SizeChanged
        End Get
        Set(ByVal value As Boolean)
            _IsGlHost_SizeChanged = value
        End Set
    End Property
    ''' <summary>
    ''' Only ever sets the flag to True. Code that reads it is responsible for clearing it.
    ''' </summary>
    Private Sub glHost_SizeChanged(sender As Object, e As EventArgs)
        IsGlHost_SizeChanged = True
    End Sub
    Private Sub RB_塗りつぶし選択1_Checked(sender As Object, e As RoutedEventArgs) Handles RB_塗りつぶし選択1.Checked
        ' Skips the button while it has no layout height, as during window construction. The
        ' highlight and GP.選択中TexOrPict only change once it is laid out. Option 1 sets the flag to
        ' True and option 2 sets it to False.
        If RB_塗りつぶし選択1.ActualHeight >= 1 Then
            WP_g21.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFDF9D2"), System.Windows.Media.Color))
            WP_g22.Background = Nothing
            GP.選択中TexOrPict = True
        End If

    End Sub

    Private Sub RB_塗りつぶし選択2_Checked(sender As Object, e As RoutedEventArgs) Handles RB_塗りつぶし選択2.Checked
        If RB_塗りつぶし選択2.ActualHeight >= 1 Then
            WP_g21.Background = Nothing
            WP_g22.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFDF9D2"), System.Windows.Media.Color))
            GP.選択中TexOrPict = False
        End If

    End Sub

    ''' <summary>
    ''' Captures the drag start state, then branches on the kind of object under the pointer. The
    ''' branches add an undo step, snapshot the background image geometry, or prepare circular
    ''' handle or light dragging.
    ''' </summary>
    Private Sub glc_MouseLeftButtonDown(ByVal sender As Object, ByVal e As WinForms.MouseEventArgs)
        右クリックタイマー.Run()
        ' The pan and pixel position are kept so the drag can be measured from where it began.
        mouse_isDrag = True
        Drag開始時pan = GP.pan
        Drag開始時mouse座標 = New System.Drawing.Point(e.X, e.Y)

        LB2.Background = Brushes.Cyan
        真上クリックモード = 0
        真横クリックモード = 0
        GP.ブロック選択移動 = False
        ' The clone list is rebuilt from makeClone of every handle point, giving their state at
        ' the moment of the press.
        Dll_1.GP.ハンドルポイントclone.Clear()
        For Each se In GP.ハンドルポイント
            GP.ハンドルポイントclone.Add(se.makeClone)
        Next
        'ブロック選択された点を線から求め直す(点の番号が変わっていることがある)
        If GP.線2D_arr.Exists(Function(c) c.IsBLKSelect) Then GP.ブロック重心求積()

        ' These tests use And, which does not short-circuit, so 選択要素種別 is read even when IsValid
        ' is False.
        If マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then
            ' An undo step is only recorded outside the 選択 and 塗りつぶし modes and while the delete
            ' button is shown opaque.
            If Dll_1.GP.操作モード <> TB2_ListboxNo.選択 AndAlso Dll_1.GP.操作モード <> TB2_ListboxNo.塗りつぶし AndAlso BT_Del選択.Opacity > 0.5 Then
                '線がドラッグ移動された時 と 線選択解除時（ただのクリック）は別処理
                undoRedoClass.addNew(0)
            End If
        ElseIf マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.背景画像 Then
            'ドラッグ開始点glHostコントロール内座標
            '画像左下とドラッグ開始点の関係を調べる
            Dim p As System.Drawing.Point = e.Location
            ' Converts pixels to normalized device coordinates. With a viewport of 800 by 600,
            ' pixel (200,150) becomes (-0.5, 0.5), because y is flipped.
            Dim v_x As Single = (2 * p.X / GP.Mat4_Viewport(2) - 1)
            Dim v_y As Single = (-2 * p.Y / GP.Mat4_Viewport(3) + 1)
            画像ドラッグ開始点左下より = New Point(v_x - GP.v_position_g(2), v_y - GP.v_position_g(7))
            ドラッグ開始点 = New Point(v_x, v_y)
            Dim vlist As New List(Of Single)
            ' The values are copied into a new array, so later edits to GP.v_position_g leave the
            ' drag start snapshot unchanged.
            For Each v In GP.v_position_g
                vlist.Add(v)
            Next
            GP.v_position_g_ドラッグ開始時 = vlist.ToArray '値渡し

            undoRedoClass.addNew(1)
        ElseIf マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.背景画像ハンドルポイント Then
            Dim p As System.Drawing.Point = e.Location
            Dim v_x As Single = (2 * p.X / GP.Mat4_Viewport(2) - 1)
            Dim v_y As Single = (-2 * p.Y / GP.Mat4_Viewport(3) + 1)
            ドラッグ開始点 = New Point(v_x, v_y)
            Dim vlist As New List(Of Single)
            For Each v In GP.v_position_g
                vlist.Add(v)
            Next
            GP.v_position_g_ドラッグ開始時 = vlist.ToArray '値渡し

            undoRedoClass.addNew(1)
        ElseIf マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.線 Then
            ' The ID indexes GP.線2D_arr. Only a line that is already block-selected starts a block
            ' move.
            If GP.線2D_arr(マウスが乗ったObj.ID).IsBLKSelect Then
                GP.ブロック選択移動 = True
                undoRedoClass.addNew(0)
            End If
        ElseIf マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.面 Then
            Dim 多角形 = マウスが乗ったObj.選択された多角形()
            If 多角形 IsNot Nothing Then
                Dim 辺ID = 多角形.辺(0)
                ' If the polygon's first edge index is past the end of the line list, the handler
                ' returns without storing the drag start point.
                If GP.線2D_arr.Count - 1 < 辺ID Then
                    'Application中 の表現の「ぷりスカ」ファイルをオープン等した場合に様々な線片の数が変わる様な事もある
                    Exit Sub
                End If
                If GP.線2D_arr(辺ID).IsBLKSelect Then
                    GP.ブロック選択移動 = True
                    undoRedoClass.addNew(0)
                End If
            End If
        Else
            If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.円形ハンドルポイント Then
                Dim n As Integer = 円形ハンドルポイント管理.最後にポイントした点
                ' A value of -1 means no circular handle was pointed at, so no undo step or drag
                ' start is stored.
                If n > -1 Then
                    undoRedoClass.addNew(0, 3)
                    円形ハンドルポイント管理.円形HP_ドラッグ開始点 = 円形ハンドルポイント管理.円形ハンドルポイント情報List(n).point3D
                    円形ハンドルポイント管理.円形HPTB_影響線init(n)
                End If
            End If

            If GP.線2D_arr.Exists(Function(c) c.IsBLKSelect) Then
                'ブロック移動がドラッグでなく始まる時
                undoRedoClass.addNew(0)
            ElseIf マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.光源 Then
                uprojectLIB.Mat4__viewProjection = GP.Mat4_viewProjection
                uprojectLIB.Mat4__Viewport = GP.Mat4_Viewport
                ' Gets the light's screen position, then the screen position after a unit move.
                ' The X gap between them gives world units per pixel. For example, a 40-pixel gap
                ' gives a ratio of 0.025, so a press 20 pixels right of the light gives new_x =
                ' 0.5. The Y offset uses the same X-derived ratio.
                Dim psts As Point = uprojectLIB._2D投影(GP.光源位置, GP.pan) 'pstsは光源スクリーン座標
                Dim MouseLocation = e.Location
                'スクリーン座標の移動距離に対するオブジェクト座標の移動距離の比
                Dim ab As Point = uprojectLIB._2D投影(GP.光源移動(1, 1, False), GP.pan)
                Dim 比 As Double = Math.Abs(1 / (ab.X - psts.X))
                Dim new_x As Double = 比 * (MouseLocation.X - psts.X)
                Dim new_y As Double = 比 * (MouseLocation.Y - psts.Y)
                GP.光源移動距離 = New Point(new_x, new_y)
            ElseIf GP.IsSpuitMode Then
                RB_塗りつぶし選択2.IsChecked = True
                Exit Sub
            End If
        End If

        ' While the delete button is dimmed, the press point is always stored as the drag start.
        If BT_Del選択.Opacity < 0.5 Then
            Dim p As System.Drawing.Point = e.Location
            Dim v_x As Single = (2 * p.X / GP.Mat4_Viewport(2) - 1)
            Dim v_y As Single = (-2 * p.Y / GP.Mat4_Viewport(3) + 1)
            ドラッグ開始点 = New Point(v_x, v_y)
        End If

    End Sub 'glc_MouseLeftButtonDown

    ''' <summary>
    ''' Ends the drag and then handles release cases in order: click-to-load, block recentring,
    ''' range-selection menu, last-clicked point, texture selection toggle and refresh.
    ''' </summary>
    Private Sub glc_MouseLeftButtonUp(ByVal sender As Object, ByVal e As WinForms.MouseEventArgs)

        GP.IsIn座標値編集 = False

        mouse_isDrag = False
        LB2.Background = Brushes.White

        ' With fewer than two handle points and a move of under 2 pixels, the release counts as a
        ' click. The timer is stopped, BT_ロード is called, and nothing else runs.
        If GP.ハンドルポイント.Count < 2 Then
            If GP.getlength2D(New Point(Drag開始時mouse座標.X, Drag開始時mouse座標.Y), New Point(e.Location.X, e.Location.Y)) < 2 Then


                右クリックタイマー.timerStop()

                BT_ロード(sender, Nothing)
                Exit Sub
            End If
        End If
        If GP.ブロック選択移動 Then
            ' Recomputes the block centroid only when the press started a block move.
            GP.ブロック重心求積()

        End If
        GP.ブロック選択移動 = False
        マウス移動ズーム値前 = 0 'ターン系リセット
        If GP.Is選択範囲選択中 Then
            GP.Is選択範囲選択中 = False
            If GP.破線描画用線座標.Count > 1 Then
                Dim v As Vector2 = New Vector2(GP.破線描画用線座標(1).X - GP.破線描画用線座標(0).X, GP.破線描画用線座標(1).Y - GP.破線描画用線座標(0).Y)
                ' Ranges shorter than 0.05 between their first two points are discarded instead of
                ' opening the menu.
                If v.LengthFast < 0.05 Then
                    '範囲幅が小さ過ぎれば解除処理
                    GP.破線描画用線座標.Clear()
                    Exit Sub
                End If
                Dim list As New List(Of Tuple(Of String, ListBox_Custom.MyDelegate))
                list.Add(Tuple.Create(Of String, ListBox_Custom.MyDelegate)("範囲に掛かる線を選択", AddressOf Dll_1.GP.範囲に掛かる線を選択))
                list.Add(Tuple.Create(Of String, ListBox_Custom.MyDelegate)("範囲に含まれる線を選択", AddressOf Dll_1.GP.範囲に含まれる線を選択))
                list.Add(Tuple.Create(Of String, ListBox_Custom.MyDelegate)("キャンセル", AddressOf Dll_1.GP.範囲選択キャンセル))
                ' Offers three actions at the release point, each bound to a Dll_1.GP method.
                Dll_1.ListBox_Custom.init(list.ToArray, e.Location, 180)
            End If
        End If

        If マウスが乗ったObj.IsValid AndAlso マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント Then

            ' Remembers the released handle point and resets sli_点前後 to 0 with slider events
            ' suppressed.
            Dll_1.GP.最後にクリックされた点 = マウスが乗ったObj.ID
            Disable_slider_ValueChanged = True
            sli_点前後.Value = 0
            Disable_slider_ValueChanged = False
        End If

        ' Runs when nothing valid is under the pointer or a polygon face is.
        If マウスが乗ったObj.IsValid = False OrElse マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.面 Then


            If マウスが乗ったObj.IsValid And マウスが乗ったObj.選択要素種別 = Dll_1.マウスが乗ったObj.マウスが乗ったObj種別.面 Then
                'shift キーを押しながら多角形クリック → その多角形のテクスチャー選択を切り替える
                If Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.RightShift) Then
                    Dim cp = マウスが乗ったObj.選択された多角形()
                    If cp Is Nothing Then Return
                    If cp.Is表示 Then
                        Dim i1 = 組み合わせテストClass.多角形表現list.FindIndex(Function(c) c Is cp)
                        If i1 > -1 Then
                            組み合わせテストClass.多角形表現list(i1).Isテクスチャー選択中 = Not 組み合わせテストClass.多角形表現list(i1).Isテクスチャー選択中
                        End If
                        Dim j1 = 組み合わせテストClass.Lips形表現list.FindIndex(Function(c) c Is cp)
                        If j1 > -1 Then
                            組み合わせテストClass.Lips形表現list(j1).Isテクスチャー選択中 = Not 組み合わせテストClass.Lips形表現list(j1).Isテクスチャー選択中
                        End If
                    End If
                End If
            End If

            ' The first selected entry gives a combined index, with polygons first and lips forms
            ' after. With 5 polygons and lips index j = 2, a = 7.
            Dim i = 組み合わせテストClass.多角形表現list.FindIndex(Function(c) c.Isテクスチャー選択中)
            Dim j = 組み合わせテストClass.Lips形表現list.FindIndex(Function(c) c.Isテクスチャー選択中)
            Dim a As Integer
            ' When nothing is texture-selected, the texture tool's sliders are reset and no redraw
            ' is done.
            If i < 0 AndAlso j < 0 Then
                GP.テクスチャー編集TB.resetSlider()
                Exit Sub
            Else
                If i > -1 Then
                    a = i
                Else
                    a = 組み合わせテストClass.多角形表現list.Count + j
                End If

                Dim 多角形 = マウスが乗ったObj.選択された多角形()
                If 多角形 Is Nothing Then Return
                ' The UV view is refreshed for index a only when the polygon under the pointer is
                ' not itself texture-selected. A redraw follows in both cases.
                If Not 多角形.Isテクスチャー選択中 Then
                    GP.uv調整_画面更新(a)
                End If

                GP.drawobj()
            End If
        End If
    End Sub 'glc_MouseLeftButtonUp

    Private Property sli_点前後状態 As Integer

End Class
