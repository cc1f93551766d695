''' <summary>
''' Declares the choices for polygon kind, editing mode, and 2D line shape and role.
''' </summary>
Public Enum Enum多角形種別

    三角形
    四角形
    Lips型

End Enum
Public Enum 操作モードType

    ノーマル
    ''' <summary>
    ''' 削除予定だが、ユーザーからリクエストがあるまでは残しておく
    ''' </summary>
    直線追加
    ベジエ曲線追加


End Enum
Public Enum 線2DType1
    ベジエ
    直線
End Enum
Public Enum 線2DType2
    通常
    補助線
End Enum
