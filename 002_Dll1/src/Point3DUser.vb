' Stores 3D points as float coordinates plus copies scaled by 1000 and rounded to integers, which
' equality and hashing use. It also projects points to 2D window coordinates through a shared
' view-projection matrix and viewport. Callers set uprojectLIB's shared properties before
' projecting: GLuProjectD multiplies the homogeneous point, divides by w, maps the result into the
' viewport and flips Y, and _2D投影 then adds a pan offset. A handle wrapper packs a point into 12
' bytes and back, and a helper converts integer arrays to and from comma-separated text.
Imports System.Runtime.InteropServices
Imports System.IO.Pipes
Imports OpenTK
Imports System.Text
Public Class Point3DUser
    Implements IEquatable(Of Point3DUser)

    ''' <summary>
    ''' Times 1000 this is about 2.097e9, just under Integer.MaxValue, so coordinates up to this
    ''' bound scale without CInt overflow.
    ''' </summary>
    Private Const int_limit = 2097151.9990234375
    Public Property x As Single
    Public Property y As Single
    Public Property z As Single


    ''' <summary>
    ''' Equals and GetHashCode compare only these, so points that round to the same thousandth are
    ''' equal.
    ''' </summary>
    Public Property xInt As Integer
    Public Property yInt As Integer
    Public Property zInt As Integer

    Public Overloads Function Equals(ByVal other As Point3DUser) As Boolean _
        Implements IEquatable(Of Point3DUser).Equals
        If xInt = other.xInt AndAlso yInt = other.yInt AndAlso zInt = other.zInt Then
            Return True
        Else
            Return False
        End If
    End Function ' Equals

    Public Overrides Function GetHashCode() As Integer

        ' Uses the low 16 bits of each integer coordinate, so equal points always hash alike.
        Dim hashxy As Integer = (xInt And &HFFFF) << (16 + (yInt And &HFFFF))
        Dim hashz As Integer = (zInt And &HFFFF)

        Return hashxy Xor hashz
    End Function ' GetHashCode

    Public Sub New(_x As Single, _y As Single, _z As Single)
        Me.x = _x
        Me.y = _y
        Me.z = _z
        ' CInt rounds half to even: 0.0625 scales to 62.5 and becomes 62.
        xInt = CInt(If(_x > int_limit, int_limit, _x * 1000))
        yInt = CInt(If(_y > int_limit, int_limit, _y * 1000))
        zInt = CInt(If(_z > int_limit, int_limit, _z * 1000))

    End Sub
    Public Function convertto() As System.Windows.Media.Media3D.Point3D
        Return New System.Windows.Media.Media3D.Point3D(x, y, z)
    End Function
    ''' <summary>
    ''' Returns a new point of approximately unit length from OpenTK's fast normalization and leaves
    ''' this point unchanged.
    ''' </summary>
    Public Function normalizeFast() As Point3DUser
        Dim v3a As New Vector3(x, y, z)

        v3a.NormalizeFast()
        Return New Point3DUser(v3a.X, v3a.Y, v3a.Z)

    End Function


    Public Function makeClone() As Point3DUser
        Return New Point3DUser(x, y, z)
    End Function
    ''' <summary>
    ''' Declared with Overloads rather than Overrides, so it runs only when called through a
    ''' Point3DUser reference.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return String.Format("{0:F4},{1:F4},{2:F4}", x, y, z)
    End Function


End Class
Public Class uprojectLIB
    ''' <summary>
    ''' Shared state that GLuProjectD reads. The viewport holds x, y, width and height at indices 0
    ''' to 3.
    ''' </summary>
    Public Shared Property Mat4__viewProjection As Matrix4 = Matrix4.Identity
    Public Shared Property Mat4__Viewport As Integer() = New Integer(3) {}

    Public Shared Function _2D投影(po3 As Point3DUser, _pan As System.Windows.Point) As System.Windows.Point
        Dim po_GL As System.Windows.Point = Dll_1.uprojectLIB.GLuProjectD(po3.x, po3.y, po3.z)


        ' Pan is measured in half-viewport units: pan X 1 on an 800-wide viewport shifts the point
        ' 400 pixels, and positive pan Y moves it up.
        Return New System.Windows.Point(po_GL.X + _pan.X * Mat4__Viewport(2) / 2.0, po_GL.Y - _pan.Y * Mat4__Viewport(3) / 2.0)
    End Function

    Public Shared Function Isゼロ近傍(si As Single) As Boolean

        If Math.Abs(si) < 10 ^ -7 Then
            Return True
        Else

            Return False
        End If
    End Function


    ''' <summary>
    ''' Treats B as a row vector times A, so each output component sums down one column of A.
    ''' </summary>
    Public Shared Function mult_matrix43a(A As Matrix4, B As Single()) As Single()


        Dim ox As Single
        Dim oy As Single
        Dim oz As Single
        Dim ow As Single

        ox = A.M11 * B(0) + A.M21 * B(1) + A.M31 * B(2) + A.M41 * B(3)
        oy = A.M12 * B(0) + A.M22 * B(1) + A.M32 * B(2) + A.M42 * B(3)
        oz = A.M13 * B(0) + A.M23 * B(1) + A.M33 * B(2) + A.M43 * B(3)
        ow = A.M14 * B(0) + A.M24 * B(1) + A.M34 * B(2) + A.M44 * B(3)

        Return New Single() {ox, oy, oz, ow}
    End Function

    ''' <summary>
    ''' Multiplies M3 by A as a column vector, so out(i) is the sum over j of M3.Mij times A(j).
    ''' </summary>
    Public Shared Function mult_matrix_vec31(ByRef M3 As Matrix3, A As Single()) As Single()


        Dim vec3(2) As Single
        vec3(0) = A(0) * M3.M11 + A(1) * M3.M12 + A(2) * M3.M13
        vec3(1) = A(0) * M3.M21 + A(1) * M3.M22 + A(2) * M3.M23
        vec3(2) = A(0) * M3.M31 + A(1) * M3.M32 + A(2) * M3.M33
        Return vec3
    End Function
    Public Shared Function GLuProjectD(wldX As Single, wldY As Single, wldZ As Single) As System.Windows.Point

        Dim in_vec4(3) As Single


        in_vec4(0) = wldX
        in_vec4(1) = wldY
        in_vec4(2) = wldZ
        in_vec4(3) = 1.0
        Dim out_vec4 As Single() = mult_matrix43a(Mat4__viewProjection, in_vec4)
        ' Returns (-1, -1) instead of dividing by a near-zero w.
        If Isゼロ近傍(out_vec4(3)) Then
            Return New System.Windows.Point(-1, -1)
        End If

        out_vec4(0) /= out_vec4(3)
        out_vec4(1) /= out_vec4(3)
        out_vec4(2) /= out_vec4(3)

        Dim winX, winY As Single
        ' Maps NDC -1..1 onto the viewport: with viewport (0, 0, 800, 600), NDC x 0 gives winX
        ' 400.
        winX = Mat4__Viewport(0) + Mat4__Viewport(2) * (out_vec4(0) + 1) / 2
        winY = Mat4__Viewport(1) + Mat4__Viewport(3) * (out_vec4(1) + 1) / 2

        ' Makes Y grow downward from the top of the viewport.
        winY = Mat4__Viewport(3) - winY
        Return New System.Windows.Point(winX, winY)

    End Function
End Class
Public Class 円形ハンドルポイント管理_0
    Public Property point3D As Point3DUser

    Public Sub New(v As Point3DUser)
        point3D = v

    End Sub


    ''' <summary>
    ''' Writes x, y and z as 4-byte singles at offsets 0, 4 and 8, in the layout that fromarray
    ''' reads.
    ''' </summary>
    Public Function toarray() As Byte()
        Dim c(11) As Byte
        Array.Copy(BitConverter.GetBytes(point3D.x), 0, c, 0, 4)
        Array.Copy(BitConverter.GetBytes(point3D.y), 0, c, 4, 4)
        Array.Copy(BitConverter.GetBytes(point3D.z), 0, c, 8, 4)
        Return c
    End Function

    ''' <summary>
    ''' Returns a new wrapper and leaves this instance unused. c needs at least 12 bytes or ToSingle
    ''' throws.
    ''' </summary>
    Public Function fromarray(ByRef c As Byte()) As 円形ハンドルポイント管理_0

        Dim a As Single = BitConverter.ToSingle(c, 0)
        Dim b As Single = BitConverter.ToSingle(c, 4)
        Dim cc As Single = BitConverter.ToSingle(c, 8)
        Return New 円形ハンドルポイント管理_0(New Point3DUser(a, b, cc))

    End Function


End Class
Public Class 除外多角形処理Class
    ''' <summary>
    ''' {3,7,9} gives "3,7,9", and an empty array gives an empty string.
    ''' </summary>
    Public Shared Function 頂点配列文字列化(ByRef c1() As Integer) As String

        Dim sout1 As String = ""
        Dim ic As Integer = 0
        For Each v In c1
            sout1 &= v.ToString()
            If ic < c1.Length - 1 Then sout1 &= ","
            ic += 1
        Next

        Return sout1

    End Function
    ''' <summary>
    ''' Trims the caller's string, since s is ByRef. Entries that fail to parse are dropped, so "3,
    ''' x,,7" gives {3,7}.
    ''' </summary>
    Public Shared Function 頂点配列作成(ByRef s As String) As Integer()
        Dim a1 As New List(Of Integer)
        s = s.Trim()

        Dim i As Integer
        For Each 項目 As String In s.Split(","c)
            If Integer.TryParse(項目, i) Then
                a1.Add(i)
            End If
        Next
        Return a1.ToArray()
    End Function


End Class
