''' <summary>
''' Stores a byte polygon kind, its text label, two vertex strings and a highlight flag; the
''' constructor fills 種別str from the kind through get多角形名.
''' </summary>
Public Class 表裏反転表示要素Class

    Public Property 種別str As String
    Public Property 頂点str As String
    Public Property 頂点順 As String
    Private Property 種別 As Byte
    Public Property Is表示ハイライト As Boolean = False

    Public Sub New(ByVal _種別 As Byte, ByRef _頂点str As String, ByRef _頂点順 As String)
        Me.種別 = _種別

        Me.種別str = get多角形名(Me.種別)
        Me.頂点str = _頂点str
        Me.頂点順 = _頂点順

    End Sub

    ''' <summary>
    ''' Any value other than Lips型 or 三角形, including an unknown byte, falls through to "四角形".
    ''' </summary>
    Public Function get多角形名(ByVal i As Byte)
        Dim result
        Select Case i
            Case Enum多角形種別.Lips型
                result = "Lips形"
            Case Enum多角形種別.三角形
                result = "三角形"
            Case Else
                result = "四角形"
        End Select

        Return result
    End Function
End Class
