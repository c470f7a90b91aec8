Namespace My.Resources

    ''' <summary>
    ''' The program's images (Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_Import_RO_MilaFen.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Uwaga_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Uwaga_24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property STOPY_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("STOPY_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_ZIELONA_32x32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_ZIELONA_32x32"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_CZERWONA_32x32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_CZERWONA_32x32"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zapisz_do_Optimy_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zapisz_do_Optimy_24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZAPISZ_OK() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZAPISZ_OK"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Dodaj_Knt_24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Dodaj_Knt_24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
