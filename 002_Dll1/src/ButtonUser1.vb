' A WPF image button. The constructor applies the shared "Round1" style, puts a resource image
' inside a StackPanel as the content, attaches the caller's click handler and hooks the hover
' events. After loading, the button finds the first Border in its template. On hover it turns that
' border brown and gives the image a blue drop shadow; when the mouse leaves, the border goes gray
' and the shadow is removed.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports WF = System.Windows.Forms

Public Class ButtonUser1

    Inherits System.Windows.Controls.Button
    Private Property DropShadowEffect_user11 As New Media.Effects.DropShadowEffect
    Public Property img As New Controls.Image
    Public Property BO As Controls.Border = Nothing

    ''' <summary>
    ''' Follows only the first child at each level, depth first, and stops at the first Border it
    ''' meets. If the chain ends without one, BO stays Nothing and setBorderAttr does nothing.
    ''' </summary>
    Private Sub getBorderAddr(ByRef obj1 As DependencyObject)

        If Media.VisualTreeHelper.GetChildrenCount(obj1) > 0 Then
            Dim x1 As Object = Media.VisualTreeHelper.GetChild(obj1, 0)
            If TypeOf x1 Is Controls.Border Then
                BO = DirectCast(x1, Controls.Border)
                Return
            End If
            getBorderAddr(x1)

        End If

    End Sub


    Public Sub New()
    End Sub

    Public Sub New(ByRef ボタンファイル名 As String, ByRef ボタン名 As String, ByRef clickHandler As RoutedEventHandler)

        With DropShadowEffect_user11
            .BlurRadius = 4
            .RenderingBias = Media.Effects.RenderingBias.Performance
            .ShadowDepth = 2
            .Color = Colors.Blue
            .Opacity = 1.0
            .Direction = -45
        End With


        Style = CType(GP.MainWindow.Resources("Round1"), Style)

        HorizontalAlignment = HorizontalAlignment.Left
        VerticalAlignment = VerticalAlignment.Top
        Content = ("")
        Background = Nothing
        ToolTip = ボタン名
        Focusable = False

        Dim SP As New Controls.StackPanel
        SP.Width = Width + 2
        SP.Height = Height + 2
        SP.HorizontalAlignment = HorizontalAlignment.Stretch
        SP.VerticalAlignment = VerticalAlignment.Stretch

        ' The file name is resolved relative to a Resources folder, so "a.png" becomes
        ' "Resources/a.png".
        img.Source = New BitmapImage(New Uri("Resources/" & ボタンファイル名, UriKind.Relative))
        img.Margin = New Thickness(1, -1, 0, 0)
        SP.Children.Add(img)

        Content = (SP)

        AddHandler Click, clickHandler

        AddHandler MouseEnter, AddressOf Me_MouseEnter
        AddHandler MouseLeave, AddressOf Me_MouseLeave
        ' The template's visual tree exists only once the button has loaded, so the Border search
        ' waits for the Loaded event.
        AddHandler Loaded, Sub() get_BorderAddr()

        ' Applies the idle look at construction. BO is still Nothing here, so this call only
        ' clears the image effect.
        Me_MouseLeave(Nothing, Nothing)
    End Sub

    Private Sub get_BorderAddr()
        Dim obj1 As DependencyObject = Me
        getBorderAddr(obj1)
    End Sub

    Public Sub setBorderAttr(ByVal th As Thickness, ByVal br As Media.Brush)
        If BO IsNot Nothing Then
            BO.BorderBrush = br
            BO.BorderThickness = th
        End If
    End Sub

    Private Sub Me_MouseEnter(sender As Object, e As Input.MouseEventArgs)

        setBorderAttr(New Thickness(2, 2, 2, 2), Media.Brushes.Brown)
        img.Effect = DropShadowEffect_user11
    End Sub
    Private Sub Me_MouseLeave(sender As Object, e As Input.MouseEventArgs)

        setBorderAttr(New Thickness(2, 2, 2, 2), Media.Brushes.Gray)
        img.Effect = Nothing
    End Sub


End Class
