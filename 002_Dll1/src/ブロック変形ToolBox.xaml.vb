Imports System.Windows

''' <summary>
''' ブロック選択された点をその重心の周りに回転する。回転は MainWindow のブロック左右回転・ブロック上下回転(再描画込み)。
''' </summary>
Public Class ブロック変形ToolBox

    Public Sub SetVisible()
        Me.Visibility = Visibility.Visible
    End Sub

    Public Sub Hidden()
        Me.Visibility = Visibility.Hidden
    End Sub

    '閉じるボタンでは隠すだけ(終了処理中は閉じる)
    Private Sub thisToolBox_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' During shutdown the close goes ahead. Otherwise it is cancelled, the window is hidden,
        ' and the main window's checkbox is unchecked so the two stay in step.
        If GP.Is終了処理中 Then Exit Sub
        e.Cancel = True
        Hidden()
        MainW_CB_Is表示ブロック変形.IsChecked = False
    End Sub

    Private Sub thisToolBox_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ToolBox移動制限(Me)
    End Sub

    ''' <summary>
    ''' Left and right pass +1 and −1 to the 左右 rotation, and up and down do the same for the 上下
    ''' rotation. The sign only flips the angle picked in CBO_角度.
    ''' </summary>
    Private Sub BT_左回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_左回転.Click
        ブロック回転(True, 1)
    End Sub
    Private Sub BT_右回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_右回転.Click
        ブロック回転(True, -1)
    End Sub
    Private Sub BT_上回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_上回転.Click
        ブロック回転(False, 1)
    End Sub
    Private Sub BT_下回転_Click(sender As Object, e As RoutedEventArgs) Handles BT_下回転.Click
        ブロック回転(False, -1)
    End Sub

    ''' <summary>
    ''' 重心と点の集合を求め直し、選択が無ければ何もしない。undo(点)を積んでから回転する。
    ''' </summary>
    Private Sub ブロック回転(Is左右 As Boolean, 向き As Integer)
        ブロック重心求積()
        If ブロック選択された点.Count = 0 Then Exit Sub
        ' CBO_角度 needs a selected ComboBoxItem whose content converts to a number. For example,
        ' item 15 with the right button gives −15.
        Dim 角度 As Single = 向き * CSng(CType(CBO_角度.SelectedItem, ComboBoxItem).Content)
        undoRedoClass.addNew(0)
        If Is左右 Then
            GP.MainWindow.ブロック左右回転(角度)
        Else
            GP.MainWindow.ブロック上下回転(角度)
        End If
    End Sub

End Class
