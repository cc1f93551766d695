' Shows a panel of grid_user2 tiles whose size follows the slider; callers fill or clear the
' panel, set the slider and read the chosen index. Releasing the left button on the panel closes
' the window once 選択された番号 is zero or more.
Imports System.Windows

Public Class char選択ToolBox

    Property childrenCopy As New List(Of grid_user2)

    Property フォーカスされた番号 As Integer = -1
    ''' <summary>
    ''' A value of -1 means nothing is chosen, and the mouse-up handler leaves the window open while
    ''' this is negative.
    ''' </summary>
    Property 選択された番号 As Integer = -1
    Sub SetVisible()
        Me.Visibility = Visibility.Visible
    End Sub

    Private Sub char選択_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        AddHandler WP外.MouseLeftButtonUp, AddressOf WP外_MouseLeftButtonUp


    End Sub


    Sub WP外_ClearChildren()

        WP外.Children.Clear()

    End Sub


    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)

    End Sub

    Function Getsl_pvSize() As Integer
        Return CInt(sl_pvSize.Value)
    End Function
    Sub WP外_ChildrenAdd(ByRef ui As UIElement)

        WP外.Children.Add(ui)

    End Sub
    Sub WP外Focus()
        WP外.Focus()
    End Sub
    Sub 表示サイズスライダー設定(ByVal v As Integer)

        ' Clamps to the slider range; if Maximum were 300, a request of 400 is stored as 300.
        If v < sl_pvSize.Minimum Then
            v = sl_pvSize.Minimum
        End If
        If v > sl_pvSize.Maximum Then
            v = sl_pvSize.Maximum
        End If
        sl_pvSize.Value = v

    End Sub

    Private Sub WP外_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)

        If 選択された番号 < 0 Then
            Return
        End If

        Me.Close()

    End Sub

    Private Sub sl_pvSize_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sl_pvSize.ValueChanged
        ' Skips resizing until the slider has been laid out and the panel holds tiles.
        If sl_pvSize.ActualHeight < 1 Then
            Return
        End If
        If WP外.Children.Count < 1 Then
            Return
        End If

        Dim v As Double = sl_pvSize.Value


        For Each uie In WP外.Children
            If TryCast(uie, grid_user2) IsNot Nothing Then
                Dim gu As grid_user2 = uie

                gu.im1.Width = v - 10
                gu.im白黒.Width = v - 10
                gu.lb1.Width = gu.im1.Width
                gu.lb2.Width = gu.im1.Width

                gu.Width = v

                Dim bs As Media.Imaging.BitmapSource = gu.im1.Source
                Dim 縦横比 As Single = bs.PixelWidth / bs.PixelHeight

                ' Images about 2.2 times wider than tall get a shorter tile: with Width 240 and
                ' 上マージン 20, the height is 20+5+100+5 = 130. Other images get a square tile.
                If 縦横比 > 2.1 AndAlso 縦横比 < 2.3 Then
                    gu.Height = gu.上マージン + 5 + (gu.Width - 10) / 2.3 + 5
                Else
                    gu.Height = gu.Width

                End If
                ' The images fill the tile below the top margin.
                gu.im1.Height = gu.Height - gu.上マージン
                gu.im白黒.Height = gu.Height - gu.上マージン

            End If


        Next


    End Sub
End Class
