Namespace My.Resources

    ''' <summary>The pictures in My/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RenmeVo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BigCircleBall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BigCircleBall"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Symbol_Refresh_2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Refresh_2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SecurityLock() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SecurityLock"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Blue_Indicator() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Blue_Indicator"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
