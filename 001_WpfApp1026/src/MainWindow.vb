' Code-behind for the main window of an editor of line objects. It saves the window's geometry,
' the geometry of each toolbox, colours and line widths to a key under the current user's
' registry. Its click handlers open modal toolboxes for choosing a texture and for SVG output, and
' it fills the character chooser from model files found under the roaming folder. Each toolbox is
' created fresh, placed from its record in 設定０, and its new geometry is written back to 設定０ on
' close so that writeREG can persist it. The remaining handlers move lines of 線2D_arr between the
' selected, delete-selected and block-selected flags, recording an undo entry first and redrawing
' last.
Imports System.IO
Imports Dll_1
Imports Dll_1.GP
Imports Microsoft.Win32
Imports system.Xaml
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Text
Imports System.Windows.Media.Effects
Imports System.Runtime.InteropServices
Imports System.Xml

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Declared WithEvents so that its Handles clause binds. Its opacity doubles as the on/off
    ''' state of a toggle.
    ''' </summary>
    Friend WithEvents BT_Del選択 As System.Windows.Controls.Button

    ''' <summary>
    ''' Reads a colour string from the registry into 設定obj, which is ByRef so the caller's variable
    ''' is replaced. An empty or missing value, or text that ColorTranslator.FromHtml cannot parse,
    ''' leaves the default brush 規定値 in place. A parsed colour is rebuilt from its R, G and B only,
    ''' so any alpha in the stored text is dropped.
    ''' </summary>
    Private Sub SetColorValue(ByRef regkey As Microsoft.Win32.RegistryKey, ByRef RegkeyST As String, ByRef 設定obj As SolidColorBrush, 規定値 As SolidColorBrush)


        '------------------------------------------
        Dim iro As String = CType(regkey.GetValue(RegkeyST, ""), String)
        '------------------------------------------
        If iro <> "" Then

            Dim h_col As System.Drawing.Color
            ' FromHtml throws on malformed text; the jump skips the brush creation and falls
            ' through to the default assignment.
            Try
                h_col = System.Drawing.ColorTranslator.FromHtml(iro)

            Catch ex As Exception

                GoTo 規定値設定
            End Try

            設定obj = New SolidColorBrush(Windows.Media.Color.FromRgb(h_col.R, h_col.G, h_col.B))

            Return
        End If
規定値設定:
        設定obj = 規定値


    End Sub
    ''' <summary>
    ''' Parses a comma-separated geometry string into a Windowサイズ記憶 and returns Nothing on any
    ''' failure. The fields are left, top, width, height, an integer extra, and an optional text
    ''' sixth field.
    ''' </summary>
    Private Function レジストリーから画面サイズに(ByRef s As String) As Windowサイズ記憶
        Dim retValue As Windowサイズ記憶 = Nothing


        Dim ss() As String = {}
        Dim ii(5) As Integer


        Try
            ss = s.Split(","c)

            ' A count above 6 returns Nothing. A count below 5 makes the indexing below throw, and
            ' the Catch also turns that into Nothing.
            If ss.Length >= 1 AndAlso ss.Length <= 6 Then


                For i = 0 To 3


                    Dim num As Integer

                    If Integer.TryParse(ss(i), num) Then
                        ii(i) = num
                    Else
                        Return retValue
                    End If

                Next

                Dim num2 As Integer

                If Integer.TryParse(ss(4), num2) Then
                    ii(4) = num2
                Else
                    Return retValue
                End If

                ' Example: "10,20,300,400,0" gives the four-value form without touching field six.
                ' "10,20,300,400,3" has no sixth field, so ss(5) throws and the result is Nothing.
                If ii(4) < 1 Then
                    retValue = New Windowサイズ記憶(ii(0), ii(1), ii(2), ii(3))
                    Return retValue
                End If

                ' A blank sixth field, as in "10,20,300,400,3,", gives the five-value form. Any
                ' other text is passed through as the sixth argument.
                If ss(5).Trim = "" Then
                    retValue = New Windowサイズ記憶(ii(0), ii(1), ii(2), ii(3), ii(4))
                Else
                    retValue = New Windowサイズ記憶(ii(0), ii(1), ii(2), ii(3), ii(4), ss(5))
                End If


            End If


        Catch ex As Exception

        End Try

        Return retValue
    End Function
    ''' <summary>
    ''' Persists settings under HKCU. Geometry records are stored through their ToString output,
    ''' while colours and widths are passed to SetValue in their own types.
    ''' </summary>
    Public Sub writeREG()

        Dim regkey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key if it exists and creates it otherwise, so this works on the
        ' first run.
        regkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GP.Reg_key)

        'MAINWINDOW TOPLEFT
        regkey.SetValue("MainW_top", Me.Top)
        regkey.SetValue("MainW_left", Me.Left)
        regkey.SetValue("MainW_width", Me.Width)
        regkey.SetValue("MainW_height", Me.Height)


        ' Each toolbox record is saved as text. The same record is what each toolbox click handler
        ' reads when it places that toolbox.
        regkey.SetValue("背景画像TBサイズ記憶", 設定０.背景画像TBサイズ記憶.ToString())
        regkey.SetValue("多角形解除TBサイズ記憶", 設定０.多角形解除TBサイズ記憶.ToString())
        regkey.SetValue("ブロック変形TBサイズ記憶", 設定０.ブロック変形TBサイズ記憶.ToString())
        regkey.SetValue("多角形反転管理TBサイズ記憶", 設定０.多角形反転管理TBサイズ記憶.ToString())
        regkey.SetValue("テクスチャー編集TBサイズ記憶", 設定０.テクスチャー編集TBサイズ記憶.ToString())
        regkey.SetValue("円形HPTBサイズ記憶", 設定０.円形HPTBサイズ記憶.ToString())
        regkey.SetValue("顔投影TBサイズ記憶", 設定０.顔投影TBサイズ記憶.ToString())
        regkey.SetValue("テクスチャー選択TBサイズ記憶", 設定０.テクスチャー選択TBサイズ記憶.ToString())
        regkey.SetValue("char選択TBサイズ記憶", 設定０.char選択TBサイズ記憶.ToString())
        regkey.SetValue("線チューブ化TBサイズ記憶", 設定０.線チューブ化TBサイズ記憶.ToString())
        regkey.SetValue("ログ表示TBサイズ記憶", 設定０.ログ表示TBサイズ記憶.ToString())
        regkey.SetValue("ショートカットキー表示TBサイズ記憶", 設定０.ショートカットキー表示TBサイズ記憶.ToString())
        regkey.SetValue("SVG出力TBサイズ記憶", 設定０.SVG出力TBサイズ記憶.ToString())
        regkey.SetValue("オプションTBサイズ記憶", 設定０.オプションTBサイズ記憶.ToString())


        ' The wheel flag is stored as the text of its ToString value, not as a number.
        regkey.SetValue("マウスホイール向き反転", 設定０.マウスホイール向き反転.ToString)


        regkey.SetValue("背景色", 設定０.背景色)
        regkey.SetValue("SVG実線表示色", 設定０.SVG実線表示色)
        regkey.SetValue("SVG補助線表示色", 設定０.SVG補助線表示色)
        regkey.SetValue("SVG実線出力色", 設定０.SVG実線出力色)
        regkey.SetValue("SVG補助線出力色", 設定０.SVG補助線出力色)
        regkey.SetValue("モデル線_表示色", 設定０.モデル線_表示色)
        regkey.SetValue("補助線_表示色", 設定０.補助線_表示色)
        regkey.SetValue("HP色", 設定０.HP色)
        regkey.SetValue("HPハイライト色", 設定０.HPハイライト色)
        regkey.SetValue("円形HP連結線色", 設定０.円形HP連結線色)
        regkey.SetValue("SVG実線太さ", 設定０.SVG実線太さ)
        regkey.SetValue("SVG補助線太さ", 設定０.SVG補助線太さ)
        regkey.SetValue("SVG実線出力太さ", 設定０.SVG実線出力太さ)
        regkey.SetValue("SVG補助線出力太さ", 設定０.SVG補助線出力太さ)

        regkey.SetValue("ブロックctrl_ボタンサイズ5分割値", 設定０.ブロックctrl_ボタンサイズ5分割値)
        regkey.SetValue("ブロックctrl_移動感度5分割値", 設定０.ブロックctrl_移動感度5分割値)
        regkey.SetValue("ブロックctrl_不透明度5分割値", 設定０.ブロックctrl_不透明度5分割値)

        ' The key is closed only here, after every value has been written.
        regkey.Close()


    End Sub

    ''' <summary>
    ''' Opens the texture chooser modally with the current texture preselected. On close it stores
    ''' the pick in GP.選択中テクスチャー and saves the dialog's geometry and preview-size value for the next
    ''' opening.
    ''' </summary>
    Private Sub BT_テクスチャー設定_Click(sender As Object, e As RoutedEventArgs) Handles BT_テクスチャー設定.Click

        テクスチャー選択TB = New テクスチャー選択ToolBox(0)

        テクスチャー選択TB.選択された番号 = GP.選択中テクスチャー
        テクスチャー選択TB.Top = 設定０.テクスチャー選択TBサイズ記憶.top
        テクスチャー選択TB.Left = 設定０.テクスチャー選択TBサイズ記憶.left
        テクスチャー選択TB.Width = 設定０.テクスチャー選択TBサイズ記憶.width
        テクスチャー選択TB.Height = 設定０.テクスチャー選択TBサイズ記憶.height
        テクスチャー選択TB.表示サイズスライダー設定(設定０.テクスチャー選択TBサイズ記憶.attrib1)


        ' If ShowDialog throws, the handler leaves early: the selection and the stored geometry
        ' stay unchanged and no redraw happens.
        Try
            テクスチャー選択TB.ShowDialog()
        Catch ex As Exception
            Return
        End Try

        ' Any number not above zero, including a negative one, is stored as 0.
        If テクスチャー選択TB.選択された番号 > 0 Then

            GP.選択中テクスチャー = テクスチャー選択TB.選択された番号
        Else

            GP.選択中テクスチャー = 0
        End If

        設定０.テクスチャー選択TBサイズ記憶 = New Windowサイズ記憶(テクスチャー選択TB.Left, テクスチャー選択TB.Top, テクスチャー選択TB.Width, テクスチャー選択TB.Height, テクスチャー選択TB.get_pvsizeValue())
        テクスチャー選択TB = Nothing

        多角形塗りつぶし状態表示()
        顔投影TB.im_tex更新()
        ' Redrawing comes last so that it sees the new texture and the refreshed fill and
        ' face-projection displays.
        drawobj()

    End Sub


    Private Sub BT_単色設定_Click(sender As Object, e As RoutedEventArgs) Handles BT_単色設定.Click

        Dim cd As New Forms.ColorDialog()

        ' On cancel the previous colour stays, but the fill display is still
        ' refreshed. Unlike colours read from the registry, alpha is kept here.
        If cd.ShowDialog = Forms.DialogResult.OK Then
            多角形単色 = New SolidColorBrush(Windows.Media.Color.FromArgb(cd.Color.A, cd.Color.R, cd.Color.G, cd.Color.B))

        End If

        多角形塗りつぶし状態表示()
        cd = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds the character chooser from every file under GP.roamingフォルダー名 and its subfolders. It
    ''' returns 1 when the folder is missing (after showing a message) or holds no files, and 0
    ''' otherwise.
    ''' </summary>
    Private Function char選択画面Init() As Integer

        Dim retval As Integer = 0


        Dim フォルダー以下のファイル一覧() As String

        Dim target_path As String
        Dim ext As String
        Dim fn_characters As String

        Dim lst_image As New List(Of String)
        Dim lst_psk2 As New List(Of String)
        Dim lst_Xml As New List(Of String)


        If Directory.Exists(GP.roamingフォルダー名) = False Then
            System.Windows.Forms.MessageBox.Show("ぷりスカシステムフォルダーがありません。")
            Return 1
        End If

        フォルダー以下のファイル一覧 = Directory.GetFiles(GP.roamingフォルダー名, "*", SearchOption.AllDirectories)

        If フォルダー以下のファイル一覧.Count < 1 Then
            Return 1
        End If

        For Each target_path In フォルダー以下のファイル一覧

            ext = IO.Path.GetExtension(target_path).ToLower


            ' Both .xml and .psk2 files go into lst_Xml; the header reader below picks the parser
            ' by extension. Extensions are lower-cased, so ".PNG" is matched as well.
            If ext = ".xml" Then
                lst_Xml.Add(target_path)
            End If
            If ext = ".psk2" Then
                lst_Xml.Add(target_path)

            End If
            If ext = ".jpg" OrElse ext = ".jpeg" OrElse ext = ".png" OrElse ext = ".bmp" OrElse ext = ".gif" Then
                lst_image.Add(target_path)

            End If
        Next


        ' The panel is emptied before refilling, so repeated calls do not stack duplicate entries
        ' in it.
        GP.char選択TB.WP外_ClearChildren()

        Dim num_ As Integer = 0


        For Each target_path In lst_Xml

            ext = IO.Path.GetExtension(target_path).ToLower

            fn_characters = System.IO.Path.GetFileNameWithoutExtension(target_path)
            Dim fn As String = System.IO.Path.GetFileName(target_path)
            Dim strUpperPath As String = System.IO.Path.GetDirectoryName(target_path)
            'ヘッダーの読み込み

            Dim h() As String = New String(1) {}
            h(0) = "名前が定義されていません。"
            h(1) = "---"
            ' Only files whose header yields a non-empty maker (Item3) are listed; all others are
            ' skipped.
            Dim tp = モデルヘッダー情報を読む(target_path)


            '作者名が入っていない,取得できない場合は読み込まない
            '作者名が入っている場合、充填する。
            If tp.Item3 <> "" Then
                '名前とコメントの設定
                h(0) = tp.Item1
                h(1) = tp.Item2

                '画像を充填。
                Dim im As String = ""

                ' Takes the first image in any scanned folder whose file name starts with the
                ' model's base name plus a dot. For "abc.xml", "abc.png" and "abc.v2.png" match,
                ' but "abcd.png" does not.
                Dim image = lst_image.Find(Function(str) IO.Path.GetFileName(str).IndexOf(fn_characters & ".") = 0)
                If image IsNot Nothing Then
                    im = image
                Else
                    im = ""
                End If

                ' num_ grows only for listed files, so it is both the entry's number and the index
                ' of the entry just added. That holds only if childrenCopy starts empty.
                char選択TB.childrenCopy.Add(New grid_user2(GP.char選択TB, num_, h(0), h(1), im, fn, target_path, tp.Item3))

                char選択TB.WP外_ChildrenAdd(char選択TB.childrenCopy(num_))


                num_ += 1
            End If
        Next

        char選択TB.WP外Focus()

        Return 0


    End Function


    ''' <summary>
    ''' Returns (name, comment, maker) for a model file. An extension other than .xml or .psk2
    ''' yields three empty strings.
    ''' </summary>
    Private Function モデルヘッダー情報を読む(ByVal fs As String) As Tuple(Of String, String, String)

        Dim Name As String = ""
        Dim Comment As String = ""
        Dim Maker As String = ""
        Dim count As Integer = 0


        Dim ext As String = System.IO.Path.GetExtension(fs).ToLower

        If ext = ".xml" Then

            Dim sr As StreamReader = New StreamReader(fs, System.Text.Encoding.UTF8)

            Dim s As String
            Do While sr.Peek() > -1
                s = sr.ReadLine.Trim
                ' A tag counts only when the whole trimmed line is that element, such as
                ' "<name>Foo</name>" giving "Foo". A later matching line overwrites an earlier
                ' one.
                If s.StartsWith("<maker>") AndAlso s.EndsWith("</maker>") Then
                    s = s.Substring("<maker>".Length)
                    s = s.Substring(0, s.Length - "</maker>".Length)
                    Maker = s

                End If

                If s.StartsWith("<name>") AndAlso s.EndsWith("</name>") Then
                    s = s.Substring("<name>".Length)
                    s = s.Substring(0, s.Length - "</name>".Length)
                    Name = s

                End If

                If s.StartsWith("<content>") AndAlso s.EndsWith("</content>") Then
                    s = s.Substring("<content>".Length)
                    s = s.Substring(0, s.Length - "</content>".Length)
                    Comment = s
                End If

                ' count is checked after each line, so at most the first 13 lines are examined.
                count += 1
                If count > 12 Then
                    Exit Do
                End If
            Loop
            sr.Close()

            Return Tuple.Create(Name, Comment, Maker)

        ElseIf ext = ".psk2" Then
            '------------------------------------------
            Return prsk情報を読む(fs)
            '------------------------------------------

        End If


        Return Tuple.Create(Name, Comment, Maker)

    End Function
    ''' <summary>
    ''' Reads the first 1024 bytes of a .psk2 file and parses the header from them.
    ''' </summary>
    Private Function prsk情報を読む(ByVal fs As String) As Tuple(Of String, String, String)
        Dim result As Tuple(Of String, String, String)
        Using fstr As New System.IO.FileStream(fs, FileMode.Open, FileAccess.Read)
            ' A new byte array starts zeroed, so in a file shorter than 1 KB the unread tail reads
            ' as 0 bytes, which end the header loop.
            Dim fsbuf() As Byte = New Byte(1023) {}
            '-------------------------------------------
            fstr.Read(fsbuf, 0, fsbuf.Length)
            '-------------------------------------------
            result = prskヘッダー解析(fsbuf)

        End Using
        Return result
    End Function

    ''' <summary>
    ''' Expects a first byte of 10, then a text run up to the first 0 byte or the end of the buffer.
    ''' Any other layout yields three empty strings.
    ''' </summary>
    Private Function prskヘッダー解析(ByRef buf() As Byte) As Tuple(Of String, String, String)
        Dim ict As Integer = 0

        Dim i As Integer


        Dim lst_bt As New List(Of Byte)

        i = readByte_FromArr(buf, ict)

        If i <> 10 Then
            Return Tuple.Create("", "", "")
        End If

        lst_bt.Clear()

        ' readByte_FromArr returns -1 past the end, so the `<= 0` test stops at either a 0 byte or
        ' the end of the buffer.
        Do
            i = readByte_FromArr(buf, ict)
            If i <= 0 Then Exit Do
            lst_bt.Add(CByte(i))
        Loop


        ' The collected bytes are decoded with code page 932 (Shift-JIS) and split on commas.
        Dim ih = System.Text.Encoding.GetEncoding(932).GetString(lst_bt.ToArray).Split(","c)

        ' A run that does not yield exactly 23 fields, for example 22 or 24, is rejected.
        If ih.Length <> 23 Then
            Return Tuple.Create("", "", "")
        End If

        ' Field 0 is returned as the maker, field 1 as the name and field 2 as the comment,
        ' matching the order of the XML reader's tuple.
        Return Tuple.Create(ih(1).Trim, ih(2).Trim, ih(0).Trim)

    End Function
    ''' <summary>
    ''' Returns the byte at count as 0–255 and advances the caller's ByRef counter. Past the end it
    ''' returns -1 and leaves the counter unchanged.
    ''' </summary>
    Private Function readByte_FromArr(ByRef buf() As Byte, ByRef count As Integer) As Integer

        If count > buf.Length - 1 Then
            ' In VB this hex literal is the Integer -1.
            Return &HFFFFFFFF
        End If
        Dim i = CInt(buf(count))
        count += 1

        Return i
    End Function




    ''' <summary>
    ''' Opens the SVG output toolbox modally, owned by the main window and placed from its stored
    ''' record. On close it saves the four-value geometry and redraws.
    ''' </summary>
    Private Sub BT_セーブsvg(sender As Object, e As RoutedEventArgs)

        SVG出力TB = New SVG出力ToolBox()
        SVG出力TB.Owner = Me


        SVG出力TB.Top = 設定０.SVG出力TBサイズ記憶.top
        SVG出力TB.Left = 設定０.SVG出力TBサイズ記憶.left
        SVG出力TB.Width = 設定０.SVG出力TBサイズ記憶.width
        SVG出力TB.Height = 設定０.SVG出力TBサイズ記憶.height

        ' visualize runs before ShowDialog, because ShowDialog blocks until the toolbox closes.
        SVG出力TB.visualize()
        SVG出力TB.ShowDialog()
        設定０.SVG出力TBサイズ記憶 = New Windowサイズ記憶(SVG出力TB.Left, SVG出力TB.Top, SVG出力TB.Width, SVG出力TB.Height)
        SVG出力TB = Nothing
        drawobj()

    End Sub

    ''' <summary>
    ''' Each of these check and uncheck handlers only triggers a redraw; checking or unchecking the
    ''' box has no other effect in this file.
    ''' </summary>
    Private Sub CB_Is裏面表示_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Is裏面表示.Checked
        GP.drawobj()
    End Sub

    Private Sub CB_Is裏面表示_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Is裏面表示.Unchecked
        GP.drawobj()
    End Sub

    Private Sub CB_Isメッシュ描画_Checked(sender As Object, e As RoutedEventArgs) Handles CB_Isメッシュ描画.Checked
        GP.drawobj()
    End Sub

    Private Sub CB_Isメッシュ描画_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_Isメッシュ描画.Unchecked
        GP.drawobj()
    End Sub

    Private Sub CB_IsHighlightOn_Checked(sender As Object, e As RoutedEventArgs) Handles CB_IsHighlightOn.Checked
        GP.drawobj()
    End Sub

    Private Sub CB_IsHighlightOn_Unchecked(sender As Object, e As RoutedEventArgs) Handles CB_IsHighlightOn.Unchecked
        GP.drawobj()

    End Sub


    ''' <summary>
    ''' An opacity below 0.5 switches to 1, and anything else switches to 0.3. Example: 0.3 becomes
    ''' 1, and 1 becomes 0.3.
    ''' </summary>
    Private Sub BT_Del選択_Click(sender As Object, e As RoutedEventArgs) Handles BT_Del選択.Click
        If BT_Del選択.Opacity < 0.5 Then
            BT_Del選択.Opacity = 1
        Else
            BT_Del選択.Opacity = 0.3
        End If
    End Sub

    ''' <summary>
    ''' Moves every selected line into the delete-selection.
    ''' </summary>
    Private Sub BT_SelToDel_Click(sender As Object, e As RoutedEventArgs) Handles BT_SelToDel.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsSelected)

        ' FindAll returns an empty list rather than Nothing. So here and in the handlers below, an
        ' undo entry is recorded and a redraw happens even when no line matches.
        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsSelected = False
                c.IsDELSelect = True
            Next
            GP.drawobj()
        End If

    End Sub

    Private Sub BT_DelToSel_Click(sender As Object, e As RoutedEventArgs) Handles BT_DelToSel.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsDELSelect)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsDELSelect = False
                c.IsSelected = True
            Next
            GP.drawobj()
        End If

    End Sub


    Private Sub BT_t3_Click(sender As Object, e As RoutedEventArgs) Handles BT_t3.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsSelected)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsSelected = False
            Next
            GP.drawobj()
        End If

    End Sub

    Private Sub BT_t4_Click(sender As Object, e As RoutedEventArgs) Handles BT_t4.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsDELSelect)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsDELSelect = False

            Next
            GP.drawobj()
        End If

    End Sub

    ''' <summary>
    ''' Moves selected lines into the block-selection, then clears the stored block points and
    ''' recomputes the block centroid.
    ''' </summary>
    Private Sub BT_SelToBlk_Click(sender As Object, e As RoutedEventArgs) Handles BT_SelToBlk.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsSelected)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO

            For Each c In selected_tempDEL
                ' Locked lines still lose their selection but are not block-selected, so they end
                ' up in neither set.
                c.IsSelected = False
                'ロックされている意外
                If c.IsLocked = False Then
                    c.IsBLKSelect = True
                End If

            Next
            'ブロック選択された頂点の初期化


            GP.ブロック選択された点.Clear()
            GP.ブロック重心求積()
            GP.drawobj()
        End If

    End Sub

    ''' <summary>
    ''' Moves block-selected lines back to plain selection without any lock check, then resets the
    ''' block points and centroid.
    ''' </summary>
    Private Sub BT_BlkToSel_Click(sender As Object, e As RoutedEventArgs) Handles BT_BlkToSel.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsBLKSelect)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsBLKSelect = False
                c.IsSelected = True

            Next


            'ブロック選択された頂点の初期化
            GP.ブロック選択された点.Clear()

            GP.ブロック重心求積()
            GP.drawobj()


        End If
    End Sub

    ''' <summary>
    ''' Clears every block flag and recomputes the centroid. Unlike the other handlers it passes {2,
    ''' 4} to the undo entry, and it leaves ブロック選択された点 as it was.
    ''' </summary>
    Private Sub BT_ブロック全解除_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック全解除.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsBLKSelect)

        If selected_tempDEL IsNot Nothing Then

            'UNDO REDO
            undoRedoClass.addNew({2, 4})
            'UNDO REDO

            For Each c In selected_tempDEL
                c.IsBLKSelect = False

            Next

            GP.ブロック重心求積()
            GP.drawobj()

        End If
    End Sub

    ''' <summary>
    ''' Block-selects every unlocked line and leaves their other flags unchanged. The undo entry is
    ''' always recorded.
    ''' </summary>
    Private Sub BT_ブロック全選択_Click(sender As Object, e As RoutedEventArgs) Handles BT_ブロック全選択.Click
        undoRedoClass.addNew({2})
        For Each c In 線2D_arr
            'ロックされている意外
            If c.IsLocked = False Then c.IsBLKSelect = True
        Next
        GP.ブロック重心求積()
        GP.drawobj()
    End Sub

    ''' <summary>
    ''' Lines leave the delete-selection whether or not they are locked, but only unlocked ones
    ''' become block-selected.
    ''' </summary>
    Private Sub BT_DelToBlk_Click(sender As Object, e As RoutedEventArgs) Handles BT_DelToBlk.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsDELSelect)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsDELSelect = False
                'ロックされている意外
                If c.IsLocked = False Then c.IsBLKSelect = True
            Next
            GP.ブロック重心求積()
            GP.drawobj()
        End If
    End Sub

    ''' <summary>
    ''' Moves block-selected lines into the delete-selection without any lock check, then recomputes
    ''' the centroid.
    ''' </summary>
    Private Sub BT_BlkToDel_Click(sender As Object, e As RoutedEventArgs) Handles BT_BlkToDel.Click
        Dim selected_tempDEL As List(Of 線2D_class) = 線2D_arr.FindAll(Function(c As 線2D_class) c.IsBLKSelect)

        If selected_tempDEL IsNot Nothing Then
            'UNDO REDO
            undoRedoClass.addNew({2})
            'UNDO REDO
            For Each c In selected_tempDEL
                c.IsBLKSelect = False
                c.IsDELSelect = True
            Next
            GP.ブロック重心求積()
            GP.drawobj()
        End If
    End Sub

End Class
