' The MainWindow partial class loads its XAML markup once, then uses Connect to bind each numbered
' markup element to a window field, to a Click handler, or to both. The WPF loader calls Connect
' once per connection id while LoadComponent runs inside InitializeComponent. The fields assigned
' there therefore hold their controls only after InitializeComponent has returned. Alongside this
' wiring, nested types keep shared state: a one-shot timer that turns a held left button into a
' right-button mouse-down on the OpenGL host, a record of a button's name, image file name and
' tooltip, and a structure of Shared view and slider values.
Imports Dll_1
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports System.Web
Imports Dll_1.GP
Imports System.Windows
Imports System.Windows.Controls

Imports Timer = System.Timers.Timer
Imports System.Timers
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Guards InitializeComponent so the markup is loaded only once per window; a second call
    ''' returns before LoadComponent. Connect also sets it to True when it is handed an id it does
    ''' not recognise.
    ''' </summary>
    Private _contentLoaded As Boolean

    ''' <summary>
    ''' InitializeComponent
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/WpfApp1026;component/mainwindow.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\MainWindow.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub

    ''' <summary>
    ''' Connect gets one connectionId and its element per call. Each branch casts target to the
    ''' control type it expects, then stores it in a field, attaches a RoutedEventHandler, or does
    ''' both, and returns at once. If the markup element is not of that type, CType throws
    ''' InvalidCastException. The chain is a linear scan, so id 143 is compared against every
    ''' earlier value before it matches. An id outside 1 to 143 falls through to the last statement.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Ids 1 and 2 only store the root Grid and the Menu in grid1 and menu1; no handler is
        ' attached to either here.
        If (connectionId = 1) Then
            Me.grid1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        ' Each branch ends in Return, so exactly one branch runs per call; removing a Return would
        ' let control reach the final _contentLoaded assignment as if the id were unknown.
        If (connectionId = 2) Then
            Me.menu1 = CType(target,System.Windows.Controls.Menu)
            Return
        End If
        ' Ids 3 to 26 attach a Click handler to a MenuItem without keeping the item in a field.
        ' Code can therefore react to these items but cannot reach them later through a field
        ' name.
        If (connectionId = 3) Then
            
            #ExternalSource("..\..\MainWindow.xaml",17)
            ' Each AddHandler adds one more subscription. If Connect ran twice for the same
            ' element, BT_新規 would run twice per click, and only the _contentLoaded guard in
            ' InitializeComponent stops a second load.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_新規)
            
            #End ExternalSource
            ' Returning here keeps the cast of id 3 from being tried against any other branch's
            ' expected type.
            Return
        End If
        If (connectionId = 4) Then
            
            #ExternalSource("..\..\MainWindow.xaml",18)
            ' BT_ロード is bound to the MenuItem of id 4; renaming the handler requires changing this
            ' AddressOf, because nothing else ties the markup to the method.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_ロード)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 5) Then
            
            #ExternalSource("..\..\MainWindow.xaml",19)
            ' BT_上書きセーブ, BT_セーブ1 and BT_セーブ at ids 5, 6 and 7 are three distinct handlers on three
            ' distinct menu items, each with its own subscription.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_上書きセーブ)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 6) Then
            
            #ExternalSource("..\..\MainWindow.xaml",20)
            ' Id 6 is bound to BT_セーブ1, not BT_セーブ; the two names differ only by the trailing
            ' digit, so take care to keep the pairing when editing.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_セーブ1)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 7) Then
            
            #ExternalSource("..\..\MainWindow.xaml",21)
            ' Id 7 is bound to BT_セーブ; this is the handler that ids 5 and 6 do not use.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_セーブ)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 8) Then
            
            #ExternalSource("..\..\MainWindow.xaml",22)
            ' BT_マージ on id 8 has the same RoutedEventHandler signature as every other menu handler
            ' here, so any method with (sender As Object, e As RoutedEventArgs) can be swapped in.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_マージ)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 9) Then
            
            #ExternalSource("..\..\MainWindow.xaml",23)
            ' Id 9 binds BT_クリップボードコピー; like ids 3 to 26, its MenuItem is not stored.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_クリップボードコピー)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 10) Then
            
            #ExternalSource("..\..\MainWindow.xaml",24)
            ' Id 10 binds BT_セーブsvg, a separate handler from the three save handlers above.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_セーブsvg)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 11) Then
            
            #ExternalSource("..\..\MainWindow.xaml",25)
            ' Id 11 binds BT_終了; like the others, the handler receives the MenuItem as sender,
            ' because the item is never stored in a field.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_終了)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 12) Then
            
            #ExternalSource("..\..\MainWindow.xaml",27)
            ' Ids 12 and 13 bind BT_戻る and BT_進む to two separate menu items, each with its own
            ' handler.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_戻る)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 13) Then
            
            #ExternalSource("..\..\MainWindow.xaml",28)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_進む)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 14) Then
            
            #ExternalSource("..\..\MainWindow.xaml",29)
            ' Id 14 binds BT_孤立点削除 with the same cast-and-subscribe pattern.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_孤立点削除)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 15) Then
            
            #ExternalSource("..\..\MainWindow.xaml",30)
            ' Ids 15 and 16 use handlers BT_テクスチャー設定_Click and BT_単色設定_Click. The Buttons named
            ' BT_テクスチャー設定 and BT_単色設定 at ids 118 and 119 are only stored, and Connect attaches no
            ' handler to them.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_テクスチャー設定_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 16) Then
            
            #ExternalSource("..\..\MainWindow.xaml",31)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_単色設定_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 17) Then
            
            #ExternalSource("..\..\MainWindow.xaml",32)
            ' Id 17 binds BT_スポイト; id 18 binds BT_線チューブ化 in the next branch.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_スポイト)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 18) Then
            
            #ExternalSource("..\..\MainWindow.xaml",33)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_線チューブ化)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 19) Then
            
            #ExternalSource("..\..\MainWindow.xaml",36)
            ' Ids 19 and 20 bind BT_視点ロード and BT_視点セーブ; nothing in Connect links them to the
            ' Shared properties of 簡易セーブ内容 below.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_視点ロード)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 20) Then
            
            #ExternalSource("..\..\MainWindow.xaml",37)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_視点セーブ)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 21) Then
            
            #ExternalSource("..\..\MainWindow.xaml",39)
            ' Id 21 binds BT_モデル名変更 and id 22 binds BT_ログ表示_Click. The Button stored as BT_ログ表示 at
            ' id 107 gets no handler in Connect.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル名変更)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 22) Then
            
            #ExternalSource("..\..\MainWindow.xaml",40)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_ログ表示_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 23) Then
            
            #ExternalSource("..\..\MainWindow.xaml",42)
            ' Ids 23 to 26 bind BT_設定, BT_モデル上に設定, BT_モデル横に設定 and BT_モデル下に設定, each to its own menu
            ' item.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 24) Then
            
            #ExternalSource("..\..\MainWindow.xaml",43)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル上に設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 25) Then
            
            #ExternalSource("..\..\MainWindow.xaml",44)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル横に設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 26) Then
            
            #ExternalSource("..\..\MainWindow.xaml",45)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル下に設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 27) Then
            
            #ExternalSource("..\..\MainWindow.xaml",47)
            ' From id 27, many branches both store the MenuItem and subscribe through that field.
            ' The field must be assigned first, because the AddHandler that follows reads it;
            ' swapping the two statements would make AddHandler see an unassigned field.
            Me.Menu_BT_表示FIT = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",47)
            ' Subscribing through Menu_BT_表示FIT, rather than the cast target, reaches the same
            ' object, because the field was set from target one statement earlier.
            AddHandler Me.Menu_BT_表示FIT.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_表示FIT)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 28) Then
            
            #ExternalSource("..\..\MainWindow.xaml",48)
            ' Ids 27 to 39 and 42 to 47 follow this store-then-subscribe pattern, so both the
            ' handler and other code can reach these items, for example to change IsChecked or
            ' IsEnabled.
            Me.Menu_ワイヤーフレーム表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",48)
            AddHandler Me.Menu_ワイヤーフレーム表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_ワイヤーフレーム表示)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 29) Then
            
            #ExternalSource("..\..\MainWindow.xaml",49)
            Me.Menu_線表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",49)
            ' Menu_線表示 is wired to BT_線表示; the field name and handler name match here, unlike the
            ' next branch.
            AddHandler Me.Menu_線表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_線表示)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 30) Then
            
            #ExternalSource("..\..\MainWindow.xaml",50)
            Me.Menu_HP表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",50)
            ' The field is named Menu_HP表示 but its handler is BT_点表示; the pairing is set only by
            ' this line.
            AddHandler Me.Menu_HP表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_点表示)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 31) Then
            
            #ExternalSource("..\..\MainWindow.xaml",51)
            Me.Menu_線ロック = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",51)
            AddHandler Me.Menu_線ロック.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_線ロック)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 32) Then
            
            #ExternalSource("..\..\MainWindow.xaml",52)
            Me.Menu_HPロック = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",52)
            ' Likewise Menu_HPロック is wired to BT_点ロック, not to a handler with HP in its name.
            AddHandler Me.Menu_HPロック.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_点ロック)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 33) Then
            
            #ExternalSource("..\..\MainWindow.xaml",54)
            Me.Menu_背景画像 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",54)
            ' Ids 33 to 39 use handlers whose names end in TB_Click and are built from the field
            ' name, e.g. Menu_背景画像 with Menu_背景画像TB_Click.
            AddHandler Me.Menu_背景画像.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_背景画像TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 34) Then
            
            #ExternalSource("..\..\MainWindow.xaml",55)
            Me.Menu_顔投影 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",55)
            AddHandler Me.Menu_顔投影.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_顔投影TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 35) Then
            
            #ExternalSource("..\..\MainWindow.xaml",56)
            Me.Menu_多角形反転管理 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",56)
            ' Menu_多角形反転管理 is paired with Menu_多角形反転管理TB_Click, following the same
            ' name-plus-TB_Click scheme.
            AddHandler Me.Menu_多角形反転管理.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_多角形反転管理TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 36) Then
            
            #ExternalSource("..\..\MainWindow.xaml",57)
            Me.Menu_多角形解除 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",57)
            AddHandler Me.Menu_多角形解除.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_多角形解除TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 37) Then
            
            #ExternalSource("..\..\MainWindow.xaml",58)
            Me.Menu_円形HP = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",58)
            AddHandler Me.Menu_円形HP.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_円形HPTB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 38) Then
            
            #ExternalSource("..\..\MainWindow.xaml",59)
            Me.Menu_ブロック変形 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",59)
            ' Menu_ブロック変形 uses Menu_ブロック変形TB_Click. The Button BT_ブロック変形TB at id 94 is stored
            ' without any handler in Connect.
            AddHandler Me.Menu_ブロック変形.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_ブロック変形TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 39) Then
            
            #ExternalSource("..\..\MainWindow.xaml",60)
            Me.Menu_テクスチャー編集 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",60)
            ' Id 39 is the last of the TB_Click group; the ids that follow change pattern.
            AddHandler Me.Menu_テクスチャー編集.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_テクスチャー編集TB_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 40) Then
            
            #ExternalSource("..\..\MainWindow.xaml",61)
            ' Ids 40 and 41 return to handler-only binding: BT_平行投影に設定 and BT_透視投影に設定 are
            ' attached, but their items are not kept. CB_IsOrtho at id 101 is stored as a separate
            ' CheckBox.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_平行投影に設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 41) Then
            
            #ExternalSource("..\..\MainWindow.xaml",62)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_透視投影に設定)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 42) Then
            
            #ExternalSource("..\..\MainWindow.xaml",63)
            Me.Menu_裏面表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",63)
            ' Menu_裏面表示 at id 42 and CheckBox CB_Is裏面表示 at id 76 are separate fields. Only the
            ' menu item gets a handler here.
            AddHandler Me.Menu_裏面表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_裏面表示)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 43) Then
            
            #ExternalSource("..\..\MainWindow.xaml",64)
            Me.Menu_ハイライト表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",64)
            ' Menu_ハイライト表示 is wired to BT_ハイライト; the CheckBox CB_IsHighlightOn at id 132 is only
            ' stored.
            AddHandler Me.Menu_ハイライト表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_ハイライト)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 44) Then
            
            #ExternalSource("..\..\MainWindow.xaml",65)
            Me.Menu_座標軸表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",65)
            AddHandler Me.Menu_座標軸表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_座標軸表示)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 45) Then
            
            #ExternalSource("..\..\MainWindow.xaml",66)
            Me.Menu_Y軸回転 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",66)
            ' Menu_Y軸回転 is wired to BT_y軸で回転, with a lowercase y in the handler name; the CheckBox
            ' CB_IsY軸回転 at id 108 is only stored.
            AddHandler Me.Menu_Y軸回転.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_y軸で回転)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 46) Then
            
            #ExternalSource("..\..\MainWindow.xaml",69)
            Me.Menu_マーク線のみHP表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",69)
            ' Ids 46 and 47 use handlers named after their fields with a plain _Click suffix.
            AddHandler Me.Menu_マーク線のみHP表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_マーク線のみHP表示_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 47) Then
            
            #ExternalSource("..\..\MainWindow.xaml",70)
            Me.Menu_メッシュ表示 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",70)
            AddHandler Me.Menu_メッシュ表示.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_メッシュ表示_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 48) Then
            
            #ExternalSource("..\..\MainWindow.xaml",74)
            ' Ids 48 to 54 are handler-only again: model selection, model addition, model folder,
            ' and four help-related handlers.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル選択)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 49) Then
            
            #ExternalSource("..\..\MainWindow.xaml",77)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデル追加)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 50) Then
            
            #ExternalSource("..\..\MainWindow.xaml",80)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_モデルフォルダー)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 51) Then
            
            #ExternalSource("..\..\MainWindow.xaml",83)
            ' BT_HelpMenu1, BT_ShortCutkeys, BT_HelpMenu2 and BT_OpenHP at ids 51 to 54 are four
            ' separate handlers.
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_HelpMenu1)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 52) Then
            
            #ExternalSource("..\..\MainWindow.xaml",84)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_ShortCutkeys)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 53) Then
            
            #ExternalSource("..\..\MainWindow.xaml",85)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_HelpMenu2)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 54) Then
            
            #ExternalSource("..\..\MainWindow.xaml",86)
            AddHandler CType(target,System.Windows.Controls.MenuItem).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_OpenHP)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 55) Then
            
            #ExternalSource("..\..\MainWindow.xaml",88)
            ' menu_LB14 is stored without a handler and starts with a lowercase m, unlike the
            ' Menu_ fields above. Code that refers to it must use this exact casing in source,
            ' even though VB itself ignores case.
            Me.menu_LB14 = CType(target,System.Windows.Controls.MenuItem)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 56) Then
            
            #ExternalSource("..\..\MainWindow.xaml",133)
            ' From id 56 on, almost every branch only stores the element, typed by the cast:
            ' Canvas, TextBox, ScrollViewer, Button, Slider, Label, CheckBox, RadioButton and
            ' others. The exceptions are ids 72 and 100, which also attach a handler.
            Me.CV04_Copy1 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 57) Then
            
            #ExternalSource("..\..\MainWindow.xaml",134)
            Me.座標値編集用 = CType(target,System.Windows.Controls.TextBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 58) Then
            
            #ExternalSource("..\..\MainWindow.xaml",169)
            ' SV1 is cast to ScrollViewer and CV1 to Canvas. The Buttons BT_SVscllL and BT_SVscllR
            ' at ids 60 and 61 are stored without handlers.
            Me.SV1 = CType(target,System.Windows.Controls.ScrollViewer)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 59) Then
            
            #ExternalSource("..\..\MainWindow.xaml",170)
            Me.CV1 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 60) Then
            
            #ExternalSource("..\..\MainWindow.xaml",188)
            Me.BT_SVscllL = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 61) Then
            
            #ExternalSource("..\..\MainWindow.xaml",191)
            Me.BT_SVscllR = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 62) Then
            
            #ExternalSource("..\..\MainWindow.xaml",200)
            ' glHost is a Windows Forms WindowsFormsHost. Mouse input for the hosted control uses
            ' System.Windows.Forms event types, which is why MyClock below builds a Windows Forms
            ' MouseEventArgs.
            Me.glHost = CType(target,System.Windows.Forms.Integration.WindowsFormsHost)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 63) Then
            
            #ExternalSource("..\..\MainWindow.xaml",262)
            ' The slider fields are stored only, so any ValueChanged wiring must come from the
            ' markup attributes or from code that uses these fields after loading.
            Me.slider_CamY = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 64) Then
            
            #ExternalSource("..\..\MainWindow.xaml",266)
            Me.slider_CamX = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 65) Then
            
            #ExternalSource("..\..\MainWindow.xaml",270)
            Me.LBm1 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 66) Then
            
            #ExternalSource("..\..\MainWindow.xaml",271)
            Me.LBm2 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 67) Then
            
            #ExternalSource("..\..\MainWindow.xaml",272)
            Me.Main_LB1 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 68) Then
            
            #ExternalSource("..\..\MainWindow.xaml",273)
            ' slider_揺さぶり回転, slider_CamX, slider_CamY and sli_fovy are Sliders whose Value is
            ' Double. The matching Shared properties in 簡易セーブ内容 are Single.
            Me.slider_揺さぶり回転 = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 69) Then
            
            #ExternalSource("..\..\MainWindow.xaml",278)
            Me.LB2 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 70) Then
            
            #ExternalSource("..\..\MainWindow.xaml",279)
            Me.LB3 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 71) Then
            
            #ExternalSource("..\..\MainWindow.xaml",280)
            Me.sli_点前後 = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 72) Then
            
            #ExternalSource("..\..\MainWindow.xaml",287)
            ' Id 72 is the only Button bound handler-only. Button_Click_2 is attached, but the
            ' Button is not kept in any field.
            AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.Button_Click_2)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 73) Then
            
            #ExternalSource("..\..\MainWindow.xaml",292)
            ' CheckBox fields such as CB_Isワイヤーフレーム表示 expose IsChecked as Nullable(Of Boolean), so
            ' reading them as a plain Boolean needs a conversion or comparison.
            Me.CB_Isワイヤーフレーム表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 74) Then
            
            #ExternalSource("..\..\MainWindow.xaml",295)
            Me.slider_zoom = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 75) Then
            
            #ExternalSource("..\..\MainWindow.xaml",305)
            Me.CB_Is線をつかむ = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 76) Then
            
            #ExternalSource("..\..\MainWindow.xaml",306)
            Me.CB_Is裏面表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 77) Then
            
            #ExternalSource("..\..\MainWindow.xaml",307)
            Me.CB_Is点をつかむ = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 78) Then
            
            #ExternalSource("..\..\MainWindow.xaml",312)
            ' BT_load_obj is stored as a Button with no handler attached in Connect.
            Me.BT_load_obj = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 79) Then
            
            #ExternalSource("..\..\MainWindow.xaml",313)
            Me.CB_Is点表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 80) Then
            
            #ExternalSource("..\..\MainWindow.xaml",328)
            Me.CV01 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 81) Then
            
            #ExternalSource("..\..\MainWindow.xaml",330)
            ' Ids 81 to 98 store a run of Buttons and two Canvases; Connect attaches no handler to
            ' any of them.
            Me.BT_選択線削除 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 82) Then
            
            #ExternalSource("..\..\MainWindow.xaml",331)
            Me.BT_t3 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 83) Then
            
            #ExternalSource("..\..\MainWindow.xaml",332)
            Me.BT_t4 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 84) Then
            
            #ExternalSource("..\..\MainWindow.xaml",333)
            Me.BT_Del選択 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 85) Then
            
            #ExternalSource("..\..\MainWindow.xaml",341)
            Me.BT_ブロック全解除 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 86) Then
            
            #ExternalSource("..\..\MainWindow.xaml",342)
            Me.BT_ブロック全選択 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 87) Then
            
            #ExternalSource("..\..\MainWindow.xaml",343)
            ' BT_SelToBlk, BT_BlkToSel, BT_SelToDel, BT_DelToSel, BT_DelToBlk and BT_BlkToDel at
            ' ids 87 to 92 are six distinct stored Buttons.
            Me.BT_SelToBlk = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 88) Then
            
            #ExternalSource("..\..\MainWindow.xaml",344)
            Me.BT_BlkToSel = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 89) Then
            
            #ExternalSource("..\..\MainWindow.xaml",345)
            Me.BT_SelToDel = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 90) Then
            
            #ExternalSource("..\..\MainWindow.xaml",346)
            Me.BT_DelToSel = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 91) Then
            
            #ExternalSource("..\..\MainWindow.xaml",347)
            Me.BT_DelToBlk = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 92) Then
            
            #ExternalSource("..\..\MainWindow.xaml",348)
            Me.BT_BlkToDel = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 93) Then
            
            #ExternalSource("..\..\MainWindow.xaml",356)
            Me.BT_ブロック編集TB = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 94) Then
            
            #ExternalSource("..\..\MainWindow.xaml",357)
            Me.BT_ブロック変形TB = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 95) Then
            
            #ExternalSource("..\..\MainWindow.xaml",359)
            Me.BT_ブロック横回転 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 96) Then
            
            #ExternalSource("..\..\MainWindow.xaml",360)
            Me.BT_ブロック縦回転 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 97) Then
            
            #ExternalSource("..\..\MainWindow.xaml",362)
            ' CV03 and CV04 at ids 97 and 99 are Canvases, as are CV01, CV02, CV1 and CV04_Copy1.
            Me.CV03 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 98) Then
            
            #ExternalSource("..\..\MainWindow.xaml",364)
            Me.BT_ブロックコピー = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 99) Then
            
            #ExternalSource("..\..\MainWindow.xaml",365)
            Me.CV04 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 100) Then
            
            #ExternalSource("..\..\MainWindow.xaml",467)
            ' Id 100 is the second Button with a handler. It also stores the Button in BT_光源回転
            ' before subscribing through that field, with the same order rule as the menu items
            ' above.
            Me.BT_光源回転 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            
            #ExternalSource("..\..\MainWindow.xaml",467)
            ' The handler is BT_光源回転_Click, which differs from the field name by the _Click
            ' suffix. The ComboBox CBO_光源回転 at id 137 is stored separately with no handler.
            AddHandler Me.BT_光源回転.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BT_光源回転_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 101) Then
            
            #ExternalSource("..\..\MainWindow.xaml",475)
            Me.CB_IsOrtho = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 102) Then
            
            #ExternalSource("..\..\MainWindow.xaml",482)
            ' RB1_水平, RB2_垂直 and RB3_近く are RadioButtons stored without handlers; checks between
            ' them are grouped by their markup, not by Connect.
            Me.RB1_水平 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 103) Then
            
            #ExternalSource("..\..\MainWindow.xaml",487)
            Me.RB2_垂直 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 104) Then
            
            #ExternalSource("..\..\MainWindow.xaml",490)
            Me.RB3_近く = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 105) Then
            
            #ExternalSource("..\..\MainWindow.xaml",493)
            Me.CB_Is連結 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 106) Then
            
            #ExternalSource("..\..\MainWindow.xaml",494)
            Me.CB_Is光源表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 107) Then
            
            #ExternalSource("..\..\MainWindow.xaml",506)
            Me.BT_ログ表示 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 108) Then
            
            #ExternalSource("..\..\MainWindow.xaml",507)
            Me.CB_IsY軸回転 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 109) Then
            
            #ExternalSource("..\..\MainWindow.xaml",509)
            Me.CV02 = CType(target,System.Windows.Controls.Canvas)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 110) Then
            
            #ExternalSource("..\..\MainWindow.xaml",527)
            ' RB_塗りつぶし選択1 and RB_塗りつぶし選択2 at ids 110 and 114 are separate RadioButtons, each
            ' followed by its own WrapPanel, WP_g21 and WP_g22.
            Me.RB_塗りつぶし選択1 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 111) Then
            
            #ExternalSource("..\..\MainWindow.xaml",528)
            Me.WP_g21 = CType(target,System.Windows.Controls.WrapPanel)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 112) Then
            
            #ExternalSource("..\..\MainWindow.xaml",535)
            Me.LB_テクスチャー番号 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 113) Then
            
            #ExternalSource("..\..\MainWindow.xaml",548)
            ' IM_テクスチャーサンプル is a WPF Image, and BO_単色サンプル at id 116 is a Border; both are stored
            ' only.
            Me.IM_テクスチャーサンプル = CType(target,System.Windows.Controls.Image)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 114) Then
            
            #ExternalSource("..\..\MainWindow.xaml",560)
            Me.RB_塗りつぶし選択2 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 115) Then
            
            #ExternalSource("..\..\MainWindow.xaml",561)
            Me.WP_g22 = CType(target,System.Windows.Controls.WrapPanel)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 116) Then
            
            #ExternalSource("..\..\MainWindow.xaml",562)
            Me.BO_単色サンプル = CType(target,System.Windows.Controls.Border)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 117) Then
            
            #ExternalSource("..\..\MainWindow.xaml",578)
            Me.TB_単色サンプル = CType(target,System.Windows.Controls.TextBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 118) Then
            
            #ExternalSource("..\..\MainWindow.xaml",580)
            Me.BT_テクスチャー設定 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 119) Then
            
            #ExternalSource("..\..\MainWindow.xaml",581)
            Me.BT_単色設定 = CType(target,System.Windows.Controls.Button)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 120) Then
            
            #ExternalSource("..\..\MainWindow.xaml",594)
            ' Ids 120 to 129 are a block of CheckBoxes stored with no handlers.
            Me.CB_Is軸描画 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 121) Then
            
            #ExternalSource("..\..\MainWindow.xaml",596)
            Me.CB_Is表示顔投影 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 122) Then
            
            #ExternalSource("..\..\MainWindow.xaml",597)
            Me.CB_Is表示円形HP = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 123) Then
            
            #ExternalSource("..\..\MainWindow.xaml",598)
            Me.CB_Is表示背景画像 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 124) Then
            
            #ExternalSource("..\..\MainWindow.xaml",599)
            Me.CB_Is表示多角形表裏反転 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 125) Then
            
            #ExternalSource("..\..\MainWindow.xaml",600)
            Me.CB_Is表示除外多角形 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 126) Then
            
            #ExternalSource("..\..\MainWindow.xaml",601)
            Me.CB_Is表示ブロック変形 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 127) Then
            
            #ExternalSource("..\..\MainWindow.xaml",602)
            Me.CB_Is表示ブロック編集 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 128) Then
            
            #ExternalSource("..\..\MainWindow.xaml",603)
            Me.CB_Is表示ショートカットキー = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 129) Then
            
            #ExternalSource("..\..\MainWindow.xaml",604)
            Me.CB_Isメッシュ描画 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 130) Then
            
            #ExternalSource("..\..\MainWindow.xaml",616)
            Me.Main_LB12 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 131) Then
            
            #ExternalSource("..\..\MainWindow.xaml",618)
            Me.LB13 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 132) Then
            
            #ExternalSource("..\..\MainWindow.xaml",619)
            Me.CB_IsHighlightOn = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 133) Then
            
            #ExternalSource("..\..\MainWindow.xaml",620)
            ' sli_fovy is a Slider field; the Shared property of the same name in 簡易セーブ内容 is a
            ' Single and a different member.
            Me.sli_fovy = CType(target,System.Windows.Controls.Slider)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 134) Then
            
            #ExternalSource("..\..\MainWindow.xaml",639)
            Me.CB_Isマーク線のみ点表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 135) Then
            
            #ExternalSource("..\..\MainWindow.xaml",640)
            Me.CB_Is線表示 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 136) Then
            
            #ExternalSource("..\..\MainWindow.xaml",648)
            ' LB背景画像表示中注意 and LB_性能限界情報 are Labels stored only.
            Me.LB背景画像表示中注意 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 137) Then
            
            #ExternalSource("..\..\MainWindow.xaml",660)
            Me.CBO_光源回転 = CType(target,System.Windows.Controls.ComboBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 138) Then
            
            #ExternalSource("..\..\MainWindow.xaml",666)
            Me.LB_性能限界情報 = CType(target,System.Windows.Controls.Label)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 139) Then
            
            #ExternalSource("..\..\MainWindow.xaml",668)
            ' CB_多角形検索高速化 is a CheckBox with no handler in Connect.
            Me.CB_多角形検索高速化 = CType(target,System.Windows.Controls.CheckBox)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 140) Then
            
            #ExternalSource("..\..\MainWindow.xaml",710)
            ' Although the CV prefix is used for Canvases elsewhere, CV14 is cast to DockPanel, so
            ' code using it must treat it as a DockPanel, not a Canvas.
            Me.CV14 = CType(target,System.Windows.Controls.DockPanel)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 141) Then
            
            #ExternalSource("..\..\MainWindow.xaml",713)
            ' The three RB_sli方向 RadioButtons at ids 141 to 143 are the last ids handled; 143 is
            ' the highest value Connect recognises.
            Me.RB_sli方向注視点 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 142) Then
            
            #ExternalSource("..\..\MainWindow.xaml",718)
            Me.RB_sli方向光源 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 143) Then
            
            #ExternalSource("..\..\MainWindow.xaml",720)
            Me.RB_sli方向中心 = CType(target,System.Windows.Controls.RadioButton)
            
            #End ExternalSource
            Return
        End If
        ' Reached only when connectionId is none of 1 to 143. Setting _contentLoaded then marks
        ' the component as loaded without storing or wiring anything.
        Me._contentLoaded = true
    End Sub

    ''' <summary>
    ''' Every member is Shared, so the whole window shares one timer and one handler flag, and a new
    ''' instance of this class has no state of its own. Call Run when the left button goes down and
    ''' timerStop when it is released or a drag starts. If neither stop arrives within the interval,
    ''' MyClock fires.
    ''' </summary>
    Public Class 右クリックタイマー
        ''' <summary>
        ''' Through the Timer alias at the top of the file, this is System.Timers.Timer. It raises
        ''' Elapsed on a thread-pool thread, not the UI thread, which is why MyClock marshals its
        ''' work through the Dispatcher.
        ''' </summary>
        Private Shared timer1 As New Timer()
        ''' <summary>
        ''' Keeps Elapsed subscribed exactly once across repeated Run calls. The setter is public,
        ''' so setting it back to False would let the next Run add a second subscription, and
        ''' MyClock would then run twice per elapse.
        ''' </summary>
        Public Shared Property IsAddedHandler As Boolean = False
        ''' <summary>
        ''' 左ボタンを押した時に開始。1秒押し続けると右クリックと同じ処理(MyClock)
        ''' </summary>
        Public Shared Sub Run()
            ' Only the first Run subscribes MyClock; later calls only restart the countdown.
            If Not IsAddedHandler Then
                AddHandler timer1.Elapsed, AddressOf MyClock
                IsAddedHandler = True
            End If
            ' An interval of 1000 ms with AutoReset False makes Elapsed fire once per Start.
            ' Calling Run again before it fires sets Interval on a running timer, which restarts
            ' the count, so each Run measures a fresh second from the latest press.
            timer1.Interval = 1000
            timer1.AutoReset = False
            timer1.Start()
        End Sub
        ''' <summary>
        ''' Stopping before the second has passed prevents MyClock from running for that press. A
        ''' dispatch that MyClock has already queued is not withdrawn by this call.
        ''' </summary>
        Public Shared Sub timerStop()
            timer1.Stop()
        End Sub
        ''' <summary>
        ''' Runs on the timer's thread. It casts the object held in GP.MainWindow to MainWindow, and
        ''' CType throws InvalidCastException if that object is of another type.
        ''' </summary>
        Public Shared Sub MyClock(sender As Object, e As ElapsedEventArgs)
            Dim w As MainWindow = CType(GP.MainWindow, MainWindow)
            ' BeginInvoke queues the lambda on the window's UI thread and returns at once.
            ' mouse_isDrag and glHost_MouseDown are therefore touched on the thread that owns
            ' them, not on the timer thread.
            w.Dispatcher.BeginInvoke(Sub()
                                         'ドラッグをやめ、マウスの位置で右クリックの処理
                                         w.mouse_isDrag = False
                                         ' Builds a Windows Forms MouseEventArgs with the Right
                                         ' button, a click count of 1, the X and Y of GP.マウスポイント_前
                                         ' and a wheel delta of 0, and passes GP.glc as the
                                         ' sender. For example, a stored point of (120, 45)
                                         ' reaches glHost_MouseDown as a right press at (120, 45).
                                         ' mouse_isDrag is cleared first, so the handler sees it
                                         ' False.
                                         w.glHost_MouseDown(GP.glc, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Right, 1, GP.マウスポイント_前.X, GP.マウスポイント_前.Y, 0))
                                     End Sub)
        End Sub
    End Class

    ''' <summary>
    ''' Holds three strings per button: its name, its image file name and a tooltip derived from the
    ''' name. The constructor sets all three.
    ''' </summary>
    Public Class ボタン初期設定情報class
        Public Property ボタン名 As String
        Public Property ボタン画像ファイル名 As String
        Public Property tooltip As String
        ''' <summary>
        ''' The parameters are ByRef but are only read, never assigned, so the caller's variables
        ''' are left unchanged. Literals or property values passed here are copied to temporaries by
        ''' VB, as usual for ByRef.
        ''' </summary>
        Public Sub New(ByRef _ボタン名 As String, ByRef _ボタン画像ファイル名 As String)
            ボタン名 = _ボタン名
            ボタン画像ファイル名 = _ボタン画像ファイル名
            ' The tooltip is the name with a leading #, so a name of abc gives #abc. The curly
            ' quotation marks around # are accepted by VB as ordinary string delimiters.
            tooltip = “#” & _ボタン名
        End Sub
    End Class

    ''' <summary>
    ''' A Private Structure with only Shared properties: instances carry no data, and every value
    ''' lives once per application, read and written as 簡易セーブ内容 followed by the member name. Being
    ''' Private, only code inside MainWindow can reach it.
    ''' </summary>
    Private Structure 簡易セーブ内容
        ''' <summary>
        ''' Four Point3DUser values make up the stored 3D view state; nothing here sets them, so
        ''' they hold the type's default until assigned.
        ''' </summary>
        Public Shared Property カメラ位置 As Point3DUser
        Public Shared Property 注視点 As Point3DUser
        Public Shared Property 水平方向ベクトル As Point3DUser
        Public Shared Property 垂直方向ベクトル As Point3DUser
        ''' <summary>
        ''' pan is a WPF System.Windows.Point of two Doubles, separate from the Point3DUser values
        ''' above.
        ''' </summary>
        Public Shared Property pan As System.Windows.Point
        ''' <summary>
        ''' 表示倍率 is a Single; it starts at 0 until assigned.
        ''' </summary>
        Public Shared Property 表示倍率 As Single

        ''' <summary>
        ''' The three slider-related values are Single, while WPF Slider.Value is Double. A value
        ''' stored from a slider is narrowed, and reading it back widens it without recovering the
        ''' lost digits; for example 0.1 as Double comes back as about 0.100000001.
        ''' </summary>
        Public Shared Property sli_揺さぶり回転Val As Single
        Public Shared Property sli_CamXVal As Single
        Public Shared Property sli_CamYVal As Single
        ''' <summary>
        ''' sli_fovy here is a Shared Single, distinct from the Slider field of the same name on
        ''' MainWindow; inside MainWindow code, an unqualified sli_fovy refers to the Slider.
        ''' </summary>
        Public Shared Property sli_fovy As Single

        ''' <summary>
        ''' Stored as a plain Boolean, whereas CheckBox.IsChecked is Nullable(Of Boolean). Copying
        ''' between them needs a conversion, and an indeterminate check state has no Boolean value
        ''' to store.
        ''' </summary>
        Public Shared Property CB_IsOrtho As Boolean
        ''' <summary>
        ''' The only member with an explicit initializer. It starts False and stays False until code
        ''' sets it, while the other Single and Boolean members start at 0 and False by default.
        ''' </summary>
        Public Shared Property IsEnable As Boolean = False
    End Structure
End Class
