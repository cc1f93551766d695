Imports System.Windows.Media
Imports System.Windows.Input

''' <summary>
''' 見出しと5つのブロックで1～5の段階を選ぶ。クリックしたブロックまでが塗られる。
''' </summary>
Public Class ブロック選択コントロールv2

    ''' <summary>選択中の段階 1～5</summary>
    Public Property value As Integer

    Public Sub New(初期値 As Integer, 見出し As String)
        InitializeComponent()
        TB_見出し.Text = 見出し
        value = 初期値
        valueを表示()
    End Sub

    ''' <summary>value 番目までのブロックを塗る</summary>
    Public Sub valueを表示()
        Dim i As Integer = 1
        ' i runs 1 to 5 alongside the borders. Value 3 paints BO_1 to BO_3 blue and the rest
        ' white; 0 or less leaves all white, and above 5 paints all.
        For Each bo In {BO_1, BO_2, BO_3, BO_4, BO_5}
            bo.Background = If(i <= value, Brushes.SteelBlue, Brushes.White)
            i += 1
        Next
    End Sub

    Private Sub BO_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles BO_1.MouseLeftButtonUp, BO_2.MouseLeftButtonUp, BO_3.MouseLeftButtonUp, BO_4.MouseLeftButtonUp, BO_5.MouseLeftButtonUp
        ' Each border's Tag holds its step number. value raises no change notice, so code that
        ' sets it directly must call valueを表示 itself.
        value = CInt(CType(sender, Border).Tag)
        valueを表示()
    End Sub

End Class
