''' <summary>
''' Holds one save record: maker, name and content strings, a view-state string, lists of 2D line
''' records and handle-point records, and excluded polygons kept as strings. L2D copies the start,
''' end and control-point indices and both type values of a 線2D_class. HP takes a Point3D from the
''' handle point and stores IsLocked in an Integer. Both have parameterless constructors, so a
''' record can be created empty and filled property by property. myStopWatch is a shared timing log.
''' init restarts the watch and clears the list. Each check appends a label, the running sum of
''' elapsed ticks divided by 50, and the elapsed milliseconds. Dispサーマリー prints the log and stops
''' the watch.
''' </summary>
Public Class ぷりスカ保存用10
    Public Property maker As String = ""
    Public Property name As String = ""
    Public Property content As String = ""
    Public Property view保存情報 As String
    Public Class L2D
        Public Property tp1 As Integer
        Public Property tp2 As Integer
        Public Property qix As Integer
        Public Property cix As Integer
        Public Property zix As Integer
        Public Sub New()

        End Sub
        Public Sub New(ByRef k0 As 線2D_class)
            qix = k0.起点Index
            zix = k0.終点Index
            cix = k0.制御点Index
            tp1 = k0.type1
            tp2 = k0.type2
        End Sub
    End Class
    Public Property 線2D As New List(Of L2D)
    Public Class HP
        Public Property p3 As Media3D.Point3D

        Public Property tp As Integer
        Public Property ch As Integer
        Public Sub New()

        End Sub
        Public Sub New(ByRef k0 As ハンドルポイントclass)
            p3 = k0.point_3D.convertto
            ch = k0.IsLocked
        End Sub
    End Class
    Public Property po3D As New List(Of HP)

    Public Property 除外多角形 As New List(Of String)

End Class

Public Class myStopWatch

    Public Shared Property sw1 As Stopwatch = Stopwatch.StartNew()

    Public Shared Property 累計 As Long

    Public Sub New()
        init()
    End Sub

    Public Shared Property サーマリー As New List(Of String)

    Public Shared Sub init()

        sw1 = Stopwatch.StartNew()
        sw1.Reset()

        累計 = 0
        サーマリー.Clear()
        sw1.Start()

    End Sub

    Public Shared Sub check(ByVal st As String)
        Dim s As Double
        s = sw1.ElapsedTicks / 50
        累計 += s
        サーマリー.Add(st & "  " & 累計 & "　50T  " & sw1.ElapsedMilliseconds & "mS")
    End Sub

    Public Shared Sub Dispサーマリー(ByVal s As String)
        Dim i As Integer = 0
        For Each s In サーマリー
            Debug.Print("→" & i.ToString & " " & s)
            i += 1
        Next s

        Debug.Print(" ■　経過時間　" & sw1.ElapsedMilliseconds & "mS")
        sw1.Stop()
    End Sub

    Public Shared Function get経過時間() As String
        Return String.Format("{0}mS", sw1.ElapsedMilliseconds)
    End Function

End Class
