Option Strict On

Option Explicit On

Imports OpenTK.Graphics.OpenGL
Imports OpenTK
Imports OpenTK.Graphics

Imports System.IO.Compression

'!!!! 作成中に変更(サプライズ)!!!!
Partial Public Class GP

    '(GUI上の)メインウィンドウ
    ''' <summary>roamingフォルダー名_元 = vendor.example\ぷりスカ2</summary>
    Public Const roamingフォルダー名_元 As String = "vendor.example\ぷりスカ2"

    'テクスチャ―ユニット数
    Public Const OpenGL_最大テクスチャー数限界値 As Integer = 64

    ''' <summary>
    ''' The F suffix makes the literal a Single, so under Option Strict On it assigns to this Single
    ''' constant without an explicit narrowing conversion from Double.
    ''' </summary>
    Public Const PerspectiveFovy初期値 As Single = 1.245F  'パースペクティブの視野角

End Class
