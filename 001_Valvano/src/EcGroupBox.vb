Imports System.ComponentModel

Public Class EcGroupBox
    Inherits GroupBox

    ''' <summary>
    ''' Icon bounds and click target in client coordinates; moving it moves both.
    ''' </summary>
    Private mrectClick As New Rectangle(2, 2, 9, 9)
    ''' <summary>
    ''' True means folded; OnPaint then draws Piu, otherwise Meno.
    ''' </summary>
    Private mblnPiu As Boolean = False
    Private mintExpandedHeight As Integer
    Private mintCollapsedHeight As Integer = 15
    Private mblnShowCollapseBtn As Boolean = True

    Public Event Collapsed(ByVal sender As EcGroupBox, ByVal e As EventArgs)
    Public Event Expanded(ByVal sender As EcGroupBox, ByVal e As EventArgs)

    <Description("Se true, visualizza il pulsante in alto a sx che permette all'utente di aprire e chiudere il controllo"), _
    Category("EcAspetto")> _
    Public Property ShowCollapseBtn() As Boolean
        Get
            Return mblnShowCollapseBtn
        End Get
        Set(ByVal value As Boolean)
            mblnShowCollapseBtn = value
        End Set
    End Property

    <Description("Ottiene o imposta l'altezza del controllo quando è chiuso"), _
    Category("EcAspetto")> _
    Public Property CollapsedHeight() As Integer
        Get
            Return mintCollapsedHeight
        End Get
        Set(ByVal Value As Integer)
            ' Not applied to a box already folded until it is folded again.
            mintCollapsedHeight = Value
        End Set
    End Property


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If Not mblnShowCollapseBtn Then Exit Sub
        If mblnPiu = True Then
            e.Graphics.DrawImage(My.Resources.Piu, mrectClick)
        Else
            e.Graphics.DrawImage(My.Resources.Meno, mrectClick)
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        If mblnShowCollapseBtn AndAlso mrectClick.Contains(e.X, e.Y) Then
            mblnPiu = Not mblnPiu
            If mblnPiu = True Then
                ' Kept so unfolding restores the height the box had when folded.
                mintExpandedHeight = Me.Height
                Me.Height = mintCollapsedHeight
                RaiseEvent Collapsed(Me, New System.EventArgs)
            Else
                Me.Height = mintExpandedHeight
                RaiseEvent Expanded(Me, New System.EventArgs)
            End If
        End If
        MyBase.OnMouseClick(e)
    End Sub

    Public Sub Expand()
        ' Saved only while open, so a repeated Collapse never stores the folded height as the open
        ' one.
        If mblnPiu = False Then mintExpandedHeight = Me.Height
        mblnPiu = False
        Me.Height = mintExpandedHeight
        ' Raised even when the box was already open.
        RaiseEvent Expanded(Me, New System.EventArgs)
    End Sub

    Public Sub Collapse()
        If mblnPiu = False Then mintExpandedHeight = Me.Height
        mblnPiu = True
        Me.Height = mintCollapsedHeight
        RaiseEvent Collapsed(Me, New System.EventArgs)
    End Sub


End Class
