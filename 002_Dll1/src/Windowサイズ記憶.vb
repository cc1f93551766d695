''' <summary>
''' Holds a window rectangle (left, top, width, height) plus an integer and a string attribute, and
''' ToString writes all six in that order as one comma-separated line. The constructors taking four,
''' five or six integers fill more fields in turn, and any field not given stays at 0 or Nothing.
''' The Double constructor turns NaN into 0 and rounds with CInt, so 10.5 becomes 10 and 11.5
''' becomes 12. A window built from 10, 20, 300 and 200 prints as 10,20,300,200,0, with an empty
''' last field.
''' </summary>
Public Class Windowサイズ記憶
    Public Property left As Integer
    Public Property top As Integer
    Public Property width As Integer
    Public Property height As Integer
    Public Property attrib1 As Integer

    Public Property attrib2 As String

    Public Overrides Function ToString() As String
        Dim s As String = String.Format("{0},{1},{2},{3},{4},{5}",
                                 left, top, width, height, attrib1, attrib2)
        Return s
    End Function

    Public Sub New(l As Integer, t As Integer, w As Integer, h As Integer)
        left = l : top = t : width = w : height = h
    End Sub
    Public Sub New(l As Integer, t As Integer, w As Integer, h As Integer, p As Integer)
        If Double.IsNaN(l) Then l = 0
        If Double.IsNaN(t) Then t = 0
        If Double.IsNaN(w) Then w = 0
        If Double.IsNaN(h) Then h = 0
        left = l : top = t : width = w : height = h : attrib1 = p
    End Sub
    Public Sub New(l As Integer, t As Integer, w As Integer, h As Integer, p As Integer, ByRef s As String)
        If Double.IsNaN(l) Then l = 0
        If Double.IsNaN(t) Then t = 0
        If Double.IsNaN(w) Then w = 0
        If Double.IsNaN(h) Then h = 0
        left = l : top = t : width = w : height = h : attrib1 = p : attrib2 = s
    End Sub
    Public Sub New(l As Double, t As Double, w As Double, h As Double)
        If Double.IsNaN(l) Then l = 0
        If Double.IsNaN(t) Then t = 0
        If Double.IsNaN(w) Then w = 0
        If Double.IsNaN(h) Then h = 0
        left = CInt(l) : top = CInt(t) : width = CInt(w) : height = CInt(h)
    End Sub

End Class
