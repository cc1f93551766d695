' Handles focus and typed coordinates over the OpenGL host, and runs startup. Startup polls shared
' GP state until the GL control has loaded and resized, checks the OpenGL version and load result,
' runs a tessellation test, then opens the launch file or starts a new document. Pressing Enter in
' the coordinate box parses "x,y,z", records an undo step, moves the handle point being edited,
' and redraws.
Imports System.IO
Imports Dll_1

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Async Sub glHost_MouseEnter(sender As Object, e As EventArgs)
        If GP.IsIn座標値編集 Then
            ' Awaiting first lets the current mouse event finish, so focus and selection are
            ' applied afterwards.
            Await Task.Delay(20)
            座標値編集用.Focus()
            座標値編集用.SelectAll()
        Else
            GP.glc.Focus()
        End If
    End Sub


    ''' <summary>
    ''' 座標値編集で入力した「x , y , z」をEnterで座標編集中のハンドルポイントに設定する
    ''' </summary>
    Private Sub 座標値編集用_KeyDown(sender As Object, e As KeyEventArgs) Handles 座標値編集用.KeyDown
        If e.Key <> Key.Enter Then Exit Sub
        Dim id As Integer = GP.座標編集中HPID
        If id < 0 OrElse id > GP.ハンドルポイント.Count - 1 Then Exit Sub
        Dim s = 座標値編集用.Text.Split(","c)
        Dim x, y, z As Single
        ' "1.5, 2, -3" gives x=1.5, y=2, z=-3; a wrong part count or an unparsable part leaves the
        ' point unchanged.
        If s.Length <> 3 OrElse Not Single.TryParse(s(0), x) OrElse Not Single.TryParse(s(1), y) OrElse Not Single.TryParse(s(2), z) Then Exit Sub
        ' Called before the point is replaced.
        undoRedoClass.addNew(0)
        GP.ハンドルポイント(id).point_3D = New Point3DUser(x, y, z)
        ' Cleared so that the next mouse entry on the host focuses the GL control.
        GP.IsIn座標値編集 = False
        GP.drawobj()
        GP.glc.Focus()
    End Sub

    Private Async Sub 起動待ちと初期ロード()

        Dim i_count As Integer = 0
        Do
            ' The value stays at -1 while loading is pending; 201 waits of 50 ms (about 10 s) end
            ' in failure.
            If GP.glControl_Load_戻り値 > -1 AndAlso GP.IsResize完了 Then Exit Do
            Await Task.Delay(50)
            i_count += 1
            Debug.Print($"in 起動待ちと初期ロード {i_count * 500} mS  Wait.. 　")
            If i_count > 200 Then
                System.Windows.Forms.MessageBox.Show("OpenGLが起動できません。" & vbCrLf &
                                "プログラムを終了します。")
                Me.Close()
                Exit Sub

            End If
        Loop
        Debug.Print("glControl_Load　, Resize完了")
        If GP.OpenGL_バージョン情報 < 4.0 Then
            System.Windows.Forms.MessageBox.Show("OpenGLのバージョン番号が不適合です。" & vbCrLf &
                        "バージョン4.0以上が必要です。" & vbCrLf &
                         $"検出されたバージョン：{GP.OpenGL_バージョン情報:F1}" & vbCrLf &
                        "プログラムを中止します。")
            Me.Close()

            Exit Sub
        ElseIf GP.glControl_Load_戻り値 > 0 Then
            System.Windows.Forms.MessageBox.Show("OpenGLの起動に失敗しました。" & vbCrLf &
                         $"エラーコード：{GP.glControl_Load_戻り値}" & vbCrLf &
                         "プログラムを中止します。")
            Me.Close()
            Exit Sub
        End If
        'wgl拡張関数があるか動作テスト
        曲線Tess動作テストClass.曲線Tess動作テスト(New System.Windows.Point(GP.Mat4_Viewport(2), GP.Mat4_Viewport(3)), False)

        Dim 起動ファイルパス As String

        '引数にファイル名があるときとな時
        If 関連付け起動ファイルパス <> "" Then
            起動ファイルパス = 関連付け起動ファイルパス
            ' A missing launch file falls back to a new document.
            If File.Exists(起動ファイルパス) Then
                BT_ロード0(起動ファイルパス)
            Else
                BT_新規a()
            End If
        Else
            BT_新規a()
        End If
        Return
    End Sub
End Class
