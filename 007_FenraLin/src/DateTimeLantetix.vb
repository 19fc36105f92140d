' Draws a date picker itself so that custom colors apply, including separate colors while
' disabled. The constructor turns on user painting and sets the disabled defaults. OnPaint then
' fills the client area, writes Text and draws a combo-box style drop-down button, using normal or
' disabled colors depending on Enabled.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms


Public Class DateTimeLantetix
    Inherits DateTimePicker

    Private _backDisabledColor As Color
    Private _foreDisabledColor As Color


    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint, True)

        _backDisabledColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        _foreDisabledColor = System.Drawing.Color.FromKnownColor(KnownColor.Black)
    End Sub


    ''' <summary>
    ''' Re-declared with Browsable(True) so the designer lists the color; get and set pass straight
    ''' through to the base control.
    ''' </summary>
    <Browsable(True)>
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property


    <Browsable(True)>
    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property


    <Category("Appearance")>
    <Description("The fore color of the component when disabled")>
    <Browsable(True)>
    Public Property ForeDisabledColor As Color
        Get
            Return _foreDisabledColor
        End Get
        Set(ByVal value As Color)
            _foreDisabledColor = value
            ' Invalidate forces a repaint, so a new disabled color shows at once.
            Me.Invalidate()
        End Set
    End Property


    <Category("Appearance")>
    <Description("The background color of the component when disabled")>
    <Browsable(True)>
    Public Property BackDisabledColor As Color
        Get
            Return _backDisabledColor
        End Get
        Set(ByVal value As Color)
            _backDisabledColor = value
            Me.Invalidate()
        End Set
    End Property


    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = Me.CreateGraphics()
        ' The drop-down button gets a fixed 17 by 16 pixel rectangle at the right edge, whatever
        ' the control's height.
        Dim g_rect As New Rectangle(Me.ClientRectangle.Width - 17, 0, 17, 16)
        Dim brush_background, brush_foreground As Brush
        Dim state As VisualStyles.ComboBoxState
        If Me.Enabled = True Then
            brush_background = New SolidBrush(Me.BackColor)
            brush_foreground = New SolidBrush(Me.ForeColor)
            state = VisualStyles.ComboBoxState.Normal
        Else
            brush_background = New SolidBrush(_backDisabledColor)
            brush_foreground = New SolidBrush(_foreDisabledColor)
            state = VisualStyles.ComboBoxState.Disabled
        End If
        g.FillRectangle(brush_background, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        ' Text is drawn at a 2-pixel top offset, with no alignment or clipping.
        g.DrawString(Me.Text, Me.Font, brush_foreground, 0, 2)
        ComboBoxRenderer.DrawDropDownButton(g, g_rect, state)
        ' The Graphics object and both brushes are created on every paint and disposed here.
        g.Dispose()
        brush_background.Dispose()
        brush_foreground.Dispose()
    End Sub


End Class
