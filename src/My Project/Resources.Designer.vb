Namespace My.Resources

    ''' <summary>The project's own resources, from My Project/Resources.resx.</summary>
    Friend Module Resources
        Private pResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If pResourceManager Is Nothing Then pResourceManager = New Global.System.Resources.ResourceManager("JK_WZ_PW.Resources", GetType(Resources).Assembly)
                Return pResourceManager
            End Get
        End Property

        Friend ReadOnly Property Puste_16x16 As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Puste_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
