''' <summary>
''' GP.操作モードの選択モードと塗りつぶしモード(13:多角形編集モード 14:多角形削除モード)
''' </summary>
Public Enum TB2_ListboxNo
    選択 = 14
    塗りつぶし = 13
End Enum
