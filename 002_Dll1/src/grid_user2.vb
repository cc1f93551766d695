' Builds one selectable preview tile for a model file, as a WPF Grid. The tile shows the picture
' file, three caption labels and a version tag taken from the model file's extension. It reports
' hover and click back to the char選択ToolBox that created it, through that window's フォーカスされた番号 and
' 選択された番号. The constructor wires the mouse handlers, so hovering sets the focused number to this
' tile's index and a left-button release copies it into the selected number. CompareTo lets a list
' of tiles be sorted by picture file name.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Runtime.CompilerServices


Public Class grid_user2
    Inherits Grid
    Implements IComparable
    Public Property im1 As Image = New Image()
    Public Property im白黒 As Image = New Image()
    Public Property lb1 As Label = New Label()
    Public Property lb2 As Label = New Label()
    Public Property lb3 As Label = New Label()
    ''' <summary>
    ''' The tile's position in the owner's list; MouseEnter writes it into the owner's focused
    ''' number, so it must match that list's order.
    ''' </summary>
    Public Property index As Integer '選択位置保持用index
    ''' <summary>
    ''' 1 for .xml, 2 for .psk2 and 0 for anything else. It picks the lb3 colour both in the
    ''' constructor and when the mouse leaves.
    ''' </summary>
    Private Property i_Version As Integer
    Public Property 画像ファイル名 As String
    Public Property モデルファイル名 As String
    '----------------------------------------------------------------------
    'インスタンスの場所を保持-DbやImgの位置関係と一致するよう、20200319作成
    Private Property char選択window As char選択ToolBox
    '----------------------------------------------------------------------
    Public Property 上マージン As Integer = 68

    Public Sub New(ByVal w0 As char選択ToolBox, ByVal _index As Integer, ByRef cont1 As String, ByRef cont2 As String, ByRef _Filename_pict As String, ByRef _Filename_xml As String, ByRef _Filename_xml_Full As String, ByRef maker As String)
        MyBase.New
        Dim caption As String = ""
        Input.KeyboardNavigation.SetTabNavigation(Me, Input.KeyboardNavigationMode.Cycle)

        Me.char選択window = w0
        Me.index = _index '選択位置保持用indexをセット
        Me.ToolTip = _Filename_xml '簡単な中身はTooltipに入れておくと楽
        Me.モデルファイル名 = _Filename_xml_Full '重要なファイル名は後で又
        Me.画像ファイル名 = _Filename_pict
        Dim ImgAsp比 As Single

        ' Lower-casing makes ".XML" count as version 1. A name with no extension yields an empty
        ' extension and falls to version 0 with no caption.
        Select Case IO.Path.GetExtension(Me.モデルファイル名).ToLower
            Case ".xml" ' Dra_Version 1
                caption = "File Ver.1"
                Me.i_Version = 1
            Case ".psk2" ' Dra_Version 2
                caption = "File Ver.2"
                Me.i_Version = 2
            Case Else ' Dra_Version NOTHING
                caption = ""
                Me.i_Version = 0
        End Select

        '各種描画色等の設定　プラグイン2件だけ仮.

        Me.Margin = New Thickness(10, 5, 0, 0)
        Me.Background = Brushes.DarkSlateGray
        ' Width follows the owner's preview-size slider, and the height is worked out from it
        ' further down.
        Me.Width = char選択window.sl_pvSize.Value
        'サイズの変更は、Widthだけを変えるようにし、Heightは絵に合わせる
        Me.HorizontalAlignment = HorizontalAlignment.Left
        Me.VerticalAlignment = VerticalAlignment.Top
        Me.Focusable = True 'fcsはテキストボックス以外でも行う

        im1.Opacity = 1
        im1.HorizontalAlignment = HorizontalAlignment.Center
        im1.VerticalAlignment = VerticalAlignment.Top
        im1.Height = Me.Height - 上マージン        'Float用から上下5、左右5を引いて設定
        im1.Width = Me.Width - 10
        im1.Margin = New Thickness(0, 上マージン, 0, 5)
        im1.Focusable = False

        ' A missing file and a load that throws both end with the bundled fallback image, so
        ' im1.Source is set on every path before the height code reads it.
        If IO.File.Exists(Me.画像ファイル名) = False Then '無い場合は無画像.png
            im1.Source = New BitmapImage(New Uri("/Resources/無画像.png", UriKind.Relative))
        Else
            Try
                '前回と同じ書き方.　制作した人.jpg をインスタンス作成時に読み込む
                im1.Source = New BitmapImage(New Uri(Me.画像ファイル名, UriKind.Absolute))
            Catch ex As Exception
                '何らの原因で画像の読み込みに失敗するときは
                '無画像をセット.
                im1.Source = New BitmapImage(New Uri("/Resources/無画像.png", UriKind.Relative))
            End Try
        End If

        lb1.Width = im1.Width
        lb1.Content = cont1
        lb1.Height = 20
        lb1.Margin = New Thickness(0, 5, 0, 0)
        lb1.Padding = New Thickness(5, 0, 0, 0)
        lb1.HorizontalAlignment = HorizontalAlignment.Stretch
        lb1.VerticalAlignment = VerticalAlignment.Top
        lb1.HorizontalContentAlignment = HorizontalAlignment.Left
        lb1.VerticalContentAlignment = VerticalAlignment.Center
        lb1.BorderThickness = New Thickness(0)
        lb1.Background = Brushes.Transparent
        lb1.Foreground = Brushes.White
        lb1.FontWeight = FontWeights.Normal
        lb1.FontSize = 16
        lb1.Focusable = False
        lb1.ToolTip = String.Format("このモデルは{0}によって制作されました。", maker)

        ' lb2 is indented by 20 px of padding and framed in dark red, which sets it apart from lb1
        ' above it.
        lb2.Width = im1.Width
        lb2.Content = cont2
        lb2.Height = 18
        lb2.Margin = New Thickness(0, 28, 0, 0)
        lb2.Padding = New Thickness(20, 0, 0, 0)
        lb2.HorizontalAlignment = HorizontalAlignment.Stretch
        lb2.VerticalAlignment = VerticalAlignment.Top
        lb2.HorizontalContentAlignment = HorizontalAlignment.Left
        lb2.VerticalContentAlignment = VerticalAlignment.Center
        lb2.BorderThickness = New Thickness(1)
        lb2.BorderBrush = Brushes.DarkRed
        lb2.Background = Brushes.WhiteSmoke
        lb2.Foreground = Brushes.Black
        lb2.FontWeight = FontWeights.Normal
        lb2.FontSize = 12
        lb2.Focusable = False

        lb3.Width = im1.Width
        lb3.Content = caption
        lb3.Height = 18
        lb3.Margin = New Thickness(0, 46, 0, 0)
        lb3.Padding = New Thickness(5, 0, 0, 0)
        lb3.HorizontalAlignment = HorizontalAlignment.Left
        lb3.VerticalAlignment = VerticalAlignment.Top
        lb3.HorizontalContentAlignment = HorizontalAlignment.Left
        lb3.VerticalContentAlignment = VerticalAlignment.Center
        lb3.BorderThickness = New Thickness(0)
        lb3.BorderBrush = Nothing
        lb3.Background = Nothing
        ' Same version-to-colour mapping that li_MouseLeave restores.
        Select Case Me.i_Version
            Case 1
                lb3.Foreground = Brushes.LightYellow
            Case 2
                lb3.Foreground = Brushes.LightGreen
            Case Else
                lb3.Foreground = Brushes.Gray
        End Select

        lb3.FontWeight = FontWeights.Normal
        lb3.FontSize = 12
        lb3.Focusable = False

        '------------------------------------
        'Heightは画像に合わせる.
        '------------------------------------
        Dim bmp As BitmapSource = im1.Source

        ' A zero pixel height would divide by zero, so the ratio falls back to 1 and the tile is
        ' square.
        If bmp.PixelHeight = 0 Then
            ImgAsp比 = 1 '初期値(たぶんあり得ない)
        Else
            ImgAsp比 = bmp.PixelWidth / bmp.PixelHeight
        End If

        ' A wide strip counts as a three-row icon. Example: a 690×300 picture gives a ratio of
        ' 2.3; with Width 240 the height is 68+5+230/2.3+5 = 178. Other ratios make the tile
        ' square.
        If (ImgAsp比 > 2.1 AndAlso ImgAsp比 < 3.4) Then
            '縦に3段のモデルアイコン
            Me.Height = 上マージン + 5 + (Me.Width - 10) / 2.3 + 5
        Else
            '1段モデルアイコン
            Me.Height = Me.Width
        End If

        ' All four children share the single grid cell and are placed only by their margins. im1
        ' is added last, so it is drawn above the labels where they overlap.
        Me.Children.Add(lb1) 'これで初めて生き返りました。(4/18)
        Me.Children.Add(lb2)
        Me.Children.Add(lb3)
        Me.Children.Add(im1)
        AddHandler Me.MouseEnter, AddressOf li_MouseEnter
        AddHandler Me.MouseLeave, AddressOf li_MouseLeave
        AddHandler Me.MouseLeftButtonUp, AddressOf Me_MouseLeftButtonUp 'ここに追加! 
    End Sub
    ''' <summary>
    ''' Depends on li_MouseEnter having already stored this tile's index as the focused number, so a
    ''' click selects the tile under the mouse.
    ''' </summary>
    Private Sub Me_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        'フォーカスされたモノを明示的に(目に見えて)選択する.
        'その号数を選択番号とすることで形の状態を問い合わせやすくする.
        char選択window.選択された番号 = char選択window.フォーカスされた番号
    End Sub

    ''' <summary>
    ''' obj is late-bound, so any object with a 画像ファイル名 member can be compared. Equal names return
    ''' 0, so their relative order after sorting is not fixed.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        'ピクチャ名で昇順ソート
        If Me.画像ファイル名 < obj.画像ファイル名 Then
            Return -1 'ファイル名の大小関係でソート
        ElseIf Me.画像ファイル名 > obj.画像ファイル名 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Async Sub li_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        '選択したものの情報を出せるようにグローバル参照
        Await Task.Delay(0)
        Me.char選択window.フォーカスされた番号 = index
        Me.lb1.Foreground = Brushes.Red
        Me.lb1.FontWeight = FontWeights.Bold
        Me.lb3.Foreground = Brushes.DarkGray
        Me.im白黒.Opacity = 0

        Me.Background = Brushes.DarkSlateGray
    End Sub

    Private Async Sub li_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        Await Task.Delay(0)
        ' -1 means no tile is hovered. A click handled by the owner after this would read -1.
        Me.char選択window.フォーカスされた番号 = -1
        Me.lb1.Foreground = Brushes.White
        Me.lb1.FontWeight = FontWeights.Normal
        Select Case Me.i_Version
            Case 1
                Me.lb3.Foreground = Brushes.LightYellow
            Case 2
                Me.lb3.Foreground = Brushes.LightGreen
            Case Else
                Me.lb3.Foreground = Brushes.Gray
        End Select

        ' Restores the partly faded state that li_MouseEnter cleared to 0.
        Me.im白黒.Opacity = 0.7

        'フォーカスの解除
        '　表示はしない。
        Me.Background = Brushes.DarkSlateGray

    End Sub

End Class
