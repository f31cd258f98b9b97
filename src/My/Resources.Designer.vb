Namespace My.Resources

    ''' <summary>
    ''' The icons of My/Resources.resx: the tray icon is iconab (blue) while a queue waits and
    ''' iconav (green) once it is downloaded.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ReloadMe.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property iconab() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("iconab"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property iconav() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("iconav"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
