Namespace My.Resources

    ''' <summary>
    ''' The add-in's resources in My Project\Resources.resx: the ribbon button images.
    ''' </summary>
    Friend Module Resources

        Private ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("ExcelResx.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property ResourceResx() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ResourceResx"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
