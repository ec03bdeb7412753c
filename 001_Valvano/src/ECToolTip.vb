' Draws an owner-drawn rectangular tooltip with a vertical white-to-light-gray gradient, an
' optional 24-pixel icon at the top left, and a colored title beside the icon above the body text.
' The Popup handler sizes the tooltip first, and the Draw handler then paints into those bounds.
' Both handlers use the same 5-pixel margin, 24-pixel icon size and fonts built from the
' associated control's font name at 12 and 9 points, so the measured layout matches the painted
' one.
Imports System.Drawing.Drawing2D

Public Class ECToolTip
    Inherits System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Image drawn at the top left on every Draw, scaled to 24x24; when Nothing, the space is still
    ''' reserved by the layout.
    ''' </summary>
    Private mobjTootTipIcon As Image = Nothing
    ''' <summary>
    ''' Ottiene o imposta l'icona della tooltip da una immagine
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.Category("EcDati"), _
        System.ComponentModel.Description("Ottiene o imposta l'icona della tooltip da una immagine")> _
            Public Property EcTootTipIcon() As Image
        Get

            Return mobjTootTipIcon
        End Get
        Set(ByVal value As Image)
            mobjTootTipIcon = value

        End Set
    End Property

    ''' <SUMMARY>
    ''' Ottiene o imposta il colore del titolo della tooltip
    ''' </SUMMARY>
    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.Category("EcDati"), _
        System.ComponentModel.Description("Ottiene o imposta il colore del titolo della tooltip")> _
        Public Property EcTootTipTitleColor() As Color
        Get

            Return mobjColor
        End Get
        Set(ByVal value As Color)
            mobjColor = value
        End Set
    End Property
    ''' <summary>
    ''' Title color, defaulting to the system tooltip text color; only the title uses it, while the
    ''' body is drawn with SystemBrushes.InfoText.
    ''' </summary>
    Private mobjColor As Color = SystemColors.InfoText


    Public Sub New()
        ' Draw only fires when OwnerDraw is True, so the custom painting depends on this setting.
        MyBase.OwnerDraw = True
        MyBase.IsBalloon = False
    End Sub

    ''' <summary>
    ''' The setter discards its value, so callers going through this type cannot switch balloon mode
    ''' back on.
    ''' </summary>
    Public Overloads Property IsBalloon() As Boolean
        Get
            Return MyBase.IsBalloon
        End Get
        Set(ByVal value As Boolean)


        End Set
    End Property

    ''' <summary>
    ''' The setter ignores its value, so owner drawing stays on when set through this type.
    ''' </summary>
    Public Overloads Property OwnerDraw() As Boolean
        Get
            Return MyBase.OwnerDraw
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private Sub ECToolTip_Draw(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles Me.Draw
        Const cInnerBorders As Integer = 5
        Const cIconSize As Integer = 24

        ' Fills the whole area gray first, so the pixels outside the rounded path show gray
        ' corners.
        e.Graphics.Clear(Color.Gray)

        ' Disegna lo sfondo
        Dim loPath As GraphicsPath = Rect2Ballon(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width - 1, e.Bounds.Height - 1, 3)
        Dim moLinear As LinearGradientBrush
        moLinear = New LinearGradientBrush(e.Bounds, Color.White, Color.LightGray, LinearGradientMode.Vertical)
        e.Graphics.FillPath(moLinear, loPath)
        e.Graphics.DrawPath(Pens.Gray, loPath)
        moLinear.Dispose()

        ' Disegna l'icona
        If Not EcTootTipIcon Is Nothing Then
            ' The icon occupies x and y from 5 to 29 relative to the bounds.
            e.Graphics.DrawImage(EcTootTipIcon, e.Bounds.Left + cInnerBorders, e.Bounds.Top + cInnerBorders, cIconSize, cIconSize)
        End If

        ' Disegna il titolo
        Dim sf As New StringFormat
        Try
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Near
            Dim lfTooltipFont As Font = e.AssociatedControl.Font
            Dim fTitleFont As New Font(lfTooltipFont.OriginalFontName, 12, FontStyle.Regular)
            Dim fTextFont As New Font(lfTooltipFont.OriginalFontName, 9)
            Try


                Dim szTitleText As Size = TextRenderer.MeasureText(ToolTipTitle, fTitleFont)

                Using brTitle As New SolidBrush(EcTootTipTitleColor)
                    ' Vertically centers the title in the band 5 to 34: for a title measured 22
                    ' high, y = top + 5 + (29 - 22) / 2 = top + 8.5.
                    e.Graphics.DrawString(ToolTipTitle, fTitleFont, brTitle, e.Bounds.Left + cInnerBorders * 2 + cIconSize, e.Bounds.Top + cInnerBorders + (cInnerBorders + cIconSize - szTitleText.Height) / 2, sf)
                End Using
                ' Body text starts below the icon band, at left + 34 and top + 34.
                e.Graphics.DrawString(e.ToolTipText, fTextFont, SystemBrushes.InfoText, e.Bounds.Left + cInnerBorders * 2 + cIconSize, e.Bounds.Top + cInnerBorders * 2 + cIconSize)
            Finally
                fTextFont.Dispose()
                fTitleFont.Dispose()
            End Try
        Finally
            sf.Dispose()
        End Try

        loPath.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a closed path clockwise from the top edge, joining four straight edges with
    ''' quarter-circle arcs of the given radius at the corners; a radius of zero or less gives a
    ''' plain rectangle.
    ''' </summary>
    Private Function Rect2Ballon(ByVal vsngX As Single, ByVal vsngY As Single, ByVal vsngWidth As Single, ByVal vsngHeight As Single, ByVal radius As Single) As GraphicsPath
        'Creazione del GraphicsPath 
        Dim mObjGP As GraphicsPath = New GraphicsPath()
        'Se il radius è 0 o minore allora viene creato un rettangolo
        If radius <= 0.0F Then
            mObjGP.AddRectangle(New RectangleF(vsngX, vsngY, vsngWidth, vsngHeight))
        Else
            'angolo alto sinistra
            mObjGP.AddLine(vsngX + radius, vsngY, vsngX + vsngWidth - (radius * 2), vsngY)
            mObjGP.AddArc(vsngX + vsngWidth - (radius * 2), vsngY, radius * 2, radius * 2, 270, 90)
            'angolo alto destra 
            mObjGP.AddLine(vsngX + vsngWidth, vsngY + radius, vsngX + vsngWidth, vsngY + vsngHeight - (radius * 2))
            mObjGP.AddArc(vsngX + vsngWidth - (radius * 2), vsngY + vsngHeight - (radius * 2), radius * 2, radius * 2, 0, 90)
            'angolo basso destra
            mObjGP.AddLine(vsngX + vsngWidth - (radius * 2), vsngY + vsngHeight, vsngX + radius, vsngY + vsngHeight)
            mObjGP.AddArc(vsngX, vsngY + vsngHeight - (radius * 2), radius * 2, radius * 2, 90, 90)
            'angolo basso sinistra
            mObjGP.AddLine(vsngX, vsngY + vsngHeight - (radius * 2), vsngX, vsngY + radius)
            mObjGP.AddArc(vsngX, vsngY, radius * 2, radius * 2, 180, 90)
        End If
        ' CloseFigure joins the last arc back to the start of the top edge.
        mObjGP.CloseFigure()
        Return mObjGP
    End Function

    Private Sub ECToolTip_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles Me.Popup
        Dim lfTooltipFont As Font = e.AssociatedControl.Font
        Dim fTitleFont As New Font(lfTooltipFont.OriginalFontName, 12, FontStyle.Regular)
        Dim fTextFont As New Font(lfTooltipFont.OriginalFontName, 9)
        Const cInnerBorders As Integer = 5
        Const cIconSize As Integer = 24
        Try
            ' Calcola le dimensioni del titolo (nella font del titolo)

            Dim szTitleText As Size = TextRenderer.MeasureText(ToolTipTitle, fTitleFont)
            ' The title band is at least 34 pixels high so the icon and its margins fit even with
            ' a short title.
            szTitleText.Height = Math.Max(szTitleText.Height, cIconSize + 2 * cInnerBorders)

            ' Calcola le dimensioni del testo (nella font del testo)
            Dim szToolTipText As Size = TextRenderer.MeasureText(Me.GetToolTip(e.AssociatedControl), fTextFont)

            ' Calcola le dimensioni finali della tooltip
            e.ToolTipSize = New Size(cInnerBorders + cIconSize, 0) + _
                            New Size(Math.Max(szTitleText.Width, szToolTipText.Width), szTitleText.Height + szToolTipText.Height) + _
                            New Size(cInnerBorders, 3 * cInnerBorders)

        Finally
            fTextFont.Dispose()
            fTitleFont.Dispose()
        End Try
    End Sub

End Class
