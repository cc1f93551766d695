''' <summary>
''' undoRedoClass.addNewのモード(0:点 2:線 4:多角形)
''' </summary>
Public Enum UndoRedoKind
    点移動 = 0
    新規線追加 = 2
    新規線追加除外多角形 = 4
End Enum
