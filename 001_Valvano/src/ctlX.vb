' Draws its own check box: a square whose background, optional border and diagonal X are all
' painted in the Paint handler, with a click flipping the checked state unless the control is
' read-only. Checked and Unchecked are two views of one field, and so are ReadOnly and ReadWrite.
' A change raises PropertyChanged for both names of a pair, so bindings on either side refresh.
' Border highlighting comes from two flags: one set through HighLighted, and one set by mouse
' enter and leave when HighLightOnMouseHover is on. Setters that affect appearance call Invalidate
' so the next paint reflects them.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

<DefaultEvent("CheckedChanged")>
Public Class ctlX
    Inherits System.Windows.Forms.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event CheckedChanged As System.EventHandler
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private mintBorderWidth As Integer = 0

    Private mcolBorderColor As Color = Color.Black
    Private mcolHighLightedBorderColor As Color = Color.Black
    ''' <summary>
    ''' Highlight requested through the HighLighted property. It is kept apart from the mouse flag
    ''' below, so leaving the control does not clear an explicit highlight.
    ''' </summary>
    Private mblnHighLighted As Boolean = False
    Private mblnHighLightedByMouse As Boolean = False

    Private mblnHighLightOnMouseHover As Boolean = False

    Private mblnChecked As Boolean = False
    Private mblnReadOnly As Boolean = False
    ''' <summary>
    ''' Color.Empty means no read-only colour of its own has been chosen, and the getter then falls
    ''' back to BackColor.
    ''' </summary>
    Private mReadOnlyBackColor As System.Drawing.Color = System.Drawing.Color.Empty

    ''' <summary>
    ''' Stato di selezione
    ''' </summary>
    <DefaultValue(False)>
    <Category("EcAspetto")>
    <Description("Stato di selezione")>
    Property Checked() As Boolean
        Get
            Checked = mblnChecked
        End Get
        Set(ByVal Value As Boolean)
            If Value <> mblnChecked Then
                mblnChecked = Value
                Me.Invalidate()
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Checked"))
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Unchecked"))
                ' CheckedChanged is raised after the two notifications, so its handlers already
                ' see both properties updated.
                RaiseEvent CheckedChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stato di selezione
    ''' </summary>
    ''' <value>Unchecked = not Checked</value>
    Property Unchecked() As Boolean
        Get
            Unchecked = Not Me.Checked
        End Get
        Set(ByVal Value As Boolean)
            ' Unchecked must equal Not Checked, so a change is needed exactly when the new value
            ' equals the current checked field; for example, Value True while mblnChecked is True.
            If Value = mblnChecked Then
                ' The Checked setter already raises both notifications and CheckedChanged. With
                ' the two lines below, each PropertyChanged therefore reaches listeners twice.
                Me.Checked = Not Value
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Checked"))
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Unchecked"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stato di selezione in sola lettura
    ''' </summary>
    <DefaultValue(False)>
    <Category("EcComportamento")>
    <Description("Se True, stato di selezione del controllo non modificabile dall'utente")>
    Property [ReadOnly]() As Boolean
        Get
            [ReadOnly] = mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' ReadOnly affects painting: the background switches to ReadOnlyBackColor and the
            ' highlighted border is not drawn.
            If Value <> mblnReadOnly Then
                mblnReadOnly = Value
                Me.Invalidate()
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ReadOnly"))
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ReadWrite"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stato di modificabilità della selezione
    ''' </summary>
    ''' <value>ReadWrite = not ReadOnly</value>
    <Browsable(False)>
    Property ReadWrite() As Boolean
        Get
            ReadWrite = Not mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Changes only when the new value differs from the current ReadWrite, storing the
            ' inverted value in the same field that ReadOnly uses.
            If Value <> Not mblnReadOnly Then
                mblnReadOnly = Not Value
                Me.Invalidate()
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ReadWrite"))
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ReadOnly"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Spessore del contorno
    ''' </summary>
    <DefaultValue(0)>
    <Category("EcAspetto")>
    <Description("Spessore del bordo")>
    Public Property BorderWidth() As Integer
        Get
            BorderWidth = mintBorderWidth
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check. A zero or negative width makes Paint draw no border, while
            ' the offsets of the X still use the value as given.
            mintBorderWidth = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Colore del bordo normale
    ''' </summary>
    <Category("EcAspetto")>
    <Description("Colore del bordo normale")>
    Property BorderColor() As Color
        Get
            BorderColor = mcolBorderColor
        End Get
        Set(ByVal Value As Color)
            mcolBorderColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Colore del bordo in stato di controllo evidenziato (focus, mouse over)
    ''' </summary>
    <Category("EcAspetto")>
    <Description("Colore del bordo evidenziato")>
    Property HighLightedBorderColor() As Color
        Get
            HighLightedBorderColor = mcolHighLightedBorderColor
        End Get
        Set(ByVal Value As Color)
            mcolHighLightedBorderColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Stato di evidenziazione del bordo
    ''' </summary>
    <DefaultValue(False)>
    <Category("EcAspetto")>
    <Description("Stato di evidenziazione del bordo")>
    Public Property HighLighted() As Boolean
        Get
            ' True if either the explicit flag or the mouse flag is set. The setter touches only
            ' the explicit flag, so setting False during a mouse hover still reads True until the
            ' mouse leaves.
            HighLighted = mblnHighLighted Or mblnHighLightedByMouse
        End Get
        Set(ByVal Value As Boolean)
            mblnHighLighted = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gestione automatica dell'evidenziazione del bordo al passaggio del mouse
    ''' </summary>
    <DefaultValue(False)>
    <Category("EcAspetto")>
    <Description("Evidenziazione automatica del bordo al passaggio del mouse")>
    Public Property HighLightOnMouseHover() As Boolean
        Get
            HighLightOnMouseHover = mblnHighLightOnMouseHover
        End Get
        Set(ByVal Value As Boolean)
            mblnHighLightOnMouseHover = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("EcAspetto")>
    <Description("Colore di sfondo da visualizzare quando il controllo è in sola lettura")>
    Property ReadOnlyBackColor() As System.Drawing.Color
        Get
            If Not mReadOnlyBackColor.IsEmpty Then
                ReadOnlyBackColor = mReadOnlyBackColor
            Else
                ReadOnlyBackColor = Me.BackColor
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)

            'imposta ReadOnlyBackColor solo se l'impostazione è diversa 
            'dal colore di sfondo del controllo
            If Not mReadOnlyBackColor.IsEmpty Or Value <> Me.BackColor Then
                ' While nothing is stored, a value equal to BackColor is ignored, so the read-only
                ' colour keeps following later BackColor changes. Once a colour is stored, any
                ' value, including BackColor, replaces it.
                mReadOnlyBackColor = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Toggles the field directly instead of going through Checked, but raises the same
    ''' notifications and event in the same order. Clicks on a read-only control change nothing.
    ''' </summary>
    Private Sub ctlX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If Not mblnReadOnly Then
            mblnChecked = Not mblnChecked
            Me.Invalidate()
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Checked"))
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Unchecked"))
            RaiseEvent CheckedChanged(Me, New System.EventArgs)
        End If
    End Sub

    Private Sub ctlX_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ' Nothing is recorded when the control is already highlighted, so an explicit highlight
        ' never leaves the mouse flag set behind it.
        If HighLightOnMouseHover And Not HighLighted Then
            mblnHighLightedByMouse = True
            Me.Invalidate()
        End If
    End Sub

    Private Sub ctlX_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' Clears only the mouse flag; an explicit highlight stays in place.
        If HighLightOnMouseHover And HighLighted Then
            mblnHighLightedByMouse = False
            Me.Invalidate()
        End If
    End Sub

    Private Sub ctlX_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' Reused for the border pen and then for the X pen, and each pen is disposed right after
        ' use.
        Dim cpnPen As Pen

        ' Evidenzia i contorni (anti-aliasing grafici e testo)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim colBack As Color
        'Colore di sfondo
        If [ReadOnly] Then
            colBack = ReadOnlyBackColor
        Else
            colBack = Me.BackColor
        End If

        'evitare di clearare uno sfondo trasparente e quindi ripristinare lo sfondo nero
        If colBack <> Color.Transparent Then
            e.Graphics.Clear(colBack)
        End If

        'spessore del bordo inferiore a 0 equivale a nessun bordo
        If Me.BorderWidth > 0 Then

            'Colore del bordo
            Dim colDraw As Color
            ' Disabled takes precedence and gives gray. Otherwise the highlight colour is used
            ' only when the control is editable, so a highlighted read-only control keeps the
            ' normal border colour.
            If Enabled = False Then
                colDraw = Color.Gray
            Else
                If HighLighted And Not [ReadOnly] Then
                    colDraw = HighLightedBorderColor
                Else
                    colDraw = BorderColor
                End If
            End If
            cpnPen = New Pen(colDraw, CType(BorderWidth, Single))

            'centrare il rettangolo di disegno del bordo per mettere in funzione anche lo spessore irregolare del ControlPaint.DrawBorder
            Dim rectVisiable As Rectangle
            ' With BorderWidth 3 on a 20 by 20 control, Truncate(3/2) gives 1 and the rectangle is
            ' (1, 1, 17, 17). The pen, centred on each edge, then runs along x and y at 1 and at
            ' 18.
            rectVisiable = New Rectangle _
                (CType(System.Math.Truncate(Me.BorderWidth / 2), Integer), _
                CType(System.Math.Truncate(Me.BorderWidth / 2), Integer), _
                Me.Width - Me.BorderWidth, Me.Height - Me.BorderWidth)

            e.Graphics.DrawRectangle(cpnPen, rectVisiable)
            cpnPen.Dispose()
        End If

        ' DISEGNO DELLA X DI SELEZIONE
        If mblnChecked Then
            'Colore della X (in caso di disabled if use gray color)
            Dim clrDraw As Color
            If Enabled = False Then
                clrDraw = Color.Gray
            Else
                clrDraw = Me.ForeColor
            End If

            ' A fixed 2-pixel pen, independent of BorderWidth. Each stroke runs from 2 +
            ' BorderWidth to size − (2 + 2 × BorderWidth). With BorderWidth 3 on a 20 by 20
            ' control, that is 5 to 12 on both axes, so the X sits nearer the top-left corner.
            cpnPen = New Pen(clrDraw, 2)

            'disegno della X incrociata
            e.Graphics.DrawLine(cpnPen, _
                                 CInt(2 + BorderWidth), CInt(2 + BorderWidth), _
                                 CInt(Me.Width - (2 + BorderWidth * 2)), CInt(Me.Height - (2 + BorderWidth * 2)))
            ' The second stroke swaps the y ends of the first, crossing it at the centre of the
            ' same 5 to 12 box.
            e.Graphics.DrawLine(cpnPen, _
                                 CInt(2 + BorderWidth), CInt(Me.Height - (2 + BorderWidth * 2)), _
                                 CInt(Me.Width - (2 + BorderWidth * 2)), CInt(2 + BorderWidth))

            cpnPen.Dispose()
        End If

    End Sub

End Class
