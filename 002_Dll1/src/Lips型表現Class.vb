' A two-sided shape, two vertices joined by two edges, built on the shared polygon base with 角数
' fixed at 2. MakeClone and fromarray each produce a fresh instance; fromarray reads the byte
' record that the base class's toarray writes for type id 2, so every read offset here has to
' track that writer's layout. 直線に近い辺設定 picks the flatter of the two edges, and that choice travels
' with the object through cloning and serialization. ToString gives a one-line summary of
' vertices, edges and texture.
Imports System.Windows
Imports System.Windows.Media

Public Class Lips型表現Class
    Inherits 多角形基本Class
    ''' <summary>
    ''' Index taken from 辺 for whichever edge is the straighter one; set by 直線に近い辺設定, copied by
    ''' MakeClone and read from the record tail by fromarray.
    ''' </summary>
    Public Property 直線に近い辺 As Integer
    Public Sub New()
        MyBase.New(2)
    End Sub
    Public Function MakeClone() As Lips型表現Class

        Dim newRect As New Lips型表現Class()
        ' CopyProperties covers only base-class state, so the subclass field has to be carried
        ' over separately.
        Me.CopyProperties(newRect)
        newRect.直線に近い辺 = Me.直線に近い辺
        Return newRect
    End Function
    ''' <summary>
    ''' Ignores Me and returns a new object. When the first byte is not 2, the caller gets a default
    ''' two-sided shape whose texture settings come from the constructor rather than from the data.
    ''' </summary>
    Public Function fromarray(ByRef ps() As Byte) As Lips型表現Class

        Dim temp1 As Integer = 0
        Dim base_point As Integer = 0
        Dim rece As Lips型表現Class = New Lips型表現Class

        temp1 = ps(base_point)
        If temp1 <> 2 Then
            Return rece
        End If
        base_point = base_point + 1
        rece.角数 = ps(base_point)
        base_point = base_point + 1

        ' Vertex slots start at offset 2. Three are read because a two-sided shape's third slot is
        ' the one 頂点ToString2 labels 制御点. The fourth, padded slot is skipped so the edges start at
        ' 18.
        rece.頂点(0) = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 4
        rece.頂点(1) = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 4
        rece.頂点(2) = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 4
        base_point = base_point + 4
        ' Only two of the four edge slots are used; the two trailing padding slots are skipped so
        ' the flags byte lands at offset 34.
        rece.辺(0) = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 4
        rece.辺(1) = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 4
        base_point = base_point + 4
        base_point = base_point + 4

        ' A sorted copy is passed so 頂点str does not depend on the stored edge order: edges (7,3)
        ' and (3,7) both give (3,7). 辺 itself keeps its order.
        Dim sort_list As Integer() = New Integer(1) {}
        Array.Copy(rece.辺, sort_list, 2)
        Array.Sort(sort_list)
        rece.頂点str = 多角形表裏反転Class.頂点配列toString(sort_list)


        Dim work As Byte
        work = ps(base_point)
        base_point = base_point + 1

        rece.Is表示 = False
        rece.IsLocked = False
        rece.Isテクスチャー選択中 = False

        ' Bit 1 is Is表示, bit 2 is IsLocked and bit 4 is Isテクスチャー選択中, the same weights toarray
        ' adds. All three were cleared first, so an absent bit means False.
        If (work And 1) > 0 Then
            rece.Is表示 = True
        End If
        If (work And 2) > 0 Then
            rece.IsLocked = True
        End If
        If (work And 4) > 0 Then
            rece.Isテクスチャー選択中 = True
        End If

        rece.uv角度 = BitConverter.ToSingle(ps, base_point)
        base_point = base_point + 4

        Dim P As Point = New Point
        P.X = BitConverter.ToSingle(ps, base_point)
        base_point = base_point + 4
        P.Y = BitConverter.ToSingle(ps, base_point)
        base_point = base_point + 4
        rece.tex倍率 = P
        P.X = BitConverter.ToSingle(ps, base_point)
        base_point = base_point + 4
        P.Y = BitConverter.ToSingle(ps, base_point)
        base_point = base_point + 4
        rece.オフセット = P
        ' The texture number is one byte at offset 55. 200 marks the solid-color mode that
        ' ToString reports, and any larger stored value is folded into 200.
        rece.テクスチャー番号 = CType(ps(base_point), Integer)
        base_point = base_point + 1
        If rece.テクスチャー番号 > 200 Then
            rece.テクスチャー番号 = 200
        End If

        Dim wA, wR, wG, wB As Byte
        wA = ps(base_point)
        base_point = base_point + 1
        wR = ps(base_point)
        base_point = base_point + 1
        wG = ps(base_point)
        base_point = base_point + 1
        wB = ps(base_point)
        base_point = base_point + 1

        ' Bytes 56 to 59 are A, R, G, B in the order toarray writes them.
        rece.テクスチャー単色 = New SolidColorBrush(System.Windows.Media.Color.FromArgb(wA, wR, wG, wB))

        ' Four bytes from offset 60 hold the Int32 that toarray writes as the tail for type id 2.
        rece.直線に近い辺 = BitConverter.ToInt32(ps, base_point)
        base_point = base_point + 1

        Return rece
    End Function
    ''' <summary>
    ''' An edge of type 直線 wins outright, with 辺(0) checked first. When neither edge is straight,
    ''' each edge's control point is measured against the 3D midpoint of vertices 0 and 1, and the
    ''' nearer control point marks the flatter curve. For example, distances 0.5 and 2.0 select
    ''' 辺(0). On a tie 辺(1) is chosen, because the test is strictly less-than.
    ''' </summary>
    Public Sub 直線に近い辺設定()
        Dim l1, l2 As 線2D_class
        l1 = GP.線2D_arr(Me.辺(0))
        l2 = GP.線2D_arr(Me.辺(1))
        If l1.type1 = 線2DType1.直線 Then
            Me.直線に近い辺 = Me.辺(0)
            Exit Sub
        End If
        If l2.type1 = 線2DType1.直線 Then
            Me.直線に近い辺 = Me.辺(1)
            Exit Sub
        End If
        Dim p_base As Point3DUser = GP.ハンドルポイント(Me.頂点(0)).point_3D
        Dim p_top As Point3DUser = GP.ハンドルポイント(Me.頂点(1)).point_3D
        Dim i1, i2 As Integer
        i1 = GP.線2D_arr(Me.辺(0)).制御点Index
        i2 = GP.線2D_arr(Me.辺(1)).制御点Index

        Dim p3 As Point3DUser = GP.get中間点3D(p_base, p_top)
        Dim d0, d1 As Single

        d0 = GP.getlength3D(GP.ハンドルポイント(i1).point_3D, p3)
        d1 = GP.getlength3D(GP.ハンドルポイント(i2).point_3D, p3)
        If d0 < d1 Then
            Me.直線に近い辺 = Me.辺(0)

        Else
            Me.直線に近い辺 = Me.辺(1)

        End If

    End Sub
    ''' <summary>
    ''' Formats the vertices as start→end, followed by the third vertex slot labelled as the control
    ''' point.
    ''' </summary>
    Private Function 頂点ToString2() As String
        Dim s As String
        s = CType(Me.頂点(0), String) & "→" & CType(Me.頂点(1), String) & " 制御点=" & CType(Me.頂点(2), String)
        Return s

    End Function
    Public Overrides Function ToString() As String
        Dim counter As Integer

        Dim s1 As String
        Dim s2 As String
        counter = 0
        s1 = "Lips形"
        s2 = ""
        s1 = s1 & String.Format(" 頂点:({0})", 頂点ToString2)
        ' Joins the edge indices with commas, with none after the last, so edges 3 and 7 give
        ' "3,7".
        For Each n In Me.辺
            s2 = s2 & CType(n, String)
            If counter < 辺.Count - 1 Then
                s2 = s2 & ","
            End If
            counter = counter + 1
        Next
        s1 = s1 & String.Format(" 辺:({0})", s2)
        'テクスチャー
        If Me.テクスチャー番号 < 200 Then
            ' Stored numbers are zero-based, so texture 0 prints as Tex No.1; 200 and above fall
            ' to the solid-color branch.
            s1 = s1 & String.Format(" Tex No.{0}", Me.テクスチャー番号 + 1)
        Else
            s1 = s1 & String.Format(" 単色 {0}", Me.テクスチャー単色.Color.ToString())
        End If

        Return s1


    End Function
End Class
