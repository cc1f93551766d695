' Represents a triangle or a quad by its vertex indices. 頂点 keeps the order the indices were given
' in, and a sorted copy serves as the element's identity. Two elements are equal when they have
' the same vertex count and the same sorted indices, so rotated or reversed orders of the same
' vertices match. GetHashCode reads only the sorted copy and the count, so elements that compare
' equal also hash alike in a HashSet or Dictionary.
Option Strict On
Option Explicit On

Imports System.Windows.Media.Media3D

Public Class 多角形要素001
    Implements IEquatable(Of 多角形要素001)
    Public Sub New(ByVal _i0 As Integer, ByVal _i1 As Integer, ByVal _i2 As Integer, ByVal _i3 As Integer)
        頂点sorted = New Integer(3) {}
        頂点 = New Integer() {_i0, _i1, _i2, _i3}
        Array.Copy(頂点, 頂点sorted, 4)
        ' Sorting the copy is what makes equality ignore order: (5,2,9) and (9,5,2) both store
        ' 2,5,9.
        Array.Sort(Of Integer)(頂点sorted)
    End Sub
    Public Sub New(ByVal _i0 As Integer, ByVal _i1 As Integer, ByVal _i2 As Integer)
        頂点sorted = New Integer(2) {}
        頂点 = New Integer() {_i0, _i1, _i2}
        Array.Copy(頂点, 頂点sorted, 3)
        Array.Sort(Of Integer)(頂点sorted)
    End Sub

    Public Property 頂点 As Integer()

    Private Property 頂点sorted As Integer()

    Public Overloads Function Equals(ByVal other As 多角形要素001) As Boolean Implements IEquatable(Of 多角形要素001).Equals

        If other Is Nothing Then
            Return False
        End If

        Dim O As 多角形要素001 = other
        ' A triangle never equals a quad, even when they share vertices.
        If 頂点.Length = 3 AndAlso O.頂点.Length = 3 Then
            If 頂点sorted(0) = O.頂点sorted(0) AndAlso 頂点sorted(1) = O.頂点sorted(1) AndAlso 頂点sorted(2) = O.頂点sorted(2) Then Return True
        End If
        If 頂点.Length = 4 AndAlso O.頂点.Length = 4 Then
            If 頂点sorted(0) = O.頂点sorted(0) AndAlso 頂点sorted(1) = O.頂点sorted(1) AndAlso 頂点sorted(2) = O.頂点sorted(2) AndAlso 頂点sorted(3) = O.頂点sorted(3) Then Return True
        End If
        Return False
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        If obj Is Nothing OrElse Me.GetType IsNot obj.GetType() Then
            Return False
        End If
        Return Me.Equals(DirectCast(obj, 多角形要素001))
    End Function

    ''' <summary>
    ''' Returns the internal sorted array itself, so any change made by the caller alters this
    ''' element's equality and hash.
    ''' </summary>
    Public Function intArr2() As Integer()
        Return 頂点sorted
    End Function

    ''' <summary>
    ''' Builds a key such as "2,5,9" or "2,5,9,11" from the sorted indices.
    ''' </summary>
    Public Function intArr2str() As String
        Dim s As String = String.Format("{0},{1},{2}", 頂点sorted(0), 頂点sorted(1), 頂点sorted(2))
        If 頂点.Length = 4 Then
            s &= String.Format(",{0}", 頂点sorted(3))
        End If
        Return s
    End Function


    Public Overrides Function GetHashCode() As Integer
        Dim i4 As Integer = 0
        ' For a triangle the fourth term stays 0.
        If 頂点.Length = 4 Then i4 = 頂点sorted(3)
        Dim i1 As Integer = (頂点sorted(0) And 65535) << 16 + (頂点sorted(1) And 65535)
        Dim i2 As Integer = (頂点sorted(2) And 16777215) << 4 + (i4 And 16777215)
        Dim i3 As Integer = i1 Xor i2
        Return i3
    End Function


End Class
