' Restores the main window's position and size, the stored bounds of each tool window, and display
' settings from a per-user registry key when the program starts. Position and size come first,
' then per-tool-window rectangles, which are stored in 設定０ and copied onto any GP tool windows
' that already exist. Next it reads the mouse-wheel flag, the colors, the clamped line thicknesses
' and the block-control levels, then calls ツールリボン設置. Last, it reads an optional forced
' graphics-board type, after which the key is closed.
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading

Imports Microsoft.Win32
Imports Dll_1


Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Loads every saved setting from the registry key named by GP.Reg_key into the window, 設定０ and
    ''' GP. A value missing from the key falls back to the default written in its GetValue call or
    ''' to the matching const.
    ''' </summary>
    Sub readREG()

        ' This one integer is reused for every numeric read; each read overwrites it before it is
        ' checked or clamped.
        Dim returnValue As Integer

        ' This one string is reused for every text read: the rectangle strings, the wheel flag and
        ' the graphics-board override.
        Dim readStr As String

        ' Each rectangle read below fills this, and it is replaced before it is stored, so no
        ' setting is left holding Nothing.
        Dim readWindowRect As Windowサイズ記憶 = Nothing
        ' CreateSubKey opens the key or creates it if absent. On a first run the key is empty, so
        ' every GetValue below returns its default.
        Dim CurrentUserKey As RegistryKey = Registry.CurrentUser.CreateSubKey(GP.Reg_key)

        ' MainWの座標と大きさ
        returnValue = CInt(CurrentUserKey.GetValue("MainW_top", 0))
        ' A missing top or left reads as 0 and passes the check. A negative stored value, and a
        ' missing (0) width or height, is skipped, so that bound keeps whatever the window already
        ' had.
        If returnValue >= 0 Then Me.Top = CDbl(returnValue)
        ' CInt raises an exception if a stored value cannot be converted to an integer, and the
        ' remaining reads are then skipped.
        returnValue = CInt(CurrentUserKey.GetValue("MainW_left", 0))
        If returnValue >= 0 Then Me.Left = CDbl(returnValue)
        returnValue = CInt(CurrentUserKey.GetValue("MainW_width", 0))
        If returnValue > 0 Then Me.Width = CDbl(returnValue)
        returnValue = CInt(CurrentUserKey.GetValue("MainW_height", 0))
        If returnValue > 0 Then Me.Height = CDbl(returnValue)


        ' 各TBの座標と大きさ
        readStr = CStr(CurrentUserKey.GetValue("背景画像TBサイズ記憶", ""))
        ' An empty string (a missing value) or any text the parser rejects can come back as
        ' Nothing, which the next line replaces with an all-zero rectangle. Each of the following
        ' pairs repeats this pattern for one tool window.
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.背景画像TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("多角形解除TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.多角形解除TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("ブロック変形TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.ブロック変形TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("多角形反転管理TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.多角形反転管理TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("テクスチャー編集TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.テクスチャー編集TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("円形HPTBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.円形HPTBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("顔投影TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.顔投影TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("テクスチャー選択TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.テクスチャー選択TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("char選択TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.char選択TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("線チューブ化TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.線チューブ化TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("ログ表示TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.ログ表示TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("ショートカットキー表示TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.ショートカットキー表示TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("SVG出力TBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.SVG出力TBサイズ記憶 = readWindowRect
        readStr = CStr(CurrentUserKey.GetValue("オプションTBサイズ記憶", ""))
        readWindowRect = レジストリーから画面サイズに(readStr)
        If readWindowRect Is Nothing Then readWindowRect = New Windowサイズ記憶(0, 0, 0, 0)
        設定０.オプションTBサイズ記憶 = readWindowRect



        ' Bounds are copied only onto tool windows that already exist; a window created later must
        ' take its bounds from 設定０ on its own. A rectangle that defaulted to zeros is applied
        ' as-is, with no range check as on the main window.
        If GP.背景画像TB IsNot Nothing Then
            GP.背景画像TB.Top = 設定０.背景画像TBサイズ記憶.top
            GP.背景画像TB.Left = 設定０.背景画像TBサイズ記憶.left

            GP.背景画像TB.Width = 設定０.背景画像TBサイズ記憶.width
            GP.背景画像TB.Height = 設定０.背景画像TBサイズ記憶.height
        End If

        ' Same copy of top, left, width and height, here for the polygon-release tool window.
        If GP.多角形解除TB IsNot Nothing Then
            GP.多角形解除TB.Top = 設定０.多角形解除TBサイズ記憶.top
            GP.多角形解除TB.Left = 設定０.多角形解除TBサイズ記憶.left

            GP.多角形解除TB.Width = 設定０.多角形解除TBサイズ記憶.width
            GP.多角形解除TB.Height = 設定０.多角形解除TBサイズ記憶.height
        End If

        If GP.ブロック変形TB IsNot Nothing Then
            GP.ブロック変形TB.Top = 設定０.ブロック変形TBサイズ記憶.top
            GP.ブロック変形TB.Left = 設定０.ブロック変形TBサイズ記憶.left

            GP.ブロック変形TB.Width = 設定０.ブロック変形TBサイズ記憶.width
            GP.ブロック変形TB.Height = 設定０.ブロック変形TBサイズ記憶.height
        End If

        If GP.多角形反転管理TB IsNot Nothing Then
            GP.多角形反転管理TB.Top = 設定０.多角形反転管理TBサイズ記憶.top
            GP.多角形反転管理TB.Left = 設定０.多角形反転管理TBサイズ記憶.left

            GP.多角形反転管理TB.Width = 設定０.多角形反転管理TBサイズ記憶.width
            GP.多角形反転管理TB.Height = 設定０.多角形反転管理TBサイズ記憶.height
        End If

        If GP.テクスチャー編集TB IsNot Nothing Then
            GP.テクスチャー編集TB.Top = 設定０.テクスチャー編集TBサイズ記憶.top
            GP.テクスチャー編集TB.Left = 設定０.テクスチャー編集TBサイズ記憶.left

            GP.テクスチャー編集TB.Width = 設定０.テクスチャー編集TBサイズ記憶.width
            GP.テクスチャー編集TB.Height = 設定０.テクスチャー編集TBサイズ記憶.height
        End If

        ' The same null check and four-property copy repeat for each of the remaining tool windows
        ' down to the option window.
        If GP.円形HPTB IsNot Nothing Then
            GP.円形HPTB.Top = 設定０.円形HPTBサイズ記憶.top
            GP.円形HPTB.Left = 設定０.円形HPTBサイズ記憶.left

            GP.円形HPTB.Width = 設定０.円形HPTBサイズ記憶.width
            GP.円形HPTB.Height = 設定０.円形HPTBサイズ記憶.height
        End If

        If GP.顔投影TB IsNot Nothing Then
            GP.顔投影TB.Top = 設定０.顔投影TBサイズ記憶.top
            GP.顔投影TB.Left = 設定０.顔投影TBサイズ記憶.left

            GP.顔投影TB.Width = 設定０.顔投影TBサイズ記憶.width
            GP.顔投影TB.Height = 設定０.顔投影TBサイズ記憶.height
        End If

        If GP.テクスチャー選択TB IsNot Nothing Then
            GP.テクスチャー選択TB.Top = 設定０.テクスチャー選択TBサイズ記憶.top
            GP.テクスチャー選択TB.Left = 設定０.テクスチャー選択TBサイズ記憶.left

            GP.テクスチャー選択TB.Width = 設定０.テクスチャー選択TBサイズ記憶.width
            GP.テクスチャー選択TB.Height = 設定０.テクスチャー選択TBサイズ記憶.height
        End If

        If GP.char選択TB IsNot Nothing Then
            GP.char選択TB.Top = 設定０.char選択TBサイズ記憶.top
            GP.char選択TB.Left = 設定０.char選択TBサイズ記憶.left

            GP.char選択TB.Width = 設定０.char選択TBサイズ記憶.width
            GP.char選択TB.Height = 設定０.char選択TBサイズ記憶.height
        End If

        If GP.線チューブ化TB IsNot Nothing Then
            GP.線チューブ化TB.Top = 設定０.線チューブ化TBサイズ記憶.top
            GP.線チューブ化TB.Left = 設定０.線チューブ化TBサイズ記憶.left

            GP.線チューブ化TB.Width = 設定０.線チューブ化TBサイズ記憶.width
            GP.線チューブ化TB.Height = 設定０.線チューブ化TBサイズ記憶.height
        End If

        If GP.ログ表示TB IsNot Nothing Then
            GP.ログ表示TB.Top = 設定０.ログ表示TBサイズ記憶.top
            GP.ログ表示TB.Left = 設定０.ログ表示TBサイズ記憶.left

            GP.ログ表示TB.Width = 設定０.ログ表示TBサイズ記憶.width
            GP.ログ表示TB.Height = 設定０.ログ表示TBサイズ記憶.height
        End If

        If GP.ショートカットキー表示TB IsNot Nothing Then
            GP.ショートカットキー表示TB.Top = 設定０.ショートカットキー表示TBサイズ記憶.top
            GP.ショートカットキー表示TB.Left = 設定０.ショートカットキー表示TBサイズ記憶.left

            GP.ショートカットキー表示TB.Width = 設定０.ショートカットキー表示TBサイズ記憶.width
            GP.ショートカットキー表示TB.Height = 設定０.ショートカットキー表示TBサイズ記憶.height
        End If

        If GP.SVG出力TB IsNot Nothing Then
            GP.SVG出力TB.Top = 設定０.SVG出力TBサイズ記憶.top
            GP.SVG出力TB.Left = 設定０.SVG出力TBサイズ記憶.left

            GP.SVG出力TB.Width = 設定０.SVG出力TBサイズ記憶.width
            GP.SVG出力TB.Height = 設定０.SVG出力TBサイズ記憶.height
        End If
        ' This block is the last tool window; a new tool window needs a read above and a block
        ' like this one.
        If GP.オプションTB IsNot Nothing Then
            GP.オプションTB.Top = 設定０.オプションTBサイズ記憶.top
            GP.オプションTB.Left = 設定０.オプションTBサイズ記憶.left

            GP.オプションTB.Width = 設定０.オプションTBサイズ記憶.width
            GP.オプションTB.Height = 設定０.オプションTBサイズ記憶.height
        End If

        ' The default is the text "False" rather than a Boolean, because the value is stored and
        ' parsed as a string.
        readStr = CStr(CurrentUserKey.GetValue("マウスホイール向き反転", "False"))
        Dim oBool As Boolean
        ' Boolean.TryParse accepts "True" or "false" in any letter case, giving True or False.
        ' Text such as "1" or "yes" fails, and oBool is then left False.
        If Not Boolean.TryParse(readStr, oBool) Then readStr = "False"
        設定０.マウスホイール向き反転 = oBool

        ' Each color read passes the open key, the value name, the setting and its const default,
        ' so the key must stay open until the last of these calls.
        SetColorValue(CurrentUserKey, "背景色", 設定０.背景色, 設定０.constCanvas背景色)
        SetColorValue(CurrentUserKey, "SVG実線表示色", 設定０.SVG実線表示色, 設定０.constSVG実線表示色)
        SetColorValue(CurrentUserKey, "SVG補助線表示色", 設定０.SVG補助線表示色, 設定０.constSVG補助線表示色)

        SetColorValue(CurrentUserKey, "SVG実線出力色", 設定０.SVG実線出力色, 設定０.constSVG実線出力色)
        SetColorValue(CurrentUserKey, "SVG補助線出力色", 設定０.SVG補助線出力色, 設定０.constSVG補助線出力色)

        SetColorValue(CurrentUserKey, "モデル線_表示色", 設定０.モデル線_表示色, 設定０.constモデル線_表示色)
        SetColorValue(CurrentUserKey, "補助線_表示色", 設定０.補助線_表示色, 設定０.const補助線_表示色)

        SetColorValue(CurrentUserKey, "HP色", 設定０.HP色, 設定０.constHP色)
        SetColorValue(CurrentUserKey, "HPハイライト色", 設定０.HPハイライト色, 設定０.constHPハイライト色)
        SetColorValue(CurrentUserKey, "円形HP連結線色", 設定０.円形HP連結線色, 設定０.const円形HP連結色)

        ' Display thicknesses default to 1 and are clamped to the range 1 to 4. For example, a
        ' stored 7 becomes 4 and a stored 0 or a negative value becomes 1.
        returnValue = CInt(CurrentUserKey.GetValue("SVG実線太さ", 1))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 4 Then returnValue = 4
        設定０.SVG実線太さ = returnValue
        returnValue = CInt(CurrentUserKey.GetValue("SVG補助線太さ", 1))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 4 Then returnValue = 4
        設定０.SVG補助線太さ = returnValue

        ' Output thicknesses use the same 1 to 4 clamp but default to 2 when the value is absent.
        returnValue = CInt(CurrentUserKey.GetValue("SVG実線出力太さ", 2))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 4 Then returnValue = 4
        設定０.SVG実線出力太さ = returnValue
        returnValue = CInt(CurrentUserKey.GetValue("SVG補助線出力太さ", 2))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 4 Then returnValue = 4
        設定０.SVG補助線出力太さ = returnValue


        ' The three block-control levels default to their consts and are clamped to 1 to 5. For
        ' example, a stored 9 becomes 5 and a stored 0 becomes 1.
        returnValue = CInt(CurrentUserKey.GetValue("ブロックctrl_ボタンサイズ5分割値", 設定０.constブロックctrl_ボタンサイズ5分割値))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 5 Then returnValue = 5
        設定０.ブロックctrl_ボタンサイズ5分割値 = returnValue
        returnValue = CInt(CurrentUserKey.GetValue("ブロックctrl_移動感度5分割値", 設定０.constブロックctrl_移動感度5分割値))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 5 Then returnValue = 5
        設定０.ブロックctrl_移動感度5分割値 = returnValue
        returnValue = CInt(CurrentUserKey.GetValue("ブロックctrl_不透明度5分割値", 設定０.constブロックctrl_不透明度5分割値))
        If returnValue < 1 Then returnValue = 1
        If returnValue > 5 Then returnValue = 5
        設定０.ブロックctrl_不透明度5分割値 = returnValue

        ツールリボン設置()
        ' An override letter stored in the registry can fix the graphics-board type. Only an exact
        ' "N" or "I" matches, so "n", an empty string or a missing value falls to Case Else.
        readStr = CStr(CurrentUserKey.GetValue("グラフィックボードタイプ強制設定値", ""))
        ' Both matching cases also set Is曲線Tess動作テスト実施済 to True and add a log entry. Case Else
        ' changes nothing, leaving GP.グラフィックボードタイプ and that flag as they were.
        Select Case readStr
            Case "N"
                ' "N" gives type 1 and "I" gives type 0.
                GP.グラフィックボードタイプ = 1
                曲線Tess動作テストClass.Is曲線Tess動作テスト実施済 = True
                GP.ログファイル.Add("OpenGL GPU種別 ：NVIDIA系に設定")
            Case "I"
                GP.グラフィックボードタイプ = 0
                曲線Tess動作テストClass.Is曲線Tess動作テスト実施済 = True
                GP.ログファイル.Add("OpenGL GPU種別 ：非NVIDIA系　または　内蔵グラフィック")
            Case Else
        End Select

        ' The key handle is released here, so it is closed only when every read above has
        ' completed without an exception.
        CurrentUserKey.Close()

    End Sub

End Class
