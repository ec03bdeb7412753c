' Panel that draws a border whose colour depends on whether it is disabled, highlighted or normal.
' The highlight is kept as two flags, one set through the HighLighted property and one set by the
' mouse, and the property reports either of them. Mouse enter and leave on the panel and on each
' direct child drive the mouse flag, so moving onto a child keeps the border highlighted. Each
' setter calls Invalidate so OnPaint picks up the change.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Public Class ECPanel
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Zero or less means no border is painted.
    ''' </summary>
    Private mintBorderWidth As Integer = 0
    Private mcolBorderColor As Color = Color.Black
    Private mcolDisabledBorderColor As Color = Color.Gray
    Private mcolHighLightedBorderColor As Color = Color.Black

    Private mblnHighLighted As Boolean = False
    ''' <summary>
    ''' Set only by mouse tracking. It is kept apart from mblnHighLighted so that leaving the panel
    ''' does not clear a highlight set in code.
    ''' </summary>
    Private mblnHighLightedByMouse As Boolean = False
    Private mblnHighLightOnMouseHover As Boolean = False

    <Description("Spessore del bordo"), Category("EcAspetto"), DefaultValue(0)> _
    Property BorderWidth() As Integer
        Get
            Return mintBorderWidth
        End Get
        Set(ByVal value As Integer)
            mintBorderWidth = value
            Invalidate()
        End Set
    End Property

    <Description("Colore del bordo normale"), Category("EcAspetto")> _
    Property BorderColor() As Color
        Get
            Return mcolBorderColor
        End Get
        Set(ByVal value As Color)
            mcolBorderColor = value
            Invalidate()
        End Set
    End Property

    <Description("Colore del bordo evidenziato"), Category("EcAspetto")> _
    Property HighLightedBorderColor() As Color
        Get
            Return mcolHighLightedBorderColor
        End Get
        Set(ByVal value As Color)
            mcolHighLightedBorderColor = value
            Invalidate()
        End Set
    End Property

    <Description("Colore del bordo quando il controllo è disabilitato"), Category("EcAspetto")> _
    Property DisabledBorderColor() As Color
        Get
            Return mcolDisabledBorderColor
        End Get
        Set(ByVal value As Color)
            mcolDisabledBorderColor = value
            Invalidate()
        End Set
    End Property

    <Description("Stato di evidenziazione del bordo"), Category("EcAspetto"), DefaultValue(False)> _
    Property HighLighted() As Boolean
        Get
            ' True if either code or the mouse has highlighted the border.
            Return mblnHighLighted Or mblnHighLightedByMouse
        End Get
        Set(ByVal value As Boolean)
            ' Changes only the code-set flag, so a highlight the mouse has already set stays in
            ' effect.
            mblnHighLighted = value
            Invalidate()
        End Set
    End Property

    <Description("Evidenziazione automatica del bordo al passaggio del mouse"), Category("EcAspetto"), DefaultValue(False)> _
    Property HighLightOnMouseHover() As Boolean
        Get
            Return mblnHighLightOnMouseHover
        End Get
        Set(ByVal value As Boolean)
            mblnHighLightOnMouseHover = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        If BorderWidth > 0 Then
            Dim mcolDisplayBorderColor As Color
            ' Disabled takes precedence over highlighted, which takes precedence over normal.
            If Me.Enabled = False Then
                mcolDisplayBorderColor = mcolDisabledBorderColor
            ElseIf HighLighted Then
                mcolDisplayBorderColor = HighLightedBorderColor
            Else
                mcolDisplayBorderColor = BorderColor
            End If
            Using penBorder As New Pen(mcolDisplayBorderColor, BorderWidth)
                ' The pen straddles its path, so the rectangle is inset by half the pen width.
                ' With width 4 on a 100 by 60 panel, the rectangle is drawn at 2,2 with size 96 by
                ' 56, so the stroke reaches the outer edges. An odd width of 3 truncates to an
                ' inset of 1.
                e.Graphics.DrawRectangle(penBorder, CInt(System.Math.Truncate(BorderWidth / 2)), CInt(System.Math.Truncate(BorderWidth / 2)), Me.Width - BorderWidth, Me.Height - BorderWidth)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        ' Skipped when the border is already highlighted, whether by code or by the mouse.
        If HighLightOnMouseHover And Not HighLighted Then
            mblnHighLightedByMouse = True
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' Clears only the mouse flag, so a highlight set through the property survives the leave.
        If HighLightOnMouseHover And HighLighted Then
            mblnHighLightedByMouse = False
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        ' Children cover the panel, so their enter and leave events are sent to the same logic as
        ' the panel's own.
        AddHandler e.Control.MouseEnter, AddressOf ctrls_MouseEnter
        AddHandler e.Control.MouseLeave, AddressOf ctrls_MouseLeave
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)
        ' Detaches the handlers so a removed control no longer changes this panel's highlight.
        RemoveHandler e.Control.MouseEnter, AddressOf ctrls_MouseEnter
        RemoveHandler e.Control.MouseLeave, AddressOf ctrls_MouseLeave
    End Sub

    Private Sub ctrls_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If HighLightOnMouseHover And Not HighLighted Then
            mblnHighLightedByMouse = True
            Invalidate()
        End If
    End Sub

    Private Sub ctrls_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If HighLightOnMouseHover And HighLighted Then
            mblnHighLightedByMouse = False
            Invalidate()
        End If
    End Sub
End Class
