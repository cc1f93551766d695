''' <summary>
''' Records one polygon: its vertex indices with two text forms, its kind, whether it is excluded,
''' and its display and lock states as strings built by GP's release toolbox, or left empty when
''' that toolbox does not exist.
''' </summary>
Public Class 多角形Class
    Public Property 頂点str As String
    Public Property 頂点str元の順 As String
    Public Property 頂点() As Integer()
    Public Property 種別 As String
    Public Property Is除外多角形 As Boolean = False
    Public Property 表示状態 As String
    Public Property Is表示ハイライト As Boolean = False
    Public Property ロック As String
    Sub New(_種別 As String, _頂点() As Integer, _頂点str As String, _Is除外多角形 As Boolean, _表示状態 As Boolean, _ロック状態 As Boolean)
        種別 = _種別

        If _頂点.Length = 2 Then
            頂点str元の順 = "辺:" + 多角形表裏反転Class.頂点配列toString(_頂点)
        Else
            頂点str元の順 = 多角形表裏反転Class.頂点配列toString(_頂点)
        End If

        頂点 = _頂点
        頂点str = _頂点str
        Me.Is除外多角形 = _Is除外多角形

        ' An excluded polygon is always stored as not displayed, whatever the caller passed in.
        If Is除外多角形 = True Then
            _表示状態 = False
        End If

        '多角形解除TB
        If GP.多角形解除TB Is Nothing Then
            表示状態 = ""
            ロック = ""
        Else
            表示状態 = GP.多角形解除TB.丸の文字列セット(_表示状態)
            ロック = GP.多角形解除TB.丸の文字列セット(_ロック状態)
        End If


    End Sub
End Class
