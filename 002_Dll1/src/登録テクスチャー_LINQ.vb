''' <summary>
''' 登録テクスチャー、登録テクスチャー_カバーからIDのテクスチャーを探すFindの条件
''' </summary>
Public Class 登録テクスチャー_LINQ
    Public Property ID As Integer

    ''' <summary>
    ''' Both methods compare only Item1 with ID; the other tuple fields are ignored.
    ''' </summary>
    Public Function Find(t As Tuple(Of Integer, String, Boolean, Single)) As Boolean
        Return t.Item1 = ID
    End Function

    Public Function Find_カバー(t As Tuple(Of Integer, String, Boolean, Single)) As Boolean
        Return t.Item1 = ID
    End Function
End Class
