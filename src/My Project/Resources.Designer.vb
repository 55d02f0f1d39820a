Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WindowsApplication1.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property grey_wash_wall() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("grey_wash_wall"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZALNOMEX_Torque_Systems_Logo___Groot2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZALNOMEX_Torque_Systems_Logo___Groot2"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
