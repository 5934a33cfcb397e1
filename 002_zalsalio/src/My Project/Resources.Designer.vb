Namespace My.Resources

    ''' <summary>
    ''' The project's images, read from My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("zalsalio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property NavalContestLogger() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavalContestLogger"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FNARS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FNARS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property log3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("log3"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
