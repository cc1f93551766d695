''' <summary>
''' Extends the base polygon with an all-straight-edges flag, and can clone itself, decode itself
''' from a fixed byte record, and describe itself as text. fromarray fills 頂点str with the sorted,
''' comma-joined vertex key that 多角形表裏反転Class matches on, so polygons with the same vertex set match
''' whatever their vertex order. ToString uses the texture-number convention that fromarray
''' enforces: 200 or more means a solid colour.
''' </summary>
Public Class 多角形表現Class
    Inherits 多角形基本Class
    Public Property Is全て直線 As Boolean = False
    Public Sub New(_角数 As Integer)
        MyBase.New(_角数)
    End Sub

    Public Function MakeClone() As 多角形表現Class
        Dim w As New 多角形表現Class(角数)
        ' Base fields are copied by the base class, so the flag added here has to be copied
        ' separately on the next line.
        CopyProperties(w)
        w.Is全て直線 = Is全て直線
        Return w
    End Function

    ''' <summary>
    ''' Returns a new object and leaves Me unchanged, or Nothing when the first byte is not 1. The
    ''' record is 61 bytes: tag, point count, four Int32 vertex slots, four Int32 edge slots, flag
    ''' byte, Single angle, two Single scale values, two Single offset values, texture byte, four
    ''' colour bytes and a boolean byte.
    ''' </summary>
    Public Function fromarray(ByRef b() As Byte) As 多角形表現Class
        Dim i As Integer = 0
        Dim J As Integer = 0    '要素index
        Dim thisobj As 多角形表現Class = Nothing
        i = b(J)
        If i <> 1 Then
            Return Nothing
        End If
        J += 1
        Dim numOfPoint As Integer = b(J) : J += 1
        thisobj = New 多角形表現Class(numOfPoint)
        thisobj.頂点(0) = BitConverter.ToInt32(b, J) : J += 4

        thisobj.頂点(1) = BitConverter.ToInt32(b, J) : J += 4
        thisobj.頂点(2) = BitConverter.ToInt32(b, J) : J += 4
        If numOfPoint = 4 Then
            thisobj.頂点(3) = BitConverter.ToInt32(b, J)
        End If
        ' The fourth slot is skipped even for triangles, so every record keeps the same fixed
        ' offsets.
        J += 4
        thisobj.辺(0) = BitConverter.ToInt32(b, J) : J += 4
        thisobj.辺(1) = BitConverter.ToInt32(b, J) : J += 4
        thisobj.辺(2) = BitConverter.ToInt32(b, J) : J += 4
        If numOfPoint = 4 Then
            thisobj.辺(3) = BitConverter.ToInt32(b, J)
        End If
        J += 4
        'sort
        Dim v2(thisobj.頂点.Length - 1) As Integer
        Array.Copy(thisobj.頂点, v2, thisobj.頂点.Length)
        Array.Sort(v2)
        ' Sorting makes the key independent of vertex order: vertices 7,2,5 give "2,5,7".
        thisobj.頂点str = 多角形表裏反転Class.頂点配列toString(v2)

        Dim flag As Byte = b(J) : J += 1

        thisobj.Is表示 = False
        thisobj.IsLocked = False
        thisobj.Isテクスチャー選択中 = False
        ' Bit 1 means shown, bit 2 locked and bit 4 texture selected; any other bits are ignored.
        If (flag And &H1) > 0 Then
            thisobj.Is表示 = True
        End If

        If (flag And &H2) > 0 Then
            thisobj.IsLocked = True
        End If
        If (flag And &H4) > 0 Then
            thisobj.Isテクスチャー選択中 = True
        End If

        thisobj.uv角度 = BitConverter.ToSingle(b, J) : J += 4
        Dim p0 As System.Windows.Point = Nothing

        p0.X = BitConverter.ToSingle(b, J) : J += 4

        p0.Y = BitConverter.ToSingle(b, J) : J += 4
        thisobj.tex倍率 = p0
        p0.X = BitConverter.ToSingle(b, J) : J += 4
        p0.Y = BitConverter.ToSingle(b, J) : J += 4
        thisobj.オフセット = p0
        thisobj.テクスチャー番号 = b(J)
        J += 1
        ' 200 marks a solid colour, so larger values are clamped to it; for example, 250 becomes
        ' 200.
        If thisobj.テクスチャー番号 > 200 Then
            thisobj.テクスチャー番号 = 200
        End If
        Dim i4 As Byte = b(J) : J += 1
        Dim i3 As Byte = b(J) : J += 1
        Dim i2 As Byte = b(J) : J += 1
        Dim i1 As Byte = b(J) : J += 1
        ' The colour bytes are read in alpha, red, green, blue order.
        thisobj.テクスチャー単色 = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(i4, i3, i2, i1))
        thisobj.Is全て直線 = BitConverter.ToBoolean(b, J) : J += 1
        Return thisobj
    End Function

    Private Function 頂点ToString2() As String
        Dim j As Integer
        Dim s As String = ""
        j = 0
        For Each v In Me.頂点
            s &= v
            If j < Me.頂点.Count - 1 Then
                s &= ","
            End If
            j += 1
        Next
        Return s
    End Function

    Public Overrides Function ToString() As String
        Dim s As String = ""
        Select Case 角数
            Case 3
                s = "三角形"
            Case 4
                s = "四角形"
        End Select
        Dim j As Integer
        s &= String.Format(" 頂点:({0})", 頂点ToString2)

        j = 0
        Dim s2 As String = ""
        For Each v In Me.辺
            s2 &= v
            If j < Me.辺.Count - 1 Then
                s2 &= ","
            End If
            j += 1
        Next
        s &= String.Format(" 辺:({0})", s2)
        If Is全て直線 Then
            s &= " 直線ポリゴン"
        Else
            s &= " 曲面"
        End If
        If テクスチャー番号 >= 200 Then
            s &= String.Format(" 単色 {0}", テクスチャー単色.Color.ToString)
        Else
            ' Texture numbers are shown counting from 1, so 0 prints as Tex No.1.
            s &= String.Format(" Tex No.{0}", テクスチャー番号 + 1)
        End If
        Return s
    End Function

End Class
