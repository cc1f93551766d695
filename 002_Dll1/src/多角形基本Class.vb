' Shared state and geometry for polygons of 2, 3 or 4 corners. 頂点 holds indices looked up in
' GP.ハンドルポイント and 辺 holds indices looked up in GP.線2D_arr, alongside texture placement, solid
' color and display flags. The geometric helpers (normal, centroid, per-edge direction, winding
' reversal) resolve those indices at call time, so they reflect current point positions rather
' than a stored snapshot. toarray packs the common fields plus a subclass-specific tail into a
' fixed 80-byte record whose first byte names the subclass, and Lips型表現Class.fromarray reads that
' record back. The constructor sizes the arrays from the corner count and seeds texture defaults
' from GP.選択中TexOrPict and related values.
Imports System.Windows
Imports System.Windows.Media
Imports OpenTK

Public Class 多角形基本Class
    Public Property 角数 As Integer
    Public Property 頂点() As Integer()
    Public Property 辺() As Integer()
    Public Property 頂点str As String
    Public Property Is表示 As Boolean = False
    Public Property uv角度 As Single = 0


    Public Property tex倍率 As Point = New Point(1, 1)
    Public Property オフセット As Point = New Point(0, 0)
    ''' <summary>
    ''' Zero-based texture index; the value 200 means the shape uses テクスチャー単色 instead of a texture.
    ''' </summary>
    Public Property テクスチャー番号 As Integer = 0
    Public Property Isテクスチャー選択中 As Boolean = False
    Public Property テクスチャー単色 As SolidColorBrush = Brushes.DarkRed
    Public Property IsLocked As Boolean = False

    Public Property FG1 As Byte
    ''' <summary>
    ''' 辺(線2D_arrの位置)のリスト
    ''' </summary>
    Public ReadOnly Property 辺list As List(Of Integer)
        Get
            ' Builds a new list on each access, so changes to the returned list do not reach 辺.
            Return 辺.ToList
        End Get
    End Property

    ''' <summary>
    ''' Copies the first 角数 entries into the target's existing arrays, so the target must already
    ''' hold arrays at least that long, as a constructor with the same corner count provides. tex倍率
    ''' and オフセット are structures and copy by value, while the brush reference is shared by both
    ''' objects. FG1 is not copied.
    ''' </summary>
    Public Sub CopyProperties(ByRef sendto As 多角形基本Class)
        sendto.角数 = 角数
        Array.Copy(頂点, sendto.頂点, Me.角数)
        Array.Copy(辺, sendto.辺, Me.角数)

        sendto.頂点str = Me.頂点str
        sendto.Is表示 = Me.Is表示
        sendto.uv角度 = Me.uv角度
        sendto.tex倍率 = Me.tex倍率
        sendto.オフセット = Me.オフセット
        sendto.テクスチャー番号 = Me.テクスチャー番号
        sendto.Isテクスチャー選択中 = Me.Isテクスチャー選択中
        sendto.テクスチャー単色 = Me.テクスチャー単色

        sendto.IsLocked = Me.IsLocked
    End Sub
    ''' <summary>
    ''' Copies texture placement, color, lock, selection and visibility from obj1, and leaves the
    ''' corner count, vertices and edges untouched.
    ''' </summary>
    Public Sub テクスチャー関連属性コピー(ByRef obj1 As 多角形基本Class)
        Me.テクスチャー単色 = obj1.テクスチャー単色
        Me.テクスチャー番号 = obj1.テクスチャー番号
        Me.uv角度 = obj1.uv角度
        Me.tex倍率 = obj1.tex倍率
        Me.オフセット = obj1.オフセット
        Me.IsLocked = obj1.IsLocked
        Me.Isテクスチャー選択中 = obj1.Isテクスチャー選択中

        Me.Is表示 = obj1.Is表示

    End Sub


    ''' <summary>
    ''' A two-sided shape has only two vertices, so the control point of the first Bezier edge found
    ''' serves as the third point of the plane. If neither edge is Bezier, or 角数 is outside 2 to 4,
    ''' the default zero Vector3 is returned.
    ''' </summary>
    Public Function get法線() As Vector3
        Dim ans As Vector3
        Dim p3 As Point3DUser
        Dim l1, l2 As 線2D_class
        Select Case Me.角数
            Case 2
                l1 = GP.線2D_arr(Me.辺(0))
                l2 = GP.線2D_arr(Me.辺(1))
                If l1.type1 = 線2DType1.ベジエ Then
                    p3 = GP.ハンドルポイント(l1.制御点Index).point_3D
                ElseIf l2.type1 = 線2DType1.ベジエ Then
                    p3 = GP.ハンドルポイント(l2.制御点Index).point_3D
                Else
                    Return ans
                End If
                ans = GP.get三角形法線(GP.ハンドルポイント(Me.頂点(0)).point_3D, GP.ハンドルポイント(Me.頂点(1)).point_3D, p3)

            Case 3
                ans = GP.get三角形法線(GP.ハンドルポイント(Me.頂点(0)).point_3D, GP.ハンドルポイント(Me.頂点(1)).point_3D, GP.ハンドルポイント(Me.頂点(2)).point_3D)
            Case 4
                ans = GP.get四角形法線(GP.ハンドルポイント(Me.頂点(0)).point_3D, GP.ハンドルポイント(Me.頂点(1)).point_3D, GP.ハンドルポイント(Me.頂点(2)).point_3D, GP.ハンドルポイント(Me.頂点(3)).point_3D)
            Case Else

        End Select
        Return ans
    End Function
    ''' <summary>
    ''' Takes the plain average of the first 角数 vertex positions, so a two-sided shape's control
    ''' point is not included. Example: (0,0,0), (3,0,0) and (0,3,0) give (1,1,0). A zero count
    ''' returns the origin instead of dividing by zero.
    ''' </summary>
    Public Function get重心() As Point3DUser
        If Me.角数 = 0 Then Return New Point3DUser(0, 0, 0)
        Dim sumx As Double = 0
        Dim sumy As Double = 0
        Dim sumz As Double = 0
        Dim i As Integer
        Dim p As Point3DUser
        For i = 0 To Me.角数 - 1
            p = GP.ハンドルポイント(Me.頂点(i)).point_3D
            sumx = sumx + p.x
            sumy = sumy + p.y
            sumz = sumz + p.z
        Next i
        Return New Point3DUser(sumx / Me.角数, sumy / Me.角数, sumz / Me.角数)
    End Function
    ''' <summary>
    ''' Gives the ordered vertex pair an edge runs between under this shape's winding. Edge i runs
    ''' from vertex i to vertex i+1, and the last edge wraps to vertex 0, so in a triangle index 2
    ''' gives (頂点(2), 頂点(0)). An edge not in 辺, or index 3 in a triangle, gives Nothing.
    ''' </summary>
    Public Function 点通過順番(辺番号 As Integer) As Tuple(Of Integer, Integer)
        Dim index As Integer = Array.IndexOf(辺, 辺番号)
        ' Both edges of a two-sided shape join the same two vertices, so direction is decided by
        ' position only. 辺(0) runs 0→1, and any other number, even one not in 辺, gets the reverse
        ' pair.
        If 辺.Length = 2 Then
            If 辺番号 = 辺(0) Then
                Return Tuple.Create(頂点(0), 頂点(1))

            Else
                Return Tuple.Create(頂点(1), 頂点(0))

            End If
        End If
        Select Case index
            Case 0
                Return Tuple.Create(頂点(0), 頂点(1))
            Case 1
                Return Tuple.Create(頂点(1), 頂点(2))
            Case 2
                If Me.角数 = 4 Then
                    Return Tuple.Create(頂点(2), 頂点(3))
                Else
                    Return Tuple.Create(頂点(2), 頂点(0))
                End If
            Case 3 '４角形のみ
                If Me.角数 = 4 Then
                    Return Tuple.Create(頂点(3), 頂点(0))
                End If
            Case Else
                Return Nothing
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Reverses the winding: every edge keeps its endpoints, but 点通過順番 then reports them in the
    ''' opposite direction. Triangle example: vertices (a,b,c) with edges (e0,e1,e2) become (b,a,c)
    ''' with (e0,e2,e1). e0 now runs b→a and e2 runs a→c. Any other corner count is left unchanged.
    ''' </summary>
    Public Sub 逆周り処理()
        Dim i As Integer
        Select Case Me.角数
            Case 2 ' ２角形のみ　辺の順番逆　 Tupple 1,2 1,2　→2,1 2,1 

                i = Me.辺(0)
                Me.辺(0) = Me.辺(1)
                Me.辺(1) = i
            Case 3 ' ３角形で 頂点[0]←→頂点[1]  辺[1]←→[2]
                i = Me.頂点(0)
                Me.頂点(0) = Me.頂点(1)
                Me.頂点(1) = i
                i = Me.辺(1)
                Me.辺(1) = Me.辺(2)
                Me.辺(2) = i
            Case 4
                i = Me.頂点(0)
                Me.頂点(0) = Me.頂点(1)
                Me.頂点(1) = i
                i = Me.頂点(2)
                Me.頂点(2) = Me.頂点(3)
                Me.頂点(3) = i
                i = Me.辺(1)
                Me.辺(1) = Me.辺(3)
                Me.辺(3) = i
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' obj decides the id byte and the tail: 1 for 多角形表現Class and 2 for Lips型表現Class, while any
    ''' other object yields 80 zero bytes. Layout: id at 0 and 角数 at 1. Four Int32 vertex slots
    ''' start at 2 and four Int32 edge slots at 18, zero-padded when fewer exist. Flags sit at 34,
    ''' uv角度 at 35, tex倍率 X/Y at 39/43, オフセット X/Y at 47/51, texture number at 55 and ARGB at 56–59.
    ''' The tail starts at 60, followed by a 255 byte.
    ''' </summary>
    Public Function toarray(ByRef obj As Object) As Byte()
        Dim base_point As Integer
        Dim work As Integer
        Dim ps(79) As Byte
        Dim id As Integer = 0
        If TypeOf obj Is 多角形表現Class Then
            id = 1
        End If
        If TypeOf obj Is Lips型表現Class Then
            id = 2
        End If
        If id = 0 Then Return ps

        Array.Copy(BitConverter.GetBytes(CType(id, Byte)), 0, ps, 0, 1)
        base_point = 1
        Array.Copy(BitConverter.GetBytes(CType(Me.角数, Byte)), 0, ps, base_point, 1)
        base_point = base_point + 1
        For i = 0 To 3
            If i < Me.頂点.Length Then
                work = Me.頂点(i)
            Else
                work = 0
            End If
            Array.Copy(BitConverter.GetBytes(work), 0, ps, base_point, 4)
            base_point = base_point + 4
        Next i
        For i = 0 To 3
            If i < Me.辺.Length Then
                work = Me.辺(i)
            Else
                work = 0
            End If
            Array.Copy(BitConverter.GetBytes(work), 0, ps, base_point, 4)
            base_point = base_point + 4
        Next i

        Dim work1 As Byte
        work1 = 0
        If Me.Is表示 Then
            work1 = work1 + 1
        End If
        If Me.IsLocked Then
            work1 = work1 + 2
        End If
        If Me.Isテクスチャー選択中 Then
            work1 = work1 + 4
        End If
        ps(base_point) = work1
        base_point = base_point + 1

        Array.Copy(BitConverter.GetBytes(Me.uv角度), 0, ps, base_point, 4)
        base_point = base_point + 4

        ' Point coordinates are Double but are stored as Single, so precision beyond Single is
        ' lost on a round trip.
        Array.Copy(BitConverter.GetBytes(CType(Me.tex倍率.X, Single)), 0, ps, base_point, 4)
        base_point = base_point + 4
        Array.Copy(BitConverter.GetBytes(CType(Me.tex倍率.Y, Single)), 0, ps, base_point, 4)
        base_point = base_point + 4
        Array.Copy(BitConverter.GetBytes(CType(Me.オフセット.X, Single)), 0, ps, base_point, 4)
        base_point = base_point + 4
        Array.Copy(BitConverter.GetBytes(CType(Me.オフセット.Y, Single)), 0, ps, base_point, 4)
        base_point = base_point + 4

        ' Only the first byte of the Int32's bytes is written, so the texture number has to fit in
        ' one byte, as the 200 sentinel does.
        Array.Copy(BitConverter.GetBytes(Me.テクスチャー番号), 0, ps, base_point, 1)
        base_point = base_point + 1

        Array.Copy(BitConverter.GetBytes(Me.テクスチャー単色.Color.A), 0, ps, base_point, 1)
        base_point = base_point + 1
        Array.Copy(BitConverter.GetBytes(Me.テクスチャー単色.Color.R), 0, ps, base_point, 1)
        base_point = base_point + 1
        Array.Copy(BitConverter.GetBytes(Me.テクスチャー単色.Color.G), 0, ps, base_point, 1)
        base_point = base_point + 1
        Array.Copy(BitConverter.GetBytes(Me.テクスチャー単色.Color.B), 0, ps, base_point, 1)
        base_point = base_point + 1

        ' The tail length differs by type: one Boolean byte for id 1 and four bytes for id 2. The
        ' 255 byte therefore lands at 61 or at 64.
        If id = 1 Then
            Dim temp As 多角形表現Class
            temp = CType(obj, 多角形表現Class)
            Array.Copy(BitConverter.GetBytes(temp.Is全て直線), 0, ps, base_point, 1)
            base_point = base_point + 1

        Else
            Dim temp As Lips型表現Class
            temp = CType(obj, Lips型表現Class)
            Array.Copy(BitConverter.GetBytes(temp.直線に近い辺), 0, ps, base_point, 4)
            base_point = base_point + 4
        End If

        ' 以降未使用

        Array.Copy(BitConverter.GetBytes(255), 0, ps, base_point, 1)
        base_point = base_point + 1

        Return ps
    End Function
    ''' <summary>
    ''' Only corner counts 2, 3 and 4 are handled. Any other count returns early, leaving 頂点 and 辺
    ''' as Nothing and skipping the texture defaults. A two-sided shape still gets three vertex
    ''' slots.
    ''' </summary>
    Public Sub New(_角数 As Integer)
        '２角形対応
        Me.角数 = _角数
        Me.Is表示 = True
        Select Case _角数
            Case 2
                ReDim Me.頂点(2) ' 3 用意する
                ReDim Me.辺(1) ' 2 用意する
            Case 3
                ReDim Me.頂点(2) ' 3 用意する
                ReDim Me.辺(2)
            Case 4
                ReDim Me.頂点(3)
                ReDim Me.辺(3)
            Case Else
                Return
        End Select
        ' In texture mode the selection is stored minus one (3 becomes 2), and a selection of 0
        ' leaves the default 0. Otherwise the 200 sentinel and GP.多角形単色 put the shape in
        ' solid-color mode.
        If GP.選択中TexOrPict Then
            If GP.選択中テクスチャー > 0 Then
                Me.テクスチャー番号 = GP.選択中テクスチャー - 1
            End If
        Else
            Me.テクスチャー番号 = 200
            Me.テクスチャー単色 = GP.多角形単色
        End If


    End Sub

End Class
