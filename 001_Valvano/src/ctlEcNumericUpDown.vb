Imports System.ComponentModel

Public Class ctlEcNumericUpDown
    Inherits System.Windows.Forms.NumericUpDown

    ''' <summary>
    ''' Set in OnKeyDown and read in the following OnKeyPress.
    ''' </summary>
    Private mblnDecBtnPressed As Boolean = False
    Private mblnForcePadPointBtn2DecSep As Boolean = True

    Private mblnAllowMouseWheel As Boolean = True

    ''' <summary>
    ''' Gestisce la corretta lettura dei valori inseriti solo da tastiera numerica, in caso di tastiere diverse
    ''' forza il separatore impostato dal sistema.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If mblnForcePadPointBtn2DecSep Then
            Select Case e.KeyData
                Case Keys.Decimal
                    'Se premo il punto intercetto la pressione del pulsante affinchè non sia inserito letterlamente un punto,
                    'poiché ancora prima dell’emissione del carattere da parte della tastiera, è presente la modifica
                    'del comportamento durante l'evento key press impostando il carattere di separazione
                    'corrente sul sistema
                    mblnDecBtnPressed = True
                ' Any other key clears the flag, so '.' or ',' typed on the main keyboard passes
                ' through unchanged.
                Case Else
                    'Non pulsante di conversione premuto
                    mblnDecBtnPressed = False
            End Select
        End If
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If mblnForcePadPointBtn2DecSep Then
            Select Case e.KeyChar
                Case ","c, "."c
                    If mblnDecBtnPressed Then
                        ' KeyDown always runs before KeyPress for the same keystroke, so the flag
                        ' set there marks this character as coming from the pad key. Only the
                        ' first character of the separator is used.
                        e.KeyChar = CChar(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    End If
            End Select
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Skipping the base call also means MouseWheel handlers are never raised while the wheel
        ' is disabled.
        If AllowMouseWheel Then
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    ''' <summary>
    ''' DefaultValue(True) matches the field initializer, so the designer writes the property only
    ''' when it is False.
    ''' </summary>
    <Browsable(True), Category("EcDati"), DefaultValue(True), _
      Description("Forza la sostituzione del punto sulla pad numerica al separatore numerico decimale impostato correntemente sulla macchina")> _
    Public Property ForcePadPointBtn2DecSep() As Boolean
        Get
            Return mblnForcePadPointBtn2DecSep
        End Get
        Set(ByVal value As Boolean)
            mblnForcePadPointBtn2DecSep = value
        End Set
    End Property

    <Browsable(True), Category("EcDati"), DefaultValue(True), _
    Description("Abilita\disabilita la modifica del valore tramite la rotella del mouse")> _
    Public Property AllowMouseWheel() As Boolean
        Get
            Return mblnAllowMouseWheel
        End Get
        Set(ByVal value As Boolean)
            mblnAllowMouseWheel = value
        End Set
    End Property
End Class
