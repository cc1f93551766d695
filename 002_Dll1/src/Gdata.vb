Public Class Gdata
    ''' <summary>
    ''' undoRedoClass.addNewのモード(2:線)
    ''' </summary>
    Public Enum EventNo
        BLK選択 = 2
    End Enum
End Class
