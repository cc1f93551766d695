''' <summary>
''' Matches polygons in a list against a shared set of vertex strings by their unordered vertex
''' sets. 表裏反転要素作成 must run first: it rebuilds 表裏反転多角形list by sorting each string in 要素第一次 into the
''' same key form as 頂点str, then storing the matching polygon's edges and vertices together with the
''' original string. 反転対象多角形抽出4 then returns the index and original string of the first polygon
''' whose FG1 is 0 and whose key is in that dictionary, and adds the string to 表裏反転多角形list2. All
''' three collections are shared, so every caller reads and changes the same state.
''' </summary>
Public Class 多角形表裏反転Class
    Public Shared Property 表裏反転多角形list As New Dictionary(Of String, Tuple(Of Integer(), Integer(), String))
    Public Shared Property 表裏反転多角形list2 As New HashSet(Of String)
    Public Shared Property 要素第一次 As New HashSet(Of String)
    Public Shared Function 反転対象多角形抽出4(ByRef 多角形情報統合 As List(Of 多角形基本Class)) As Tuple(Of Integer, String)
        Dim i As Integer = 0
        For Each p In 多角形情報統合

            If p.FG1 = 0 And 表裏反転多角形list.ContainsKey(p.頂点str) Then
                Dim tapple As Tuple(Of Integer(), Integer(), String) = 表裏反転多角形list.Item(p.頂点str)
                表裏反転多角形list2.Add(tapple.Item3)
                Return Tuple.Create(i, tapple.Item3)
            End If
            i += 1
        Next
        ' A result of -1 with an empty string means no polygon matched.
        Return Tuple.Create(-1, "")
    End Function

    Public Shared Sub 表裏反転要素作成(ByRef 多角形情報統合 As List(Of 多角形基本Class))
        表裏反転多角形list.Clear()
        For Each s In 多角形表裏反転Class.要素第一次
            '検索キー作成
            Dim istr() As Integer = 頂点文字列配列化(s)
            Array.Sort(istr)
            Dim ss As String = 頂点配列toString(istr)
            'それがあるかどうか
            Dim hit As 多角形基本Class = 多角形情報統合.Find(Function(c As 多角形基本Class) As Boolean
                                                  Return c.頂点str = ss
                                              End Function)
            If hit IsNot Nothing Then
                If hit.頂点.Length = 4 Then     '四角ポリゴン
                    ' A quad is kept when its order matches as a rotation (0) or a reversal (1),
                    ' and skipped only when no pattern fits; triangles are stored without this
                    ' check.
                    If 正転逆転検出(hit.頂点, 頂点文字列配列化(s)) < 0 Then
                        Continue For
                    End If
                End If
                表裏反転多角形list.Add(hit.頂点str, Tuple.Create(Of Integer(), Integer(), String)(hit.辺, hit.頂点, s))
            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns 0 when c1's leading vertices appear in c2 in the same cyclic order, 1 when they
    ''' appear in reversed order, and -1 on a length mismatch, an unsupported length or no match.
    ''' Only the first two entries of c1 are compared for triangles and the first three for quads.
    ''' </summary>
    Public Shared Function 正転逆転検出(ByRef c1() As Integer, ByRef c2() As Integer) As Integer
        If Not c1.Length = c2.Length Then
            Return -1
        End If
        'len=2, 3, 4
        Select Case c1.Length
            ' With two entries, anything other than an exact match counts as reversed, even when
            ' the values are unrelated.
            Case 2
                If c1(0) = c2(0) AndAlso c1(1) = c2(1) Then
                    Return 0    '正転
                End If
                Return 1        '逆転
            Case 3
                If c1(0) = c2(0) AndAlso c1(1) = c2(1) Then
                    Return 0    '正転
                End If
                ' For example, c1 {4,5,6} against c2 {6,4,5}: c1(0)=c2(1) and c1(1)=c2(2), so the
                ' result is 0.
                If c1(0) = c2(1) AndAlso c1(1) = c2(2) Then
                    Return 0    '正転
                End If
                If c1(0) = c2(2) AndAlso c1(1) = c2(0) Then
                    Return 0    '正転
                End If
                If c1(0) = c2(2) AndAlso c1(1) = c2(1) Then
                    Return 1    '逆転
                End If
                If c1(0) = c2(1) AndAlso c1(1) = c2(0) Then
                    Return 1    '逆転
                End If
                If c1(0) = c2(0) AndAlso c1(1) = c2(2) Then
                    Return 1    '逆転
                End If
                Return -1
            Case 4
                If c1(0) = c2(0) AndAlso c1(1) = c2(1) AndAlso c1(2) = c2(2) Then
                    Return 0    '正転
                End If
                If (c1(0) = c2(1) AndAlso c1(1) = c2(2) AndAlso c1(2) = c2(3)) Then
                    Return 0    '正転
                End If
                If (c1(0) = c2(2) AndAlso c1(1) = c2(3) AndAlso c1(2) = c2(0)) Then
                    Return 0    '正転
                End If
                If (c1(0) = c2(3) AndAlso c1(1) = c2(0) AndAlso c1(2) = c2(1)) Then
                    Return 0    '正転
                End If
                If (c1(0) = c2(0) AndAlso c1(1) = c2(3) AndAlso c1(2) = c2(2)) Then
                    Return 1    '逆転
                End If
                ' For example, c1 {1,2,3,4} against c2 {4,3,2,1} matches here and gives 1.
                If (c1(0) = c2(3) AndAlso c1(1) = c2(2) AndAlso c1(2) = c2(1)) Then
                    Return 1    '逆転
                End If
                If (c1(0) = c2(2) AndAlso c1(1) = c2(1) AndAlso c1(2) = c2(0)) Then
                    Return 1    '逆転
                End If
                If (c1(0) = c2(1) AndAlso c1(1) = c2(0) AndAlso c1(2) = c2(3)) Then
                    Return 1    '逆転
                End If
                Return -1
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Joins the values with commas and no trailing comma, which is the key form stored in 頂点str.
    ''' </summary>
    Public Shared Function 頂点配列toString(ByRef i1() As Integer) As String
        Dim i As Integer
        Dim s As String = ""
        For i = 0 To i1.Length - 1
            s &= i1(i).ToString
            If i = i1.Length - 1 Then
            Else
                s &= ","
            End If
        Next
        Return s
    End Function

    ''' <summary>
    ''' Reverses 頂点配列toString. It returns an empty array for Nothing, for more than four parts, or
    ''' when any part is not an integer: "3,1,2" gives {3,1,2}, but "3,x" gives an empty array.
    ''' </summary>
    Public Shared Function 頂点文字列配列化(ByRef s0 As String) As Integer()
        If s0 Is Nothing Then
            Return New Integer() {}
        End If
        Dim s() As String = s0.Split(","c)
        If s.Count < 1 OrElse s.Count > 4 Then
            Return New Integer() {}
        End If
        Dim v(s.Count - 1) As Integer
        Dim ss As String
        Dim j As Integer = 0
        For Each ss In s
            If Integer.TryParse(ss, v(j)) Then

            Else
                Return New Integer() {}
            End If
            j += 1
        Next
        Return v
    End Function
End Class
