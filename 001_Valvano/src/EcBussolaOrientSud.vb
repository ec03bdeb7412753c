' Draws a compass picture whose orientation follows the Gamma angle, given in degrees from south.
' Setting Gamma stores the value and invalidates the control. OnPaint then maps the angle to one
' of a set of bitmaps, spaced in 15-degree steps, held in My.Resources. The picture is chosen from
' the rounded absolute angle, and the sign decides which way the compass turns: positive angles
' subtract from 270 and negative ones add to it. On every paint the 97x104 image is drawn centred
' in the client area.
Imports System.ComponentModel

Public Class EcBussolaOrientSud
    ''' <summary>
    ''' Backing field for Gamma; OnPaint reads it through the property into a local of the same
    ''' name.
    ''' </summary>
    Dim mdblGamma As Double = 0
    ''' <summary>
    ''' The size stays fixed at 97x104 to match the compass bitmaps, and only its Location is
    ''' recomputed on each paint.
    ''' </summary>
    Dim mobjImgRect As New Rectangle(New Point(0, 0), New Size(97, 104))

    <Description("Orientamento rispetto al sud, in gradi"), _
    Category("EcProperties")> _
    Public Property Gamma() As Double
        Get
            Return mdblGamma
        End Get
        Set(ByVal value As Double)
            mdblGamma = value
            ' Forces a repaint so the compass picture is chosen again for the new angle.
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The base paint runs first so the compass image is drawn on top of it.
        MyBase.OnPaint(e)
        Try
            Dim mblnNegativo As Boolean = False
            ' This local shadows the field, so making it positive below leaves the stored Gamma,
            ' and the sign the caller set, unchanged.
            Dim mdblGamma As Double = Gamma
            Dim mobjBmp As Image = Nothing

            'Possono arrivare gamma negativi, non si capisce cosa rappresentino
            'In ogni caso considiamo solo valori positivi assumendo che, per convenzione,
            'gli angoli siano positivi sia verso ovest che verso est, conta espliciatare
            'l'angolo verso ovest
            If mdblGamma < 0 Then
                mblnNegativo = True
                mdblGamma = mdblGamma * -1
            End If
            ' Each band is 15 degrees wide and centred on a multiple of 15, and rounding to a
            ' whole number makes the bands meet without gaps. For example, Gamma = 30 falls in 21
            ' To 35 and shows bussola240 (270 - 30), while Gamma = -30 shows bussola300 (270 +
            ' 30). Halves round to even, so 5.5 goes to the 6 To 20 band but 20.5 stays in it.
            Select Case Math.Round(mdblGamma)
                Case 0 To 5
                    mobjBmp = My.Resources.Bussola270
                Case 6 To 20
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola285
                    Else
                        mobjBmp = My.Resources.bussola255
                    End If

                Case 21 To 35
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola300
                    Else
                        mobjBmp = My.Resources.bussola240
                    End If

                Case 36 To 50
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola315
                    Else
                        mobjBmp = My.Resources.bussola225
                    End If
                Case 51 To 65
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola330
                    Else
                        mobjBmp = My.Resources.bussola210
                    End If
                Case 66 To 80
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola345
                    Else
                        mobjBmp = My.Resources.bussola195
                    End If
                Case 81 To 95
                    If mblnNegativo Then
                        ' Adding 90 to 270 completes the turn, so the negative side wraps round to
                        ' the 0 picture.
                        mobjBmp = My.Resources.bussola0
                    Else
                        mobjBmp = My.Resources.bussola180
                    End If
                Case 96 To 110
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola15
                    Else
                        mobjBmp = My.Resources.bussola165
                    End If
                Case 111 To 125
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola30
                    Else
                        mobjBmp = My.Resources.bussola150
                    End If
                Case 126 To 140
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola45
                    Else
                        mobjBmp = My.Resources.bussola135
                    End If
                Case 141 To 155
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola60
                    Else
                        mobjBmp = My.Resources.bussola120
                    End If
                Case 156 To 170
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola75
                    Else
                        mobjBmp = My.Resources.bussola105
                    End If
                Case 171 To 185
                    ' At 180 degrees the two directions meet, so the sign makes no difference to
                    ' the picture.
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola90
                    Else
                        mobjBmp = My.Resources.bussola90
                    End If
                Case 186 To 200
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola105
                    Else
                        mobjBmp = My.Resources.bussola75
                    End If
                Case 201 To 215
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola120
                    Else
                        mobjBmp = My.Resources.bussola60
                    End If
                Case 216 To 230
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola135
                    Else
                        mobjBmp = My.Resources.bussola45
                    End If
                Case 231 To 245
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola150
                    Else
                        mobjBmp = My.Resources.bussola30
                    End If
                Case 246 To 260
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola165
                    Else
                        mobjBmp = My.Resources.bussola15
                    End If
                Case 261 To 275
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola180
                    Else
                        mobjBmp = My.Resources.bussola0
                    End If
                Case 276 To 290
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola195
                    Else
                        mobjBmp = My.Resources.bussola345
                    End If
                Case 291 To 305
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola210
                    Else
                        mobjBmp = My.Resources.bussola330
                    End If
                Case 306 To 320
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola225
                    Else
                        mobjBmp = My.Resources.bussola315
                    End If
                Case 321 To 335
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola240
                    Else
                        mobjBmp = My.Resources.bussola300
                    End If
                Case 336 To 350
                    If mblnNegativo Then
                        mobjBmp = My.Resources.bussola255
                    Else
                        mobjBmp = My.Resources.bussola285
                    End If
                ' Covers rounded angles from 351 upward with the same picture as 0 To 5. Angles
                ' are not reduced modulo 360, so 375 also lands here rather than in the 6 To 20
                ' band.
                Case Else
                    mobjBmp = My.Resources.Bussola270
            End Select
            ' Centres the 97x104 image. For a 200x150 control, (200-97)/2 = 51.5 rounds to 52 and
            ' (150-104)/2 = 23, giving the point (52, 23).
            mobjImgRect.Location = New Point(CInt((Me.ClientRectangle.Width - mobjImgRect.Width) / 2), CInt((Me.ClientRectangle.Height - mobjImgRect.Height) / 2))
            e.Graphics.DrawImage(mobjBmp, mobjImgRect)
            ' The bitmap is released right after drawing, and the next paint fetches it again from
            ' My.Resources.
            mobjBmp.Dispose()
        Catch ex As Exception

        End Try

    End Sub
End Class
