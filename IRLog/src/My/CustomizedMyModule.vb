Option Strict On
Option Explicit On
Option Infer On

Namespace My

    ''' <summary>
    ''' The program's one cApp, which modMain signs in through and the forms share.
    ''' </summary>
    <HideModuleName()>
    Module CustomizedMyModule
        Private WithEvents m_GarvadorApp As New GARVADOR.WindowsForms.cApp
        Public ReadOnly Property GarvadorApp() As GARVADOR.WindowsForms.cApp
            Get
                Return m_GarvadorApp
            End Get
        End Property
    End Module

End Namespace
