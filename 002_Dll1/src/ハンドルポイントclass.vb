''' <summary>
''' Stores one handle point: a 3D position, an integer lock flag, a mark flag and an index that the
''' constructor sets to -1. Equals and GetHashCode look only at point_3D, so two handles at the same
''' position compare equal whatever their lock, mark or index. toarray packs position and lock into
''' 16 bytes, and fromarray reads that layout from the start of the given array into a new instance,
''' leaving the instance it is called on untouched. makeClone passes the same point_3D and lock flag
''' to the constructor, so index and mark start fresh. ToString writes x, y and z with two decimals,
''' each followed by a space.
''' </summary>
Public Class ハンドルポイントclass
    Implements IEquatable(Of ハンドルポイントclass)
    ''' <summary>UniqueId</summary>
    Public Property index As Integer

    Public Property point_3D As Point3DUser


    Public Property IsLocked As Integer
    Public Property Isマーク As Boolean = False
    Public Overloads Function Equals(ByVal other As ハンドルポイントclass) As Boolean Implements IEquatable(Of ハンドルポイントclass).Equals

        Return Me.point_3D.Equals(other.point_3D)
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return Me.point_3D.GetHashCode()
    End Function

    ''' <summary>
    ''' 16-byte layout: x, y and z as Single at offsets 0, 4 and 8, then IsLocked as Int32 at 12, in
    ''' this machine's byte order.
    ''' </summary>
    Public Function toarray() As Byte()
        Dim tmp = New Byte(15) {}
        Array.Copy(System.BitConverter.GetBytes(point_3D.x), 0, tmp, 0, 4)
        Array.Copy(System.BitConverter.GetBytes(point_3D.y), 0, tmp, 4, 4)
        Array.Copy(System.BitConverter.GetBytes(point_3D.z), 0, tmp, 8, 4)
        Array.Copy(System.BitConverter.GetBytes(IsLocked), 0, tmp, 12, 4)
        Return tmp
    End Function
    Public Function fromarray(byref c() as byte) As ハンドルポイントclass
        Dim fx As Single = BitConverter.ToSingle(c, 0)
        Dim fy As Single = BitConverter.ToSingle(c, 4)
        Dim fz As Single = BitConverter.ToSingle(c, 8)
        Dim iLock As Integer = BitConverter.ToInt32(c, 12)

        Dim res = new ハンドルポイントclass(New Point3DUser(fx, fy, fz), iLock)

        Return res
    End Function

    Public Sub New(p3 As Point3DUser, _IsLocked As Integer)
        Me.index = -1
        point_3D = p3
        IsLocked = _IsLocked
        Isマーク = False
    End Sub
    Public Function makeClone() As ハンドルポイントclass
        Dim res As New ハンドルポイントclass(point_3D, IsLocked)
        Return res
    End Function

    Public Overrides Function ToString() As String
        Dim r As String = ""
        r += String.Format("{0:##0.00} ", point_3D.x)
        r += String.Format("{0:##0.00} ", point_3D.y)
        r += String.Format("{0:##0.00} ", point_3D.z)
        Return r
    End Function

End Class
