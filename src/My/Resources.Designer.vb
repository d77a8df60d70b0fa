Imports System.Resources

Namespace My.Resources

    ''' <summary>
    ''' The program's images, from My\Resources.resx.
    ''' </summary>
    <HideModuleName()>
    Friend Module Resources

        Private resourceMan As ResourceManager

        Friend ReadOnly Property ResourceManager() As ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New ResourceManager("Teldalor.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Button_OK() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_OK"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_OK_Select() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_OK_Select"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_OK_Enter() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_OK_Enter"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Next() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Next"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Next_Select() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Next_Select"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Next_Enter() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Next_Enter"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Cancel() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Cancel"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Cancel_Select() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Cancel_Select"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Cancel_Enter() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Cancel_Enter"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_window() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_window"), Bitmap)
            End Get
        End Property

    End Module

End Namespace
