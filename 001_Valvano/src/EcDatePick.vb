' Wraps a date picker and an optional validity check box in a bordered user control, so that a
' date can be marked as absent. The check box state alone drives Checked and NullDate, and decides
' whether Value reports the picker's MinDate as a null marker. When the check box is hidden, the
' date always counts as set. Change events from the picker and the check box are re-raised as the
' control's own ValueChanged, CheckedChanged and NullDateChanged.
Option Strict On
Option Explicit On

Imports System.ComponentModel

<System.Reflection.Obfuscation(exclude:=True, ApplyToMembers:=True)> _
Public Class EcDatePick
    Inherits System.Windows.Forms.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Event NullDateChanged As EventHandler
    Public Event CheckedChanged As EventHandler
    Public Event ValueChanged As EventHandler

#Region " Constructors Summary "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Properties Summary "

    Public Property HighLighted() As Boolean
        Get
            Return pnlBordo.HighLighted
        End Get
        Set(ByVal Value As Boolean)
            pnlBordo.HighLighted = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Padding is set to the same width so the inner controls stay inside the drawn border; for
    ''' example, a width of 3 leaves 3 pixels on each side.
    ''' </summary>
    Public Property BorderWidth() As Integer
        Get
            Return pnlBordo.BorderWidth
        End Get
        Set(ByVal Value As Integer)
            pnlBordo.BorderWidth = Value
            pnlBordo.Padding = New Padding(Value)
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' NullDate is the inverse of Checked; with the check box hidden the getter reports False
    ''' whatever the box holds, though the setter still writes to the box.
    ''' </summary>
    Public Property NullDate() As Boolean
        Get
            If Me.ShowCheckBox Then
                Return Not chkValid.Checked
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            chkValid.Checked = Not Value
        End Set
    End Property
    Public Property Checked() As Boolean
        Get
            If Me.ShowCheckBox Then
                Return chkValid.Checked
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            chkValid.Checked = Value
        End Set
    End Property
    Public Property Format() As DateTimePickerFormat
        Get
            Return dtmDate.Format
        End Get
        Set(ByVal Value As System.Windows.Forms.DateTimePickerFormat)
            dtmDate.Format = Value
        End Set
    End Property

    Public Property CustomFormat() As String
        Get
            Return dtmDate.CustomFormat
        End Get
        Set(ByVal Value As String)
            dtmDate.CustomFormat = Value
        End Set
    End Property

    Public Property ShowUpDown() As Boolean
        Get
            Return dtmDate.ShowUpDown
        End Get
        Set(ByVal Value As Boolean)
            dtmDate.ShowUpDown = Value
        End Set
    End Property

    ''' <summary>
    ''' MinDate stands for no date: reading while unchecked returns it, and assigning it while the
    ''' check box is shown unchecks the box instead of moving the picker.
    ''' </summary>
    Public Property Value() As System.DateTime
        Get
            If Me.ShowCheckBox And Not chkValid.Checked Then
                Return dtmDate.MinDate
            Else
                Return dtmDate.Value
            End If
        End Get
        Set(ByVal Value As System.DateTime)

            If Me.ShowCheckBox And Value = dtmDate.MinDate Then
                chkValid.Checked = False
                Exit Property
            End If

            If Me.ShowCheckBox Then chkValid.Checked = True

            ' A date outside the picker's range falls back to today, so a date before MinDate
            ' shows today's date; only this path raises PropertyChanged.
            If Value < dtmDate.MinDate Or Value > dtmDate.MaxDate Then
                Value = DateAndTime.Today
                dtmDate.Value = Value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
            Else
                dtmDate.Value = Value
            End If
        End Set
    End Property

    Private mblnShowChk As Boolean = True
    Public Property ShowCheckBox() As Boolean
        Get
            Return mblnShowChk
        End Get
        Set(ByVal Value As Boolean)
            mblnShowChk = Value
            chkValid.Visible = Value
            ' The picker stays editable while the box is hidden, and otherwise only while the box
            ' is checked.
            dtmDate.Enabled = Not Value OrElse chkValid.Checked
        End Set
    End Property
#End Region

    Private Sub DatePickEc_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtmDate.ValueChanged
        ' Forwards the inner picker's change so that hosts see it raised by this control.
        RaiseEvent ValueChanged(Me, New EventArgs())
    End Sub

    Private Sub chkValid_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkValid.CheckedChanged
        ' Both events fire on every toggle, before the picker's enabled state is updated.
        RaiseEvent NullDateChanged(Me, New EventArgs())
        RaiseEvent CheckedChanged(Me, New EventArgs())

        If Me.ShowCheckBox = True Then
            dtmDate.Enabled = chkValid.Checked
        Else
            dtmDate.Enabled = True
        End If
    End Sub
End Class
