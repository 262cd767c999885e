' A container control whose window carries the transparent extended style and which skips painting
' its own background; it takes no tab stop and does no automatic scaling.
Imports System.ComponentModel
Public Class TransparentPanel
    Inherits ContainerControl
    Const WS_EX_TRANSPARENT As Short = 32

    Public Sub New()
        SetStyle(ControlStyles.Opaque, True)
        UpdateStyles()
        AutoScaleMode = Windows.Forms.AutoScaleMode.None
        TabStop = False
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, UnmanagedCode:=True)> _
        Get
            Dim CP As CreateParams = MyBase.CreateParams
            ' Or keeps every base extended style and only adds the transparent bit.
            CP.ExStyle = CP.ExStyle Or WS_EX_TRANSPARENT
            Return CP
        End Get
    End Property
End Class
