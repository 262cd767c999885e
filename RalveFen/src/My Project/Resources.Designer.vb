Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the program's own resources (My Project\Resources.resx).
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RalveFen.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ManagerIcon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ManagerIcon", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Internet() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Internet", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property GreenCheck() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("GreenCheck", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property GreenCheck16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GreenCheck16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
