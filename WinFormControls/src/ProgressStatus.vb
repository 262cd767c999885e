''' <summary>
''' A status bar that shows a progress bar inside one of its panels, the one whose index
''' setProgressBar holds (-1 for none).
''' </summary>
Public Class ProgressStatus
    Inherits StatusBar

    Private m_ProgressBar As New ProgressBar
    Private m_PanelIndex As Integer = -1

    Public Sub New()
        MyBase.New()
        m_ProgressBar.Visible = False
        Me.Controls.Add(m_ProgressBar)
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property progressBar() As ProgressBar
        Get
            Return m_ProgressBar
        End Get
    End Property

    <System.ComponentModel.DefaultValue(-1)> _
    Public Property setProgressBar() As Integer
        Get
            Return m_PanelIndex
        End Get
        Set(ByVal value As Integer)
            m_PanelIndex = value
            PlaceProgressBar()
        End Set
    End Property

    ''' <summary>
    ''' Lays the bar over its panel; panels are laid out left to right at their widths.
    ''' </summary>
    Private Sub PlaceProgressBar()
        If m_PanelIndex < 0 OrElse m_PanelIndex >= Me.Panels.Count OrElse Not Me.ShowPanels Then
            m_ProgressBar.Visible = False
            Return
        End If
        Dim left As Integer = 0
        For i As Integer = 0 To m_PanelIndex - 1
            left += Me.Panels(i).Width
        Next
        m_ProgressBar.SetBounds(left + 2, 2, Math.Max(0, Me.Panels(m_PanelIndex).Width - 4), Math.Max(0, Me.Height - 4))
        m_ProgressBar.Visible = True
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        PlaceProgressBar()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        PlaceProgressBar()
    End Sub
End Class
