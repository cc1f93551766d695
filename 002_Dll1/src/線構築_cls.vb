Public Class 線構築_cls
    ''' <summary>
    ''' 線チューブ化で変わる部分のundoRedoClass.addNewのモード(0:点 2:線 4:多角形)
    ''' </summary>
    Public Enum 処理種別
        太さを変更 = 0
        Tubeを拡大縮小 = 2
        回転 = 4
    End Enum
End Class
