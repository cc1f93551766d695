' Saves the viewer's camera state held in GP to comma-separated save strings and restores it from
' them. There are two layouts: an older one of 28 numbers (v1) and a newer one of 23 fields (v2),
' which also carries maker, name and comment text. Both writers first call save(), which copies
' GP's camera, light, direction vectors, zoom, sliders and ortho flag into private shared snapshot
' fields, and then format those fields. The readers go the other way: they push parsed values
' straight into GP and the main window sliders, reset the zoom to 1 and apply it, and run 視点移動
' last.
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL

Public Class アプリ保存情報
    ''' <summary>
    ''' These text fields are carried only by the v2 layout, and the v2 writer removes their commas.
    ''' </summary>
    Public Shared Property Is商品 As Boolean = False
    Public Shared Property maker As String = ""
    Public Shared Property name As String = ""
    Public Shared Property comment As String = ""

    Private Shared Property _Isデーター改変 As Boolean = False
    Public Shared Property Isデーター改変 As Boolean
        Get
            Return _Isデーター改変
        End Get
        Set(value As Boolean)
            _Isデーター改変 = value
        End Set
    End Property

    ''' <summary>
    ''' These hold the snapshot taken by save(); only the writers read them, so they keep old values
    ''' until save() runs again.
    ''' </summary>
    Private Shared Property 水平方向ベクトル As Point3DUser
    Private Shared Property 垂直方向ベクトル As Point3DUser
    Private Shared Property Camera位置 As Point3DUser
    Private Shared Property 注視点 As Point3DUser
    Private Shared Property 光源位置 As Point3DUser
    Private Shared Property pan As System.Windows.Point
    Private Shared Property 表示倍率 As Single

    Private Shared Property slider_原点回転Value As Single   '揺さぶる カメラ 前後左右
    Private Shared Property slider_CamX_value As Single
    Private Shared Property slider_CamY_value As Single
    Private Shared Property slider_fovy As Single
    Private Shared Property IsOrtho As Boolean

    Public Shared Sub save()
        Camera位置 = GP.カメラ位置
        注視点 = GP.注視点
        光源位置 = GP.光源位置
        水平方向ベクトル = GP.水平方向ベクトル
        垂直方向ベクトル = GP.垂直方向ベクトル
        表示倍率 = GP.表示倍率
        slider_原点回転Value = CSng(GP.MainW_sli_揺さぶり回転.Value)
        slider_CamX_value = CSng(GP.Mainw_sli_CamX.Value)
        slider_CamY_value = CSng(GP.Mainw_sli_CamY.Value)
        slider_fovy = CSng(GP.MainW_sli_fovy.Value)
        IsOrtho = GP.MainW_CB_IsOrtho.IsChecked.Value
        pan = GP.pan
    End Sub

    ''' <summary>
    ''' Accepts only a string of exactly 28 comma-separated numbers; a wrong count, or any field
    ''' that fails Single.TryParse, leaves GP unchanged. The fields map as セーブ用文字列化v1 writes them:
    ''' 0-2 camera, 6-8 horizontal vector, 9-11 vertical vector, 21 shake slider, 23 and 24 camera
    ''' X/Y sliders, 25 and 26 pan. Fields 3-5, 12-20, 22 and 27 are parsed but not used.
    ''' </summary>
    Public Shared Sub セーブ用文字列解析v1(s0 As String)
        Dim s1 As String = ""
        If s0 Is Nothing Then Exit Sub
        Dim sp0 = s0.Split(","c)
        Dim p5 As Single
        Dim st As New List(Of Single)
        If sp0.Length <> 28 Then Exit Sub
        For Each s1 In sp0
            If Single.TryParse(s1, p5) = True Then
                st.Add(p5)
            Else
                Exit Sub
            End If
        Next
        GP.表示倍率 = 1
        GP.カメラ位置 = New Point3DUser(st(0), st(1), st(2))
        ' The gaze point is always reset to the origin instead of being read from fields 3-5.
        GP.注視点 = New Point3DUser(0, 0, 0)
        ' This call comes after カメラ位置 and 注視点 are replaced, so it runs against the loaded values.
        GP.ズーム時距離初期値 = GP.カメラ距離()
        GP.水平方向ベクトル = New Point3DUser(st(6), st(7), st(8))
        GP.垂直方向ベクトル = New Point3DUser(st(9), st(10), st(11))
        GP.pan = New System.Windows.Point(st(25), st(26))
        ' Each slider and its matching stored value are written while
        ' MainW_Disable_slider_ValueChanged is True, and the flag is cleared again before 視点移動
        ' runs.
        GP.MainW_Disable_slider_ValueChanged = True
        GP.MainW_sli_揺さぶり回転.Value = st(21) : GP.MainW_slider_揺さぶり回転v = st(21)
        GP.Mainw_sli_CamX.Value = st(23) : GP.MainW_カメラ左右角度old = st(23)
        GP.Mainw_sli_CamY.Value = st(24) : GP.MainW_カメラ上下角度old = st(24)
        GP.表示倍率反映()
        GP.MainW_Disable_slider_ValueChanged = False
        GP.視点移動()
    End Sub

    ''' <summary>
    ''' This parse is used by the v2 reader and is lenient: an unparseable field becomes 0 and the
    ''' load continues, unlike v1.
    ''' </summary>
    Private Shared Function sngparse(ByRef s As String) As Single
        Dim p5 As Single
        If Single.TryParse(s, p5) = True Then
            Return p5
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Reads the ortho flag as showBoolean writes it: CInt(True) is -1 in Visual Basic, so any
    ''' negative integer means True, and 0, a positive number or non-numeric text means False.
    ''' </summary>
    Private Shared Function boolparse(ByRef s As String) As Boolean
        Dim value As Integer
        If Integer.TryParse(s, value) = True Then
            If value < 0 Then Return True Else Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Needs exactly 23 fields, laid out as セーブ用文字列化v2 writes them: 0-2 text, 3-5 camera, 6-8
    ''' light, 9-14 the two direction vectors, 15-17 the shake and camera X/Y sliders, 18 fovy, 19
    ''' ortho, 20-21 pan. Field 22, the saved zoom, is not used, because the zoom is reset to 1.
    ''' </summary>
    Public Shared Sub 文字列解析v2(s1() As String)
        If s1.Length <> 23 Then Exit Sub
        maker = s1(0)
        name = s1(1)
        comment = s1(2)
        GP.カメラ位置 = New Point3DUser(sngparse(s1(3)), sngparse(s1(4)), sngparse(s1(5)))
        GP.光源位置 = New Point3DUser(sngparse(s1(6)), sngparse(s1(7)), sngparse(s1(8)))
        GP.ズーム時距離初期値 = GP.カメラ距離()
        GP.水平方向ベクトル = New Point3DUser(sngparse(s1(9)), sngparse(s1(10)), sngparse(s1(11)))
        GP.垂直方向ベクトル = New Point3DUser(sngparse(s1(12)), sngparse(s1(13)), sngparse(s1(14)))
        GP.MainW_Disable_slider_ValueChanged = True
        GP.MainW_sli_揺さぶり回転.Value = sngparse(s1(15)) : GP.MainW_slider_揺さぶり回転v = sngparse(s1(15))
        GP.Mainw_sli_CamX.Value = sngparse(s1(16)) : GP.MainW_カメラ左右角度old = sngparse(s1(16))
        GP.Mainw_sli_CamY.Value = sngparse(s1(17)) : GP.MainW_カメラ上下角度old = sngparse(s1(17))
        GP.MainW_CB_IsOrtho.IsChecked = boolparse(s1(19))
        GP.pan = New System.Windows.Point(sngparse(s1(20)), sngparse(s1(21)))
        GP.表示倍率 = 1
        GP.表示倍率反映()
        GP.MainW_Disable_slider_ValueChanged = False
        ' Unlike the other sliders, the fovy slider is set only after the flag has been cleared.
        GP.MainW_sli_fovy.Value = sngparse(s1(18))
        GP.視点移動()
    End Sub

    ''' <summary>
    ''' Builds 23 fields: three text fields, four vectors at four decimals, four slider values at
    ''' two decimals, the ortho flag, pan and zoom. Commas are removed from the shared maker, name
    ''' and comment properties themselves, so a name of a,b is both saved and kept as ab; this keeps
    ''' the field count that 文字列解析v2 checks.
    ''' </summary>
    Public Shared Function セーブ用文字列化v2() As String
        Dim s1 As String = ""
        save()
        maker = maker.Replace(",", "")
        name = name.Replace(",", "")
        comment = comment.Replace(",", "")
        s1 += maker & ","
        s1 += name & ","
        s1 += comment & ","
        s1 += showVector3D4(Camera位置) & ","
        s1 += showVector3D4(光源位置) & ","
        s1 += showVector3D4(水平方向ベクトル) & ","
        s1 += showVector3D4(垂直方向ベクトル) & ","

        s1 += String.Format("{0:0.00},", slider_原点回転Value)    '揺さぶる カメラ 前後左右
        s1 += String.Format("{0:0.00},", slider_CamX_value)
        s1 += String.Format("{0:0.00},", slider_CamY_value)
        s1 += String.Format("{0:0.00},", slider_fovy)
        s1 += showBoolean(IsOrtho) & ","
        s1 += showVector2D2(pan) & ","

        s1 += String.Format("{0:0.00}", GP.表示倍率)
        Return s1
    End Function

    ''' <summary>
    ''' Builds the 28-number v1 layout. The three zero vectors and the zero after the shake value
    ''' fill slots that セーブ用文字列解析v1 skips, and the gaze point is written even though that reader
    ''' replaces it with the origin.
    ''' </summary>
    Public Shared Function セーブ用文字列化v1() As String
        Dim s1 As String = ""
        save()

        s1 += showVector3D4(Camera位置) & ","
        s1 += showVector3D4(注視点) & ","
        s1 += showVector3D4(水平方向ベクトル) & ","
        s1 += showVector3D4(垂直方向ベクトル) & ","
        s1 += showVector3D4(New Point3DUser(0, 0, 0)) & ","
        s1 += showVector3D4(New Point3DUser(0, 0, 0)) & ","
        s1 += showVector3D4(New Point3DUser(0, 0, 0)) & ","

        s1 += String.Format("{0:0.00},", slider_原点回転Value)    '揺さぶる カメラ 前後左右
        s1 += String.Format("{0:0.00},", 0)
        s1 += String.Format("{0:0.00},", slider_CamX_value)
        s1 += String.Format("{0:0.00},", slider_CamY_value)
        s1 += showVector2D2(pan) & ","

        s1 += String.Format("{0:0.00}", GP.表示倍率)
        Return s1
    End Function

    ''' <summary>
    ''' True is written as -1 and False as 0.
    ''' </summary>
    Public Shared Function showBoolean(b As Boolean) As String
        Return CInt(b).ToString
    End Function

    ''' <summary>
    ''' Produces a labelled display form such as X1.00 , Y-2.50 , Z0.00; the save strings use
    ''' showVector3D4 instead.
    ''' </summary>
    Public Shared Function showVector3D(v3 As Point3DUser) As String
        Dim s As String = ""
        s += String.Format("X{0:##0.00}", v3.x) & " , "
        s += String.Format("Y{0:##0.00}", v3.y) & " , "
        s += String.Format("Z{0:##0.00}", v3.z)
        Return s
    End Function

    ''' <summary>
    ''' Writes each component with four decimals, joined by commas, so one vector fills three fields
    ''' of a save string.
    ''' </summary>
    Public Shared Function showVector3D4(v3 As Point3DUser) As String
        Dim s As String = ""
        s += String.Format("{0:0.0000}", v3.x) & ","
        s += String.Format("{0:0.0000}", v3.y) & ","
        s += String.Format("{0:0.0000}", v3.z)
        Return s
    End Function

    ''' <summary>
    ''' Writes each component with two decimals; it is used for pan, which fills two fields.
    ''' </summary>
    Public Shared Function showVector2D2(po As System.Windows.Point) As String
        Dim s As String = ""
        s += String.Format("{0:0.00}", po.X) & ","
        s += String.Format("{0:0.00}", po.Y)
        Return s
    End Function

End Class
