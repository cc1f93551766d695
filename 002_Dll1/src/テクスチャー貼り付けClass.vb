' Loads user-registered images into OpenGL textures. init allocates the texture names and one
' aspect-ratio slot per texture. It then reads a Shift_JIS registry file from the roaming folder,
' records each valid line in GP.登録テクスチャー, and uploads that line's image through setupTexture.
' setupTexture converts the image to RGBA bytes, folds transparency and brightness into the alpha
' channel, stores the aspect ratio and uploads the pixels with repeat wrapping. comp1 orders the
' registry tuples by texture number.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Text
Imports System.IO
Imports OpenTK.Graphics.OpenGL

Public Class テクスチャー貼り付けClass
    Public Shared Property textures_縦横比率 As New List(Of Single)
    Public Shared texturesArr() As Integer

    Public Shared Sub init()

        ' Each call appends another ratio per texture slot, defaulting to 1.
        For a As Integer = 0 To GP.OpenGL_最大テクスチャー数 - 1
            textures_縦横比率.Add(1.0F)
        Next
        ReDim texturesArr(GP.OpenGL_最大テクスチャー数 - 1)
        GL.GenTextures(GP.OpenGL_最大テクスチャー数, texturesArr)

        ' Returns before the registry is read whenever the first generated texture name is above
        ' 1.
        If texturesArr(0) > 1 Then Return

        GP.登録テクスチャー.Clear()
        Dim en As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim fs As String = GP.roamingフォルダー名 & GP.textures情報txt
        If File.Exists(fs) Then

            Dim str() As String = File.ReadAllLines(fs, en) '全行読込（改行考慮）
            Dim hs As New HashSet(Of Integer) 'Key リスト
            For Each stl As String In str 'すべての行を読む
                stl = stl.Trim
                If stl = "" Then Continue For
                ' Each line has the form number,path,transparency flag,brightness. Lines with any
                ' other field count are ignored.
                Dim sa() As String = stl.Split(","c)
                If sa.Length <> 4 Then Continue For

                Dim i1, i2 As Integer, Is透過有効 As Boolean, f3 As Single

                If Integer.TryParse(sa(0), i1) = False Then i1 = 0
                ' An unparsable number becomes 0 and is rejected, so only texture numbers 1 to the
                ' maximum minus 1 are taken from the file.
                If i1 < 1 OrElse i1 > GP.OpenGL_最大テクスチャー数 - 1 Then Continue For 'テクスチャー値は　1以上

                ' The first line for a given number wins; later duplicates are skipped.
                If hs.Contains(i1) = True Then Continue For 'key重複があればcontinue
                hs.Add(i1)
                If Integer.TryParse(sa(2), i2) = False Then i2 = 0
                ' Any nonzero flag turns on black-as-transparent. An unparsable brightness becomes
                ' 0.
                If i2 = 0 Then Is透過有効 = False Else Is透過有効 = True
                If Single.TryParse(sa(3), f3) = False Then f3 = 0
                GP.登録テクスチャー.Add(Tuple.Create(i1, sa(1), Is透過有効, f3))

                setupTexture(i1, sa(1), Is透過有効, f3)

            Next stl
        End If

        If GP.登録テクスチャー.Count > 0 Then GP.選択中テクスチャー = 1

        If GP.背景画像TB IsNot Nothing Then
            GP.背景画像TB.背景テクスチャー番号表示()
        End If

    End Sub

    Public Shared Sub setupTexture(ByVal 登録テクスチャー番号 As Integer, ByVal fs As String, ByVal Is透過有効 As Boolean, ByVal 輝度 As Single)

        Dim imgHeight As Integer
        Dim imgWidth As Integer
        Dim img縦横比 As Single
        Dim 画像 As BitmapImage = Nothing

        ' Brightness is capped only from above. It scales the alpha values written further down.
        If 輝度 > 1.0F Then 輝度 = 1.0F

        If File.Exists(fs) = False Then Return ' 消失された
        ' A missing file or an out-of-range number returns early and leaves the texture as it was.
        If 登録テクスチャー番号 < 1 OrElse 登録テクスチャー番号 >= GP.OpenGL_最大テクスチャー数 Then Return

        Dim IS透過png As Boolean = False
        If Path.GetExtension(fs).ToLower = ".png" Then IS透過png = True

        Try
            画像 = New BitmapImage(New Uri(fs))
        Catch ex As Exception
            Return
        End Try
        imgHeight = 画像.PixelHeight
        imgWidth = 画像.PixelWidth
        If imgWidth = 0 Then Return
        img縦横比 = imgHeight / imgWidth 'テクスチャーの写真の縦横長さ比　初期状態

        ' The resized width and height only shape the stored aspect ratio. The upload below still
        ' uses the bitmap's own pixel size.
        If 画像.Height >= Forms.Screen.PrimaryScreen.Bounds.Height Then '縮小率の決定
            imgHeight = Forms.Screen.PrimaryScreen.Bounds.Height
            imgWidth = imgHeight / img縦横比
        End If
        If 画像.Width >= Forms.Screen.PrimaryScreen.Bounds.Width Then
            imgWidth = Forms.Screen.PrimaryScreen.Bounds.Width '縮小不可ならhd日画面にあわせる
            imgHeight = imgWidth * img縦横比
        End If
        ' Rounds the width up to a multiple of 8 and rescales the height. For example, a 1001 x
        ' 751 image has ratio 0.75025; the width becomes 8*(125+1)=1008, the height 756, and the
        ' stored ratio 0.75.
        If imgWidth Mod 8 <> 0 Then
            imgWidth = 8 * (Int(imgWidth / 8) + 1)
            imgHeight = imgWidth * img縦横比
        End If
        img縦横比 = imgHeight / imgWidth 'テクスチャーの写真の縦横長さ比　再計算値　8の倍数になっている

        ' The slot index is the texture number minus one, so texture 1 uses entry 0.
        textures_縦横比率(登録テクスチャー番号 - 1) = img縦横比

        'テクスチャーの読み込み
        Dim BF2 As New FormatConvertedBitmap(画像, Media.PixelFormats.Bgra32, Nothing, 0.0)
        Dim BF2width As Integer = BF2.PixelWidth
        Dim BF2Height As Integer = BF2.PixelHeight
        Dim BF2Stride As Integer = BF2width * 4
        Dim pixels124b(BF2Stride * BF2Height - 1) As Byte '画像の大きさ全体BGRA
        BF2.CopyPixels(pixels124b, BF2Stride, 0) 'bitmap信号をbyte[]へ　全体の画素Byte[]ができる　１行毎Stride  1画素4バイト
        BF2 = Nothing

        Dim pixels2b(BF2width * BF2Height * 4 - 1) As Byte ' opentk データー

        Dim i As Integer = 0

        ' Swaps each pixel from BGRA to the RGBA order that TexImage2D is told to expect.
        For i2 As Integer = 0 To pixels124b.Length - 1 Step 4
            Dim b1 As Byte = pixels124b(i2 + 0)
            Dim g1 As Byte = pixels124b(i2 + 1)
            Dim r1 As Byte = pixels124b(i2 + 2)
            Dim a1 As Byte = pixels124b(i2 + 3)

            pixels2b(i + 0) = r1
            pixels2b(i + 1) = g1
            pixels2b(i + 2) = b1
            pixels2b(i + 3) = a1

            ' PNG files keep their alpha, scaled by brightness. Other formats have their alpha
            ' replaced: pure black becomes fully transparent when the flag is set, and every other
            ' pixel gets brightness times 255, so 0.5 gives 128.
            If IS透過png = True Then
                pixels2b(i + 3) *= 輝度
            Else
                If Is透過有効 AndAlso r1 = 0 AndAlso g1 = 0 AndAlso b1 = 0 Then
                    pixels2b(i + 3) = 0 '透過ならa0
                Else
                    pixels2b(i + 3) = 輝度 * 255 '実質不透明
                End If
            End If
            i += 4
        Next

        ' Selects this texture through the GP helpers; the TexImage2D and parameter calls below
        ' apply to whatever texture is bound.
        GP.ActiveTexture(登録テクスチャー番号)
        GP.BindTexture(登録テクスチャー番号)

        GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgba, BF2width, BF2Height, 0, PixelFormat.Rgba, PixelType.UnsignedByte, pixels2b)
        GL.GenerateMipmap(GenerateMipmapTarget.Texture2D)
        GL.TexParameterI(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, New Integer() {TextureMagFilter.Nearest})
        GL.TexParameterI(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, New Integer() {TextureMinFilter.Nearest})
        ' Repeat wrapping makes texture coordinates outside 0 to 1 tile the image.
        GL.TexParameterI(TextureTarget.Texture2D, TextureParameterName.TextureWrapS, New Integer() {TextureWrapMode.Repeat})
        GL.TexParameterI(TextureTarget.Texture2D, TextureParameterName.TextureWrapT, New Integer() {TextureWrapMode.Repeat})

        If 画像 IsNot Nothing Then 画像 = Nothing
    End Sub
    ''' <summary>
    ''' Compares registry tuples by texture number, for use with List.Sort.
    ''' </summary>
    Public Shared comp1 As Comparison(Of Tuple(Of Integer, String, Boolean, Single)) = Function(a As Tuple(Of Integer, String, Boolean, Single), b As Tuple(Of Integer, String, Boolean, Single)) a.Item1.CompareTo(b.Item1)

End Class
