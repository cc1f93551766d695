''' <summary>
''' Holds shared state for the object under the mouse: its kind, its ID and a validity flag. SetID
''' checks the ID against the list for its kind and returns early when it is out of range, leaving
''' the previous state as it was; kinds other than face, handle point, line and circular handle
''' point are stored unchecked, and the Single is rounded by CInt. A face ID spans the polygon list
''' and then the Lips list, so with 3 polygons, ID 4 gives Lips entry 1. 選択された多角形 returns Nothing
''' for other kinds or out-of-range IDs. init clears only IsValid.
''' </summary>
Public Class マウスが乗ったObj
    Public Enum マウスが乗ったObj種別
        ハンドルポイント = 0
        面
        線
        背景画像
        背景画像ハンドルポイント
        円形ハンドルポイント
        光源
    End Enum
    Shared Property IsValid As Boolean
    Public Shared Property 選択要素種別 As マウスが乗ったObj種別
    Public Shared Property ID除外 As String
    Public Shared Property ID As Integer
    Public Shared Sub init()
        IsValid = False
    End Sub
    Public Shared Function 選択された多角形() As 多角形基本Class
        Dim o As 多角形基本Class = Nothing
        If 選択要素種別 <> マウスが乗ったObj種別.面 Then Return o
        If ID < 0 OrElse ID > 組み合わせテストClass.多角形表現list.Count + 組み合わせテストClass.Lips形表現list.Count - 1 Then Return o
        If ID < 組み合わせテストClass.多角形表現list.Count Then
            o = 組み合わせテストClass.多角形表現list(ID)
        Else

            o = 組み合わせテストClass.Lips形表現list(ID - 組み合わせテストClass.多角形表現list.Count)
        End If

        Return o
    End Function
    Public Shared Sub SetID(ByVal i As Single, Obj種別 As マウスが乗ったObj種別)
        If Obj種別 = マウスが乗ったObj種別.面 AndAlso (i > 組み合わせテストClass.多角形表現list.Count + 組み合わせテストClass.Lips形表現list.Count - 1 OrElse i < 0) Then
            Exit Sub
        End If
        If Obj種別 = マウスが乗ったObj.マウスが乗ったObj種別.ハンドルポイント AndAlso (i > GP.ハンドルポイント.Count - 1 OrElse i < 0) Then
            Exit Sub
        End If

        If Obj種別 = マウスが乗ったObj.マウスが乗ったObj種別.線 AndAlso (i > GP.線2D_arr.Count - 1 OrElse i < 0) Then
            Exit Sub
        End If
        If Obj種別 = マウスが乗ったObj.マウスが乗ったObj種別.円形ハンドルポイント AndAlso (i > 円形ハンドルポイント管理.円形ハンドルポイント情報List.Count - 1 OrElse i < 0) Then
            Exit Sub
        End If
        マウスが乗ったObj.ID = CInt(i)
        マウスが乗ったObj.選択要素種別 = Obj種別
        マウスが乗ったObj.IsValid = True
    End Sub


End Class
