' Builds one square tile for a texture picker: a WPF Grid that shows a registered texture's
' number, a transparency checkbox, an opacity slider with its value and the texture image, and,
' when the texture has a cover entry, the cover image drawn over it at reduced size. The
' constructor reads the base and cover records, tuples of (number, image name, transparency flag,
' opacity), from the shared GP lists. Whether the id is in GP.登録テクスチャー_カバー非表示要素 decides which
' record feeds the checkbox and slider, whether the cover is shown and where each context menu
' goes. Moving the slider writes the new opacity back into the record being edited and passes it
' to setupTexture. A left click stores the id in the owning toolbox and closes it, and the cover
' menu items edit the hidden set and ask the toolbox to redisplay.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Public Class grid_user1
    Inherits Grid
    Implements IComparable

    ''' <summary>
    ''' Sort key and lookup key into the GP texture lists; the constructor sets it to the texture
    ''' number once that number passes the range check.
    ''' </summary>
    Public Property id As Integer = 1
    ''' <summary>
    ''' Orders tiles by id, so sorting a list of tiles sorts them by texture number. obj.id is
    ''' resolved late-bound, so the argument must expose an id member that compares with an Integer.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If Me.id > obj.id Then
            Return 1
        ElseIf Me.id < obj.id Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Every child shares the grid's single cell and is placed only by its alignment and margins.
    ''' </summary>
    Public Property cb1 As CheckBox = New CheckBox
    Public Property tx_透明度 As TextBox = New TextBox
    Public Property tx_id As TextBox = New TextBox
    Public Property image_背景 As Image = New Image
    Public Property image_cover As Image = New Image

    Public Property LB1 As Label = New Label
    Public Property LB2 As Label = New Label
    Public Property sl1 As Slider = New Slider
    ''' <summary>
    ''' Vertical offset of the image area below the header controls; the image height is the tile
    ''' height minus this, so a 120-high tile gets a 60-high image.
    ''' </summary>
    Public Property 上マージン As Integer = 60

    ' Frees the GDI bitmap handle that GetHbitmap returns.
    <Runtime.InteropServices.DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Compared with id when the mouse leaves, to choose which background to restore; the default 0
    ''' never equals an id that passed the constructor's range check.
    ''' </summary>
    Public Property 選択番号 As Integer
    ''' <summary>
    ''' These two brushes are the resting backgrounds; hovering swaps in other colours and
    ''' MouseLeave puts one of these back.
    ''' </summary>
    Private Property 背景元の色_選択 = New SolidColorBrush(Color.FromRgb(136, 153, 153))
    Private Property 背景元の色_非選択 = New SolidColorBrush(Color.FromRgb(65, 75, 75))
    Public Property IsMouseEnter As Boolean = False
    ''' <summary>
    ''' Owning toolbox that receives the selected number and the delete and change-image requests.
    ''' </summary>
    Private Property テクスチャー選択window As テクスチャー選択ToolBox
    ''' <summary>
    ''' Three menus, one for each cover state: no cover, a visible cover, and a hidden cover.
    ''' </summary>
    Private Property menuListBox As New ContextMenu
    Private Property menuListBox_covered As New ContextMenu
    Private Property menuListBox_coverFu As New ContextMenu

    ''' <summary>
    ''' Shrinks a bound size to 70 percent; only the one-way Convert direction is used, by the
    ''' cover's width and height bindings.
    ''' </summary>
    Private Class MyConverter1
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Return value * 0.7
        End Function
        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function
    End Class

    Private Property MyConverter1_inst = New MyConverter1
    Private Property DropShadowEffect1 As New System.Windows.Media.Effects.DropShadowEffect

    ''' <summary>
    ''' A texture number outside 1 to OpenGL_最大テクスチャー数 - 1 makes the constructor return before
    ''' anything is set up, which leaves an empty tile with the default id.
    ''' </summary>
    Sub New(ByRef w0 As テクスチャー選択ToolBox, テクスチャー番号 As Integer, IsHighlight As Boolean, ByRef content1 As String)
        テクスチャー選択window = w0
        If テクスチャー番号 < 1 OrElse テクスチャー番号 >= GP.OpenGL_最大テクスチャー数 Then
            Return
        End If
        Me.id = テクスチャー番号
        ' 画像データの取得（処理速度向上の為、テクスチャーのデータベースを保持している）
        Dim d1 = GP.登録テクスチャー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = テクスチャー番号)
        Dim d2 = GP.登録テクスチャー_カバー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = テクスチャー番号)

        ' コントロールの右メニュー生成
        Dim a = New MenuItem
        Dim b = New MenuItem
        Dim b2 = New MenuItem
        a.Header = "削除"
        b.Header = "画像変更"
        b2.Header = "キャンセル"
        menuListBox.Items.Add(a)
        menuListBox.Items.Add(b)
        menuListBox.Items.Add(b2)
        AddHandler a.Click, AddressOf Me.右メニュー_画像削除
        AddHandler b.Click, AddressOf Me.右メニュー_画像変更


        Dim a0 = New MenuItem
        Dim b0 = New MenuItem
        a0.Header = "カバー解除"
        b0.Header = "キャンセル"
        menuListBox_covered.Items.Add(a0)
        menuListBox_covered.Items.Add(b0)
        AddHandler a0.Click, AddressOf Me.右メニュー_カバー解除


        Dim A0x = New MenuItem
        Dim B0x = New MenuItem
        Dim C0x = New MenuItem
        A0x.Header = "カバー復旧"
        B0x.Header = "画像変更"
        C0x.Header = "キャンセル"
        menuListBox_coverFu.Items.Add(A0x)
        menuListBox_coverFu.Items.Add(B0x)
        menuListBox_coverFu.Items.Add(C0x)
        AddHandler A0x.Click, AddressOf Me.右メニュー_カバー復旧
        AddHandler B0x.Click, AddressOf Me.右メニュー_画像変更

        ' 影の設定
        With DropShadowEffect1
            ' A Direction of -45 with depth 8 puts the shadow below and to the right of the cover,
            ' which sets it apart from the background image.
            .BlurRadius = 4
            .RenderingBias = Media.Effects.RenderingBias.Performance
            .ShadowDepth = 8
            .Color = Colors.Black
            .Opacity = 1
            .Direction = -45
        End With

        ' パネルの基本設定
        Me.Margin = New Thickness(10, 5, 0, 0)
        ' The highlight flag picks the starting background; after a hover, MouseLeave decides it
        ' from 選択番号 instead.
        If IsHighlight Then
            Me.Background = 背景元の色_選択
        Else
            Me.Background = 背景元の色_非選択
        End If
        ' The tile is square and takes its side from the toolbox's preview-size slider, so every
        ' tile built with the same slider value has the same size.
        Me.Width = w0.sl_pvSize.Value
        Me.Height = Me.Width
        Me.HorizontalAlignment = HorizontalAlignment.Left


        ' 透過チェックのパネル（左上）
        If Not d2 Is Nothing Then
            ' The visible cover's record drives the checkbox; when the cover is hidden or absent,
            ' the base record does. The slider below follows the same rule, so both controls
            ' always edit the same record.
            If GP.登録テクスチャー_カバー非表示要素.Contains(id) Then
                cb1.IsChecked = d1.Item3
            Else
                cb1.IsChecked = d2.Item3
            End If
        Else
            cb1.IsChecked = d1.Item3
        End If
        cb1.Width = 60
        cb1.Height = 20
        cb1.Content = "透過"
        cb1.Foreground = Brushes.White
        cb1.Margin = New Thickness(35, 5, 0, 0)
        cb1.HorizontalAlignment = HorizontalAlignment.Left
        cb1.VerticalAlignment = VerticalAlignment.Top
        cb1.ToolTip = "黒(RGB=0,0,0)のピクセルを透過色として扱います。"
        cb1.IsTabStop = True
        cb1.TabIndex = 20
        '-------------------


        ' ------------------------
        ' 不透明度のスライダー（bottom）

        If Not d2 Is Nothing Then
            If GP.登録テクスチャー_カバー非表示要素.Contains(id) Then
                sl1.Value = d1.Item4
            Else
                sl1.Value = d2.Item4
            End If
        Else
            sl1.Value = d1.Item4
        End If
        sl1.HorizontalAlignment = HorizontalAlignment.Center
        ' Slider width is the tile width minus 8, e.g. 112 for a 120 tile; its 0 to 1 range
        ' matches the opacity stored in the tuples.
        sl1.Width = Me.Width - 8
        sl1.Height = 25
        sl1.Margin = New Thickness(0, 32, 0, 0)
        sl1.Maximum = 1
        sl1.Minimum = 0
        sl1.SmallChange = 0.01
        sl1.LargeChange = 0.05
        sl1.TickPlacement = System.Windows.Controls.Primitives.TickPlacement.TopLeft
        sl1.VerticalAlignment = VerticalAlignment.Top
        sl1.TickFrequency = 0.05
        sl1.IsTabStop = True
        sl1.TabIndex = 40


        ' パネル表示用のIDテキストボックス（左上）
        tx_id.IsReadOnly = True    '読み取り専用
        tx_id.Width = 25
        tx_id.Height = 20
        tx_id.Text = テクスチャー番号.ToString()
        tx_id.Margin = New Thickness(5, 3, 0, 0)
        tx_id.BorderThickness = New Thickness(1, 1, 1, 1)
        tx_id.BorderBrush = System.Windows.Media.Brushes.Gray
        tx_id.Background = System.Windows.Media.Brushes.DarkSlateGray
        tx_id.Foreground = System.Windows.Media.Brushes.White
        tx_id.HorizontalAlignment = HorizontalAlignment.Left
        tx_id.VerticalAlignment = VerticalAlignment.Top
        tx_id.HorizontalContentAlignment = HorizontalAlignment.Center
        tx_id.Focusable = False
        tx_id.IsTabStop = False
        tx_id.TabIndex = 10

        '  不透明度表示用のテキストボックス（右上）
        tx_透明度.IsReadOnly = True    '読み取り専用
        tx_透明度.Width = 50
        tx_透明度.Height = 20
        tx_透明度.Margin = New Thickness(100, 3, 0, 0)
        tx_透明度.BorderThickness = New Thickness(1, 1, 1, 1)
        tx_透明度.HorizontalAlignment = HorizontalAlignment.Left
        tx_透明度.VerticalAlignment = VerticalAlignment.Top
        tx_透明度.HorizontalContentAlignment = HorizontalAlignment.Right
        tx_透明度.Focusable = False
        tx_透明度.IsTabStop = False
        tx_透明度.TabIndex = 30
        ' Called directly because the ValueChanged handler is attached only at the end of the
        ' constructor; it also applies the starting opacity to the image.
        Call Me.Update_tx_透明度()

        '画像の表示(背景)
        With image_背景
            .HorizontalAlignment = HorizontalAlignment.Center
            .VerticalAlignment = VerticalAlignment.Top
            ' Example: a 120 tile gives an image area 110 wide and 60 high, starting 60 down.
            .Height = Me.Height - 上マージン
            .Width = Me.Width - 10
            .Margin = New Thickness(0, 上マージン, 0, 5)
            .ContextMenu = menuListBox
            If Not d1 Is Nothing Then
                Dim name1 = If(d1.Item2 Is Nothing, "", d1.Item2) ' Nothingの場合は空文字列を使用
                ' When the cache returns Nothing for the name, the tile shows the built-in
                ' placeholder bitmap and a no-image tooltip instead.
                Dim X1 = GP.getキャッシュ画像(name1)
                If Not X1 Is Nothing Then
                    .Source = X1
                    .ToolTip = name1
                Else
                    ' GetHbitmap creates a GDI handle, which is freed once the WPF BitmapSource
                    ' has been built from it.
                    Dim hBM0 = My.Resources.無画像.GetHbitmap()
                    Dim BM0 = Interop.Imaging.CreateBitmapSourceFromHBitmap(hBM0, IntPtr.Zero, Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
                    DeleteObject(hBM0)
                    .Source = BM0
                    .ToolTip = "画像がありません"
                End If
            Else
                ' Without a base record no Source is set, so the image area stays empty.
                .ToolTip = ""
            End If

        End With

        '画像の表示(前面=カバー)
        If Not d2 Is Nothing Then
            With image_cover
                .HorizontalAlignment = HorizontalAlignment.Center
                .VerticalAlignment = VerticalAlignment.Top
                .Margin = New Thickness(0, 上マージン, 0, 0)
                .Effect = Me.DropShadowEffect1
                ' Width and height are bound to the background image through the 0.7 converter, so
                ' a 110 by 60 background gives a 77 by 42 cover that follows any later resize.
                Dim Binding_w As New System.Windows.Data.Binding With {.Source = Me.image_背景, .Path = New PropertyPath(Control.WidthProperty), .Converter = Me.MyConverter1_inst}
                Me.image_cover.SetBinding(FrameworkElement.WidthProperty, Binding_w)
                Dim Binding_h As New System.Windows.Data.Binding With {.Source = Me.image_背景, .Path = New PropertyPath(Control.HeightProperty), .Converter = Me.MyConverter1_inst}
                Me.image_cover.SetBinding(FrameworkElement.HeightProperty, Binding_h)
                Dim name1 = If(d2.Item2 Is Nothing, "", d2.Item2) ' Nothingの場合は空文字列を使用
                Dim X2 = GP.getキャッシュ画像(name1)
                If Not X2 Is Nothing Then
                    .Source = X2
                    .ToolTip = name1
                Else
                    Dim hBM0 = My.Resources.無画像.GetHbitmap()
                    Dim BM0 = Interop.Imaging.CreateBitmapSourceFromHBitmap(hBM0, IntPtr.Zero, Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
                    DeleteObject(hBM0)
                    .Source = BM0
                    .ToolTip = "画像がありません"
                End If
                ' While the cover is hidden, only the background image gets a menu (restore cover,
                ' change image). While it is shown, only the cover gets one (release cover), so
                ' the base image cannot be deleted or changed through its menu.
                If GP.登録テクスチャー_カバー非表示要素.Contains(id) Then
                    image_背景.ContextMenu = Me.menuListBox_coverFu
                    image_cover.ContextMenu = Nothing

                Else
                    image_背景.ContextMenu = Nothing
                    image_cover.ContextMenu = Me.menuListBox_covered
                End If
            End With

        End If

        ' パネルの下部に貼り付けるラベル
        LB1.Width = 65
        LB1.Height = 16
        LB1.FontSize = 11
        LB1.Content = content1
        LB1.Margin = New Thickness(5, 60, 0, 0)
        LB1.Padding = New Thickness(0, 0, 0, 0)
        LB1.BorderThickness = New Thickness(0, 0, 0, 0)
        LB1.BorderBrush = Nothing
        LB1.Background = Brushes.White
        LB1.Foreground = Brushes.SaddleBrown
        LB1.HorizontalAlignment = HorizontalAlignment.Left
        LB1.VerticalAlignment = VerticalAlignment.Top
        LB1.VerticalContentAlignment = VerticalAlignment.Center
        LB1.HorizontalContentAlignment = HorizontalAlignment.Center
        LB1.Focusable = False
        LB1.IsTabStop = False
        ' The bottom label is only shown on the highlighted tile.
        If IsHighlight Then
            LB1.Visibility = Visibility.Visible
        Else
            LB1.Visibility = Visibility.Hidden
        End If
        ' パネルの下部に貼り付けるラベル（カバー）
        If Not d2 Is Nothing Then
            LB2.Width = LB1.Width
            LB2.Height = LB1.Height
            LB2.FontSize = LB1.FontSize
            LB2.FontWeight = System.Windows.FontWeights.DemiBold
            ' The cover badge text reports whether the cover is currently released or in place.
            If GP.登録テクスチャー_カバー非表示要素.Contains(id) Then
                LB2.Content = "カバー解除中"
            Else
                LB2.Content = "カバー"
            End If
            ' Anchored to the bottom-left corner, so it sits under the cover image rather than in
            ' the header.
            LB2.Margin = New Thickness(5, 0, 0, 0)
            LB2.Padding = New Thickness(0, 0, 0, 0)
            LB2.BorderThickness = New Thickness(1, 1, 1, 1)
            LB2.BorderBrush = Brushes.DarkBlue
            LB2.Background = Brushes.SkyBlue
            LB2.Foreground = Brushes.DarkBlue
            LB2.HorizontalAlignment = HorizontalAlignment.Left
            LB2.VerticalAlignment = VerticalAlignment.Bottom
            LB2.VerticalContentAlignment = VerticalAlignment.Center
            LB2.HorizontalContentAlignment = HorizontalAlignment.Center
            LB2.Focusable = False
            LB2.IsTabStop = False
            LB2.Visibility = Visibility.Visible
            LB2.Opacity = 0.9
        End If

        ' パネルに項目を貼り付ける（上から順に描画される）
        Me.Children.Add(Me.tx_id)
        ' Later children draw over earlier ones in the shared cell, which is why the image area
        ' starts below the header controls.
        Me.Children.Add(Me.cb1)
        Me.Children.Add(Me.tx_透明度)
        Me.Children.Add(Me.sl1)
        Me.Children.Add(Me.image_背景)
        If Not d2 Is Nothing Then
            ' Added after the background so it draws on top; when the cover is hidden it is
            ' collapsed rather than left out, so its badge still appears.
            Me.Children.Add(Me.image_cover)
            Me.Children.Add(Me.LB2)
            If GP.登録テクスチャー_カバー非表示要素.Contains(id) Then
                image_cover.Visibility = Visibility.Collapsed
            End If
        End If
        ' Added last so the highlight label draws above both images.
        Me.Children.Add(Me.LB1)
        '------------------

        ' ユーザーイベントの登録
        AddHandler image_背景.MouseEnter, AddressOf Me.image1_MouseEnter  'マウスを乗せた
        AddHandler image_背景.MouseLeave, AddressOf Me.image1_MouseLeave  'マウスを外した
        ' Attached only after the slider value has been set from the record, so building the tile
        ' does not write data back.
        AddHandler sl1.ValueChanged, AddressOf Me.sl1_ValueChanged        '不透明度を変えた
        AddHandler Me.MouseLeftButtonUp, AddressOf Me.grid_MouseLeftButtonUp 'クリックした


    End Sub
    ''' <summary>
    ''' The tile itself is not rebuilt here; its menus and cover visibility change only when the
    ''' toolbox redisplays the tiles.
    ''' </summary>
    Private Sub 右メニュー_カバー解除(sender As Object, e As System.Windows.RoutedEventArgs)
        GP.登録テクスチャー_カバー非表示要素.Add(id)
        GP.テクスチャー選択TB.disp_選択中画像()
    End Sub
    Private Sub 右メニュー_カバー復旧(sender As Object, e As System.Windows.RoutedEventArgs)
        GP.登録テクスチャー_カバー非表示要素.Remove(id)
        GP.テクスチャー選択TB.disp_選択中画像()
    End Sub
    ''' <summary>
    ''' Deleting and changing the image are left to the toolbox, identified only by this tile's id.
    ''' </summary>
    Private Sub 右メニュー_画像削除(sender As Object, e As System.Windows.RoutedEventArgs)
        テクスチャー選択window.画像削除(id)
    End Sub
    Private Sub 右メニュー_画像変更(sender As Object, e As System.Windows.RoutedEventArgs)
        テクスチャー選択window.画像変更(id)
    End Sub
    ''' <summary>
    ''' Bound to the whole grid, so releasing the left button anywhere on the tile selects this
    ''' texture and ends the picker.
    ''' </summary>
    Private Sub grid_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        テクスチャー選択window.選択された番号 = Me.id
        テクスチャー選択window.Close()
    End Sub
    ''' <summary>
    ''' Keeps the image opacity, the stored record, the renderer and, when relevant, the
    ''' background-image toolbox in step with the slider.
    ''' </summary>
    Private Sub sl1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ' Skips changes made before the slider has been laid out, while ActualWidth is still 0.
        If Me.sl1.ActualWidth < 1 Then Return
        Dim A1 As Single = sl1.Value
        Me.Update_tx_透明度()
        アプリ保存情報.Isデーター改変 = True

        ' 選択画像の透明度を変えると背景画像の透明度も変わるようにする（凝り過ぎか？）
        If Not GP.背景画像TB Is Nothing AndAlso GP.背景テクスチャー番号 = Me.id Then
            ' Only runs when this texture is the one in use as the background image, so both
            ' opacity controls show the same value.
            GP.背景画像TB.sli_不透明度value = A1
        End If

        Dim dd0 = GP.登録テクスチャー_カバー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = Me.id)

        ' カバーが非表示の場合、データ更新をスルーする
        If Not dd0 Is Nothing AndAlso GP.登録テクスチャー_カバー非表示要素.Contains(Me.id) Then
            ' A hidden cover is treated as absent, so the edit goes to the base record instead.
            dd0 = Nothing
        End If


        Dim dd = GP.登録テクスチャー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = Me.id)
        ' A cover with no base record is not edited. When neither record exists, neither branch
        ' below runs, but the data-changed flag has already been set.
        If dd Is Nothing AndAlso Not dd0 Is Nothing Then Return

        ' テクスチャの透明度変更
        If Not dd Is Nothing AndAlso dd0 Is Nothing Then

            ' 変数データの更新
            GP.登録テクスチャー.Remove(dd)
            ' Tuples cannot be modified, so the old entry is removed and a new one appended, which
            ' moves it to the end of the list.
            GP.登録テクスチャー.Add(Tuple.Create(dd.Item1, dd.Item2, dd.Item3, A1))

            ' OpenGLの再設定
            テクスチャー貼り付けClass.setupTexture(dd.Item1, dd.Item2, dd.Item3, A1)
        ElseIf Not dd Is Nothing AndAlso Not dd0 Is Nothing Then  ' カバーテクスチャの透明度変更
            ' 変数データの更新
            GP.登録テクスチャー_カバー.Remove(dd0)
            ' Same replacement for the cover tuple; the base record is left untouched.
            GP.登録テクスチャー_カバー.Add(Tuple.Create(dd0.Item1, dd0.Item2, dd0.Item3, A1))

            ' OpenGLの再設定
            テクスチャー貼り付けClass.setupTexture(dd0.Item1, dd0.Item2, dd0.Item3, A1)
        End If

    End Sub

    ''' <summary>
    ''' Shows the slider value to two decimals (0.456 becomes "0.46") and applies it to whichever
    ''' image the slider is editing.
    ''' </summary>
    Private Sub Update_tx_透明度()
        Dim A1 As Single = sl1.Value
        tx_透明度.Text = String.Format("{0:F2}", A1)
        Dim dd0 = GP.登録テクスチャー_カバー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = Me.id)

        If Not dd0 Is Nothing AndAlso GP.登録テクスチャー_カバー非表示要素.Contains(Me.id) Then
            dd0 = Nothing
        End If
        Dim dd = GP.登録テクスチャー.Find(Function(c As Tuple(Of Integer, String, Boolean, Single)) c.Item1 = Me.id)

        ' Same record choice as in sl1_ValueChanged: the visible cover if there is one, otherwise
        ' the base image.
        If dd Is Nothing AndAlso Not dd0 Is Nothing Then Return

        If Not dd Is Nothing AndAlso dd0 Is Nothing Then
            image_背景.Opacity = A1  ' ボーダーのオパシティを変えた場合、内容物のオパシティは変わらない、なぜ？
        End If
        If Not dd Is Nothing AndAlso Not dd0 Is Nothing Then
            image_cover.Opacity = A1  ' ボーダーのオパシティを変えた場合、内容物のオパシティは変わらない、なぜ？
        End If
    End Sub
    ''' <summary>
    ''' The hover colour depends on whether the checkbox is enabled: slate grey when it is, dark red
    ''' when it is not.
    ''' </summary>
    Private Sub image1_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If cb1.IsEnabled Then
            Me.Background = New SolidColorBrush(Color.FromRgb(119, 136, 153))
        Else
            Me.Background = New SolidColorBrush(Color.FromRgb(84, 48, 48))
        End If
        Me.IsMouseEnter = True
    End Sub
    ''' <summary>
    ''' Restores the selected colour only when id equals 選択番号, not from the highlight flag passed to
    ''' the constructor.
    ''' </summary>
    Private Sub image1_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If Me.id = 選択番号 Then
            Me.Background = Me.背景元の色_選択
        Else
            Me.Background = 背景元の色_非選択
        End If
        Me.IsMouseEnter = False
    End Sub

End Class
