Namespace My.Resources

    '''<summary>
    '''  リソース(カーソルデータ)を取り出すためのクラスです。
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WpfApp1026.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  拡大鏡カーソル(.cur)
        '''</summary>
        Friend ReadOnly Property _000zoom1() As Byte()
            Get
                Return CType(ResourceManager.GetObject("_000zoom1"), Byte())
            End Get
        End Property

        '''<summary>
        '''  スポイトカーソル(.cur)
        '''</summary>
        Friend ReadOnly Property _000spuit() As Byte()
            Get
                Return CType(ResourceManager.GetObject("_000spuit"), Byte())
            End Get
        End Property
    End Module
End Namespace
