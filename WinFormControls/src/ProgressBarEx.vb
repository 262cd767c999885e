' A ProgressBar that draws itself and keeps its own Long range and value, alongside the base
' Integer range. The Minimum, Maximum and Value setters clamp the shadow fields, copy them into
' the base properties using Mod Integer.MaxValue, and then invalidate. OnPaint uses only the
' shadow fields to draw an optional visual-style track, a solid or gradient fill and centered
' text. Value invalidates just the strip between the old and new fill widths, so its width math
' must stay the same as OnPaint's.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ProgressBarEx
    Inherits ProgressBar


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub

    Private m_sText As String = String.Empty
    Private m_Color As Color = Color.Blue
    Private m_ColorGradientStart As Color = Color.LightBlue
    Private m_ColorGradientStop As Color = Color.DarkBlue
    Private m_TextColor As Color = Color.AliceBlue

    ''' <summary>
    ''' These three fields, not the base properties, are what painting and the public getters use;
    ''' the setters keep m_min &lt;= m_Val &lt;= m_max.
    ''' </summary>
    Private m_min As Long = 0
    Private m_max As Long = 100
    Private m_Val As Long = 0

    Public Property Minimum() As Long
        Get
            Return m_min
        End Get
        Set(ByVal Value As Long)
            ' A negative minimum becomes 0, and a minimum above the maximum raises the maximum to
            ' match, so min=150 with max=100 gives the range 150..150.
            If Value < 0 Then
                m_min = 0
            ElseIf Value > m_max Then
                m_min = Value
                m_max = Value
            Else
                m_min = Value
            End If
            If m_Val < m_min Then m_Val = m_min
            ' Mod folds the Long into the Integer range the base class accepts, so this is exact
            ' only below Integer.MaxValue.
            MyBase.Minimum = m_min Mod Integer.MaxValue
            Invalidate()
        End Set
    End Property

    Public Property Maximum() As Long
        Get
            Return m_max
        End Get
        Set(ByVal Value As Long)
            ' Unlike the Minimum setter, there is no check for negatives here, so a negative
            ' maximum pulls m_min below zero too.
            If Value < m_min Then
                m_min = Value
            End If
            m_max = Value
            If m_Val > m_max Then m_Val = m_max
            MyBase.Maximum = m_max Mod Integer.MaxValue
            Invalidate()
        End Set
    End Property

    Public Property Value() As Long
        Get
            Return m_Val
        End Get
        Set(ByVal Value As Long)
            ' The previous value is kept so the old fill width can be recomputed for the partial
            ' invalidation below.
            Dim oValue As Long = m_Val
            If Value < m_min Then
                m_Val = m_min
            ElseIf Value > m_max Then
                m_Val = m_max
            Else
                m_Val = Value
            End If
            ' After the Mod, the result is clamped into the base Minimum..Maximum, because
            ' ProgressBar rejects a Value outside its own range.
            MyBase.Value = CInt(Math.Min(Math.Max(m_Val Mod Integer.MaxValue, CLng(MyBase.Minimum)), CLng(MyBase.Maximum)))
            Dim rectNew As Rectangle = ClientRectangle
            Dim rectOld As Rectangle = ClientRectangle
            Dim percent As Decimal
            ' An empty range, where min equals max, draws no fill instead of dividing by zero.
            If (m_max - m_min) = 0 Then
                percent = 0
            Else
                ' For example, with min 0, max 200, value 50 and a client width of 400, percent is
                ' 0.25 and the fill is 100 pixels wide.
                percent = (m_Val - m_min) / (m_max - m_min)
            End If

            rectNew.Width = Convert.ToInt32(Decimal.Multiply(rectNew.Width, percent))
            If (m_max - m_min) = 0 Then
                percent = 0
            Else
                percent = (oValue - m_min) / (m_max - m_min)
            End If

            rectOld.Width = Convert.ToInt32(Decimal.Multiply(rectOld.Width, percent))
            Dim updateRect As New Rectangle
            ' The strip covers only the pixels whose fill changes, so going from 100 to 160 pixels
            ' gives X=100 and Width=60, whether the bar grows or shrinks.
            If rectNew.Width > rectOld.Width Then
                updateRect.X = rectOld.Size.Width
                updateRect.Width = rectNew.Width - rectOld.Width
            Else
                updateRect.X = rectNew.Size.Width
                updateRect.Width = rectOld.Width - rectNew.Width
            End If
            ' Y stays 0 and the full control height is used, so the strip spans the bar
            ' vertically.
            updateRect.Height = Height
            Invalidate(updateRect)
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("If true, ProgressBar will be drawn with a gradient.")> _
    Public Property UseGradient() As Boolean
        Get
            Return m_bGradient
        End Get
        Set(ByVal Value As Boolean)
            m_bGradient = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("If set, the text will be drawn in the center of the ProgressBar.")> _
    Public Overrides Property Text() As String
        Get
            Return m_sText
        End Get
        Set(ByVal Value As String)
            m_sText = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The font used to render the value of Text.")> _
    Public Overrides Property Font() As Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Drawing.Font)
            MyBase.Font = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The color used for the progress bar itself.")> _
    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal Value As Color)
            m_Color = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The start color used for the gradient progress bar, if UseGradient is True.")> _
    Public Property GradientStartColor() As Color
        Get
            Return m_ColorGradientStart
        End Get
        Set(ByVal Value As Color)
            m_ColorGradientStart = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The stop color used for the gradient progress bar, if UseGradient is True.")> _
    Public Property GradientStopColor() As Color
        Get
            Return m_ColorGradientStop
        End Get
        Set(ByVal Value As Color)
            m_ColorGradientStop = Value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The color used for the overlayed Text.")> _
    Public Property TextColor() As Color
        Get
            Return m_TextColor
        End Get
        Set(ByVal Value As Color)
            m_TextColor = Value
            Invalidate()
        End Set
    End Property

    Private m_bGradient As Boolean = False

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' This fill width uses the same percent formula as the Value setter, so the partially
        ' invalidated strip matches what is drawn here.
        Dim fillRectangle As Rectangle = ClientRectangle
        Dim percent As Decimal
        If (m_max - m_min) = 0 Then
            percent = 0.00
        Else
            percent = (m_Val - m_min) / (m_max - m_min)
        End If
        fillRectangle.Width = Convert.ToInt32(Decimal.Multiply(fillRectangle.Width, percent))
        ' The track background is drawn only when visual styles are active, before the fill so the
        ' fill sits on top.
        If System.Windows.Forms.Application.RenderWithVisualStyles = True Then System.Windows.Forms.ProgressBarRenderer.DrawHorizontalBar(g, ClientRectangle)
        If UseGradient = True Then
            ' The gradient spans the whole client rectangle at 90 degrees, so the color changes
            ' from top to bottom and does not depend on fill width; the triangular blend peaks at
            ' the stop color 80% of the way down.
            Dim brush As New LinearGradientBrush(ClientRectangle, m_ColorGradientStart, m_ColorGradientStop, 90.0F)
            brush.SetBlendTriangularShape(0.8F)
            g.FillRectangle(brush, fillRectangle)
            brush.Dispose()
        Else
            Dim brush As New SolidBrush(m_Color)
            g.FillRectangle(brush, fillRectangle)
            brush.Dispose()
        End If
        ' Text is drawn only when it is non-empty, on top of the fill.
        If Me.Text <> Nothing AndAlso Me.Text <> String.Empty Then

            Dim brush As New SolidBrush(TextColor)
            Dim StrF As New StringFormat
            StrF.Alignment = StringAlignment.Center
            StrF.LineAlignment = StringAlignment.Center
            ' The text is centered on the whole control, not on the filled part, so it stays put
            ' as the value changes.
            g.DrawString(Me.Text, Me.Font, brush, CType(ClientRectangle, RectangleF), StrF)
            brush.Dispose()
            brush = Nothing
            StrF.Dispose()
            StrF = Nothing
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' The whole control is repainted after a size change, since every fill width depends on
        ' the client width.
        MyBase.OnResize(e)
        Invalidate()
    End Sub

End Class
