Namespace My.Resources

    ''' <summary>
    ''' The plug-in's resources, read from Resources.resx.
    ''' </summary>
    <HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("J2_CD_OPOS_PI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The plug-in's logo: a blank placeholder image.
        ''' </summary>
        Friend ReadOnly Property J2_CD_OPOS() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("J2_CD_OPOS"), Bitmap)
            End Get
        End Property

    End Module

End Namespace
