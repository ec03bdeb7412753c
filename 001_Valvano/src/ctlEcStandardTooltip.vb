' A ToolTip preset as an information balloon, with a localizable title taken from resources.
Imports System.ComponentModel

<ToolboxBitmap("ctlEcStandardTooltip")> _
Public Class ctlEcStandardTooltip
    Inherits System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Redeclared so the title is marked localizable for the designer; it reads and writes the base
    ''' property.
    ''' </summary>
    <Localizable(True)> _
    Public Overloads Property ToolTipTitle() As String
        Get
            Return MyBase.ToolTipTitle
        End Get
        Set(ByVal value As String)
            MyBase.ToolTipTitle = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        SetDefaults()
    End Sub

    Public Sub New(ByVal cont As IContainer)
        MyBase.New(cont)
        SetDefaults()
    End Sub
    Private Sub SetDefaults()
        ' Set before the other delays because assigning AutomaticDelay also recalculates
        ' AutoPopDelay, InitialDelay and ReshowDelay, which the next lines then override.
        AutomaticDelay = 500
        AutoPopDelay = 32000
        InitialDelay = 500
        IsBalloon = True
        ReshowDelay = 100
        ToolTipIcon = Windows.Forms.ToolTipIcon.Info
        ToolTipTitle = My.Resources.Resources.strInfoAgg
    End Sub
End Class
