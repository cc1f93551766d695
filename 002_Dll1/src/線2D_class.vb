''' <summary>
''' An edge between two point indices, either straight or Bezier with a control-point index, plus a
''' 線2DType2 kind and four selection and lock flags. The constructor always stores the smaller
''' endpoint as 起点Index, so IsSame, Is同じベジエ, CompareTo and the 17-byte record from toarray all see
''' edges without direction. fromarray goes back through that constructor. CompareTo orders edges by
''' start, end and then control index, ignoring type. 線削除 removes the edge from GP.線2D_arr and then
''' calls 組み合わせテストClass.三角形四角形抽出.
''' </summary>
Public Class 線2D_class
    Implements IComparable
    Public Property type1 As 線2DType1
    Public Property type2 As 線2DType2
    Public Property 起点Index As Integer
    Public Property 制御点Index As Integer
    Public Property 終点Index As Integer
    Public Property IsSelected As Boolean
    Public Property IsDELSelect As Boolean
    Public Property IsBLKSelect As Boolean
    Public Property IsLocked As Boolean
    ''' <summary>
    ''' Writes a 17-byte record: type1 at 0 and type2 at 1, then the start, control and end Int32s
    ''' at 2, 6 and 10. Flag bits sit at 14 (1 selected, 2 BLK, 4 DEL, 8 locked), followed by two
    ''' zero bytes.
    ''' </summary>
    Public Function toarray() As Byte()
        Dim ps(16) As Byte
        Dim work As Byte = 0
        Array.Copy(BitConverter.GetBytes(CType(type1, Byte)), 0, ps, 0, 1)
        Array.Copy(BitConverter.GetBytes(CType(type2, Byte)), 0, ps, 1, 1)
        Array.Copy(BitConverter.GetBytes(起点Index), 0, ps, 2, 4)
        Array.Copy(BitConverter.GetBytes(制御点Index), 0, ps, 6, 4)
        Array.Copy(BitConverter.GetBytes(終点Index), 0, ps, 10, 4)
        If IsSelected Then work += 1
        If IsBLKSelect Then work += 2
        If IsDELSelect Then work += 4
        If IsLocked Then work += 8
        Array.Copy(BitConverter.GetBytes(work), 0, ps, 14, 1)
        Array.Copy(BitConverter.GetBytes(0), 0, ps, 15, 1)
        Array.Copy(BitConverter.GetBytes(0), 0, ps, 16, 1)
        Return ps
    End Function
    ''' <summary>
    ''' Ignores Me and returns a new edge. The locals shadow the properties of the same names, so
    ''' the flags decoded from byte 14 go only to rec2. Building through the constructor reorders
    ''' the endpoints if the stored start is the larger one.
    ''' </summary>
    Public Function fromarray(ByRef ps() As Byte) As 線2D_class

        Dim _type1, _type2 As Byte
        Dim _起点Index, _制御点Index, _終点Index As Integer
        Dim work As Byte
        Dim IsSelected As Boolean = False
        Dim IsDELSelect As Boolean = False
        Dim IsBLKSelect As Boolean = False
        Dim IsLocked As Boolean = False

        _type1 = ps(0)
        _type2 = ps(1)
        _起点Index = BitConverter.ToInt32(ps, 2)
        _制御点Index = BitConverter.ToInt32(ps, 6)
        _終点Index = BitConverter.ToInt32(ps, 10)
        work = ps(14)
        If (work And 1) > 0 Then IsSelected = True
        If (work And 2) > 0 Then IsBLKSelect = True
        If (work And 4) > 0 Then IsDELSelect = True
        If (work And 8) > 0 Then IsLocked = True

        Dim rec2 As New 線2D_class(_起点Index, _制御点Index, _終点Index, _type1, _type2)
        rec2.IsSelected = IsSelected
        rec2.IsDELSelect = IsDELSelect
        rec2.IsBLKSelect = IsBLKSelect
        rec2.IsLocked = IsLocked
        Return rec2


    End Function

    ''' <summary>
    ''' obj is read late-bound, so it must expose the three index members. Example: start 1/end 5
    ''' against start 1/end 7 returns -1 from the end comparison. A straight edge and a Bezier edge
    ''' with the same three indices compare equal.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If Me.起点Index > obj.起点Index Then
            Return 1
        ElseIf Me.起点Index < obj.起点Index Then
            Return -1
        ElseIf Me.終点Index > obj.終点Index Then
            Return 1
        ElseIf Me.終点Index < obj.終点Index Then
            Return -1
        ElseIf Me.制御点Index > obj.制御点Index Then
            Return 1
        ElseIf Me.制御点Index < obj.制御点Index Then
            Return -1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Two Bezier edges must match on all three indices. Two straight edges need only the
    ''' endpoints, so their control indices may differ. Mixed types never count as the same. Because
    ''' endpoints are normalized, an edge built 5→2 matches one built 2→5.
    ''' </summary>
    Public Overloads Function IsSame(ByRef other As 線2D_class) As Boolean
        Dim ans As Boolean = False
        If Me.type1 = 線2DType1.ベジエ AndAlso other.type1 = 線2DType1.ベジエ Then
            If Me.起点Index = other.起点Index AndAlso Me.終点Index = other.終点Index AndAlso Me.制御点Index = other.制御点Index Then
                ans = True
            End If
        End If
        If Me.type1 = 線2DType1.直線 AndAlso other.type1 = 線2DType1.直線 Then
            If Me.起点Index = other.起点Index AndAlso Me.終点Index = other.終点Index Then
                ans = True
            End If
        End If
        Return ans
    End Function

    ''' <summary>
    ''' 線の端点(起点または終点)がindexの点である
    ''' </summary>
    Public Function 点index_共有している(index As Integer) As Boolean
        Return Me.起点Index = index OrElse Me.終点Index = index
    End Function

    ''' <summary>
    ''' 同じ起点、終点、制御点のベジエ線である(追加済みの線と重なる)
    ''' </summary>
    Public Function Is同じベジエ(起点 As Integer, 終点 As Integer, 制御点 As Integer) As Boolean
        ' The arguments are compared as given against the normalized fields, so a match needs 起点
        ' to be the smaller index.
        Return Me.type1 = 線2DType1.ベジエ AndAlso Me.起点Index = 起点 AndAlso Me.終点Index = 終点 AndAlso Me.制御点Index = 制御点
    End Function

    ''' <summary>
    ''' Copies indices and types only; the flags come back False from the constructor.
    ''' </summary>
    Public Function makeClone() As 線2D_class
        Dim ans As 線2D_class
        ans = New 線2D_class(Me.起点Index, Me.制御点Index, Me.終点Index, Me.type1, Me.type2)
        Return ans
    End Function

    ''' <summary>
    ''' The removal comes before the 三角形四角形抽出 call, so that call runs with this edge already gone.
    ''' </summary>
    Public Sub 線削除()
        GP.線2D_arr.Remove(Me)
        組み合わせテストClass.三角形四角形抽出(1)

    End Sub
    Public Sub New(起点 As Integer, 制御点 As Integer, 終点 As Integer, _type1 As 線2DType1, _type2 As 線2DType2)
        If 起点 < 終点 Then
            Me.起点Index = 起点
            Me.終点Index = 終点
        Else
            Me.起点Index = 終点
            Me.終点Index = 起点
        End If

        Me.制御点Index = 制御点
        Me.type1 = _type1
        Me.type2 = _type2
        Me.IsSelected = False
        Me.IsBLKSelect = False
        Me.IsDELSelect = False
        Me.IsLocked = False
    End Sub
    ''' <summary>
    ''' Prefixes ToString with the caller's number i.
    ''' </summary>
    Public Function tostring2(ByRef i As Integer) As String
        Dim str_線2D As String = String.Format("線 ({0}) ", i)
        str_線2D = str_線2D & ToString()


        Return str_線2D
    End Function
    Public Overrides Function ToString() As String
        Dim str_線2D = ""
        If Me.type1 = 線2DType1.ベジエ Then
            str_線2D = str_線2D & " ベジエ"
            str_線2D = str_線2D & String.Format(" 起点:{0} 終点:{1} 制御点:{2}", Me.起点Index, Me.終点Index, Me.制御点Index)
        Else
            str_線2D = str_線2D & " 直線"
            str_線2D = str_線2D & String.Format(" 起点:{0} 終点:{1}", Me.起点Index, Me.終点Index)
        End If
        ' Any type2 other than 通常 is shown as 補助線.
        If Me.type2 <> 線2DType2.通常 Then
            str_線2D = str_線2D & " 補助線"
        Else
            str_線2D = str_線2D & " 実線"
        End If
        ' Only IsSelected decides マーク; the BLK, DEL and lock flags are not shown.
        If IsSelected Then
            str_線2D = str_線2D & " マーク"
        Else
            str_線2D = str_線2D & " 非マーク"
        End If


        Return str_線2D
    End Function
End Class
