' Shows a temporary popup menu over the main grid, with each entry drawn in a PictureBox inside a
' WindowsFormsHost and the entries stacked downward from a clamped pointer position. init draws a
' highlighted bitmap and a plain bitmap for each entry. Their list positions match the numeric
' suffix of each host's name, and the hover handlers swap between them by parsing that suffix. A
' click, or 番号による実行, first tears the menu down through delete, then runs the entry's delegate,
' then clears the hovered-object state and redraws.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Integration
Public Class ListBox_Custom

#Enable Warning BC42105 ' 関数が値をすべての制御パスで返すわけではない ため、 関数の結果値は使用できない可能性があります
    Public Shared Property MenuArr
    Private Shared Property Const_height As Integer = 18
    Private Shared Property ListBoxItem識別名 As String = "ListBoxPicture"
    Public Shared Property Pic_Selected = New List(Of Bitmap)
    Private Shared Property Pic_Unselected = New List(Of Bitmap)
    Public Delegate Sub MyDelegate()
    ''' <summary>
    ''' A menu counts as open while the selected-bitmap list is non-empty, because init fills it and
    ''' delete clears it.
    ''' </summary>
    Public Shared Function IsAvailable() As Boolean
        If Pic_Selected.count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Sub init(ByRef b1() As Tuple(Of String, MyDelegate), マウスポインター As Drawing.Point, width As Integer)
        ' With fewer than two entries nothing is built, and any menu already shown stays as it is.
        If b1.Length < 2 Then Exit Sub
        If width < 60 Then width = 100
        MenuArr = b1
        ' Removing the previous menu first also empties both bitmap lists, so the bitmaps added
        ' below start at index 0 and line up with the name suffixes.
        If GetWindowsFormsHostCollection.Count > 0 Then delete()
        Dim y As Integer
        Dim x As Integer
        Dim wfh As WindowsFormsHost
        Dim itemOffsetY = 0
        For i = 0 To MenuArr.Length - 1
            wfh = New WindowsFormsHost
            wfh.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            wfh.VerticalAlignment = System.Windows.VerticalAlignment.Top
            wfh.Width = width
            wfh.Height = Const_height
            wfh.Visibility = Windows.Visibility.Hidden
            ' The suffix i is what GetFormsHostNum parses back to index MenuArr and the bitmap
            ' lists.
            wfh.Name = ListBoxItem識別名 & i.ToString
            GP.MainW_grid1.Children.Add(wfh)

            Dim pc As New PictureBox
            Dim bm As Bitmap = New Bitmap(CInt(wfh.Width), CInt(wfh.Height))
            Dim bm2 As Bitmap = New Bitmap(CInt(wfh.Width), CInt(wfh.Height))
            Pic_Selected.add(bm)
            Pic_Unselected.add(bm2)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.FillRectangle(Brushes.Aquamarine, 0, 0, CSng(wfh.Width), CSng(wfh.Height))
            Dim g2 As Graphics = Graphics.FromImage(bm2)
            g2.FillRectangle(Brushes.Gray, 0, 0, CSng(wfh.Width), CSng(wfh.Height))
            g2.FillRectangle(Brushes.White, 1, 1, CSng(wfh.Width - 2), CSng(wfh.Height - 2))
            Dim f = New Font("メイリオ", 10)
            Dim br = New SolidBrush(Color.Black)
            g.DrawString(MenuArr(i).Item1, f, br, 10, 0, New StringFormat)
            g2.DrawString(MenuArr(i).Item1, f, br, 10, 0, New StringFormat)
            g.Dispose() : g2.Dispose() : f.Dispose() : br.Dispose()
            pc.Image = bm2
            pc.Width = wfh.Width
            pc.Height = wfh.Height
            pc.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
            pc.Visible = True
            AddHandler pc.MouseEnter, AddressOf ListBox_Custom_MouseEnter
            AddHandler pc.MouseLeave, AddressOf ListBox_Custom_MouseLeave
            AddHandler pc.Click, AddressOf ListBox_Custom_Click
            wfh.Child = pc
            wfh.Visibility = Windows.Visibility.Visible


            ' The anchor is clamped against Mat4_Viewport elements 2 and 3, so a pointer Y of 5
            ' becomes 20. Each entry sits Const_height + 1 = 19 pixels below the previous one, so
            ' entry 2 is 38 pixels below the anchor.
            Dim th As System.Windows.Thickness = wfh.Margin
            x = マウスポインター.X
            If x > Mat4_Viewport(2) Then x = Mat4_Viewport(2) - 30
            If x < 10 Then x = 30
            y = マウスポインター.Y
            If y > Mat4_Viewport(3) Then y = Mat4_Viewport(3) - 20

            If y < 10 Then y = 20
            th.Left = MainW_glHost.Margin.Left + x
            th.Top = MainW_glHost.Margin.Top + y + itemOffsetY
            itemOffsetY += Const_height + 1

            wfh.Margin = th
        Next
        wfh = Nothing
    End Sub


    Public Shared Function GetWindowsFormsHostCollection() As List(Of WindowsFormsHost)
        Dim wfhc As New List(Of WindowsFormsHost)
        Dim [cobj] As Object
        Dim wfh As WindowsFormsHost
        Dim i As Integer
        ' Scans the grid children from last to first, so hosts come back in reverse child order,
        ' matched by name prefix only.
        For i = MainW_grid1.Children.Count - 1 To 0 Step -1
            [cobj] = MainW_grid1.Children.Item(i)
            If DirectCast([cobj].Name, String).StartsWith(ListBoxItem識別名) Then
                wfh = [cobj]
                wfhc.Add(wfh)
            End If
        Next
        Return wfhc
    End Function

    Public Shared Sub delete()

        ' Each host's PictureBox is detached before the hosts themselves are removed from the
        ' grid.
        For Each wfh In GetWindowsFormsHostCollection()
            If TypeOf wfh.Child Is PictureBox Then
                wfh.Child = Nothing
            End If
        Next
        Dim [cobj] As Object
        For i = MainW_grid1.Children.Count - 1 To 0 Step -1
            [cobj] = MainW_grid1.Children.Item(i)
            If DirectCast([cobj].Name, String).StartsWith(ListBoxItem識別名) Then
                MainW_grid1.Children.RemoveAt(i)
            End If
        Next
        Pic_Selected.clear
        Pic_Unselected.clear

        ' With the menu gone, focus returns to the GL host and the scene is redrawn.
        MainW_glHost.Focus()
        drawobj()
        MainW_BT_Del選択.Opacity = 1
        MainWindow.InvalidateVisual()


        MainWindow.ResizeMode = Windows.ResizeMode.CanResize
    End Sub
    Private Shared Sub ListBox_Custom_Click(sender As Object, e As EventArgs)
        Dim _PictureBox As PictureBox = sender
        ' The index must be read before delete, because delete removes the hosts that the lookup
        ' searches; MenuArr itself survives delete.
        Dim key As Integer = GetFormsHostNum(_PictureBox)
        delete()
        Dim _MyDelegate As MyDelegate = MenuArr(key).Item2
        If _MyDelegate Is Nothing Then Exit Sub
        _MyDelegate.Invoke()
        '処理で対象が消えたり番号が変わるので、乗っているObjを捨てて描き直す
        マウスが乗ったObj.init()
        drawobj()
    End Sub
    ''' <summary>
    ''' Runs entry 押された要素番号 the same way a click on it would, but takes the index directly instead
    ''' of from a host name.
    ''' </summary>
    Public Shared Sub 番号による実行(押された要素番号 As Integer)
        delete()
        Dim _MyDelegate As MyDelegate = MenuArr(押された要素番号).Item2
        If _MyDelegate Is Nothing Then Exit Sub
        _MyDelegate.Invoke()
        '処理で対象が消えたり番号が変わるので、乗っているObjを捨てて描き直す
        マウスが乗ったObj.init()
        drawobj()

    End Sub
    ''' <summary>
    ''' Finds the host holding this picture box and parses its name after the prefix, so
    ''' ListBoxPicture3 yields 3; otherwise it returns -1.
    ''' </summary>
    Private Shared Function GetFormsHostNum(ByRef pic As PictureBox) As Integer
        For Each wfh In GetWindowsFormsHostCollection()
            If wfh.Child Is pic Then
                Dim s = wfh.Name.Replace(ListBoxItem識別名, "")
                Dim key As Integer
                If Integer.TryParse(s, key) Then
                Else
                    Return -1
                End If
                Return key
            End If
        Next
        Return -1
    End Function
    Private Shared Sub ListBox_Custom_MouseEnter(sender As Object, e As EventArgs)
        Dim _PictureBox As PictureBox = sender
        Dim key As Integer = GetFormsHostNum(_PictureBox)
        ' Skips events whose index is -1 or past the bitmap list, such as those arriving after
        ' delete has emptied it.
        If key < 0 OrElse key > Pic_Selected.count - 1 Then Exit Sub
        _PictureBox.Image = Pic_Selected(key)
        _PictureBox.Refresh()
    End Sub
    Private Shared Sub ListBox_Custom_MouseLeave(sender As Object, e As EventArgs)
        Dim _PictureBox As PictureBox = sender
        Dim key As Integer = GetFormsHostNum(_PictureBox)
        If key < 0 OrElse key > Pic_Selected.count - 1 Then Exit Sub
        _PictureBox.Image = Pic_Unselected(key)
        _PictureBox.Refresh()
    End Sub


End Class
