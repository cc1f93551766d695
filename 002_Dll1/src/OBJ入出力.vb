Imports System.Globalization

''' <summary>
''' 3Dファイルの入出力(.objの三角形の読み込み)
''' </summary>
Public Class OBJ入出力

    ''' <summary>
    ''' Holds one triangle's three corners. readOBJ stores the vertex objects from its list, so
    ''' triangles cut from one face share the same corner-0 instance.
    ''' </summary>
    Public Structure 三角形Structure
        Public point0 As Point3DUser
        Public point1 As Point3DUser
        Public point2 As Point3DUser
    End Structure

    ''' <summary>
    ''' Shared by all callers. Each readOBJ call clears it first, so a missing file leaves it empty.
    ''' </summary>
    Public Shared Property 三角形配列 As New List(Of 三角形Structure)

    ''' <summary>
    ''' .objの頂点(v)と面(f)を読み、面を三角形に分けて三角形配列に入れる(4角以上は扇形に分割)
    ''' </summary>
    Public Shared Sub readOBJ(path As String)
        三角形配列.Clear()
        If Not IO.File.Exists(path) Then Exit Sub
        Dim 頂点 As New List(Of Point3DUser)
        For Each line In IO.File.ReadAllLines(path)
            Dim s = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' Lines with fewer than four tokens are skipped. This drops faces with two corners and
            ' vertex lines lacking z.
            If s.Length < 4 Then Continue For
            If s(0) = "v" Then
                頂点.Add(New Point3DUser(Single.Parse(s(1), CultureInfo.InvariantCulture), Single.Parse(s(2), CultureInfo.InvariantCulture), Single.Parse(s(3), CultureInfo.InvariantCulture)))
            ElseIf s(0) = "f" Then
                '"f 1/1/1 2/2/2 3/3/3" の最初の数が頂点番号(1から、負数は後ろから)
                Dim idx As New List(Of Integer)
                For i = 1 To s.Length - 1
                    Dim n = Integer.Parse(s(i).Split("/"c)(0))
                    ' Converts to zero-based: index 1 becomes 0, and -1 becomes Count-1, the last
                    ' vertex read so far.
                    idx.Add(If(n < 0, 頂点.Count + n, n - 1))
                Next
                ' Fan split: corners a,b,c,d give (a,b,c) and (a,c,d), while three corners give
                ' one triangle.
                For i = 1 To idx.Count - 2
                    三角形配列.Add(New 三角形Structure With {.point0 = 頂点(idx(0)), .point1 = 頂点(idx(i)), .point2 = 頂点(idx(i + 1))})
                Next
            End If
        Next
    End Sub
End Class
