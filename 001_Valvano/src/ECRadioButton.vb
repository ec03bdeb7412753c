Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Classe ECRadio, sovrascrive il controllo Radiobutton standard aggiungendo funzionalità per la gestione del mouse e pulsante 3D
''' </summary>
Public Class ECRadioButton
    Inherits RadioButton
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' PropertyChanged and EnumValueChanged are how a binding on EnumValue or Checked sees
    ''' changes made inside the control, such as a click, and writes them back to the data source.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Event EnumValueChanged As EventHandler
    ''' <summary>
    ''' Modalità di rendering dell'icona dello stato del radio button
    ''' </summary>
    Public Enum eRenderingStyle
        eStandard = 0   'modalità di rendering standard del RadioButton di windows
        eSquareX = 1    'modalità di rendering quadrato con la X all'interno (stile simile alle checkbox)
    End Enum
    ''' <summary>
    ''' Tipo di stile check
    ''' </summary>
    Public Enum eStyleCheck
        Standard = 0    'Modo standard
        ENumValue = 1    'Gestione binding sulla proprietà EnumValue
    End Enum
    'Event declarations
    '''<exclude/>
    Public Event ParseENumValue(ByVal sender As Object, ByVal e As ConvertEventArgs)
    '''<exclude/>
    Public Event FormatENumValue(ByVal sender As Object, ByVal e As ConvertEventArgs)
    Private meRenderingStyle As eRenderingStyle = eRenderingStyle.eStandard
    Private mintEnumValue As Integer = 0
    Private mintCheckedOnEnumValue As Integer = -1
    Private mintCheckStyle As eStyleCheck = eStyleCheck.Standard
    Private mintBorderWidth As Integer = 0
    Private mcolBorderColor As Color = Color.Black
    Private mcolHighLightedBorderColor As Color = Color.Black
    Private mblnHighLighted As Boolean = False
    Private mblnHighLightedByMouse As Boolean = False
    Private mblnHighLightOnMouseHover As Boolean = False
    Private mEnumType As Type = Nothing
    Private mReadOnlyBackColor As System.Drawing.Color = Color.LemonChiffon

    ''' <summary>
    ''' A new control starts with a 1-pixel border and a red hover highlight. Hover only has an
    ''' effect in the eSquareX style.
    ''' </summary>
    Public Sub New()
        ReadOnlyBackColor = System.Drawing.Color.LemonChiffon
        HighLightedBorderColor = Color.Red
        HighLightOnMouseHover = True
        BorderWidth = 1
    End Sub
    '*************************************************************************************************************
    '''<exclude/>
    <Description("Modalità di rendering del radio button: standard o quadrato con la X dentro"), Category("EcAspetto"), DefaultValue(eRenderingStyle.eStandard)> _
    Public Property RenderingStyle() As eRenderingStyle
        Get
            Return meRenderingStyle
        End Get
        Set(ByVal value As eRenderingStyle)
            ' Choosing eSquareX overwrites BackColor, ForeColor and Size. Switching back to
            ' eStandard does not restore them.
            meRenderingStyle = value
            If value = eRenderingStyle.eSquareX Then
                BackColor = Color.White
                ForeColor = Color.Blue
                ' AutoSize goes off before the resize, so the 19 x 19 box is not recomputed
                ' from the text.
                MyBase.AutoSize = False
                Size = New Size(19, 19)
            End If
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Ottiene o imposta il contrario della proprietà Checked (per il binding del valore False)
    ''' </summary>
    <Description("Ottiene o imposta il contrario della proprietà Checked (per il binding del valore False)"), Category("EcComportamento"), DefaultValue(eRenderingStyle.eStandard)> _
    Public Property Unchecked() As Boolean
        Get
            Return Not MyBase.Checked
        End Get
        Set(ByVal value As Boolean)
            ' In ENumValue mode writes are ignored, because selection there comes only from
            ' EnumValue. The notification is named Checked so that a binding on Checked also
            ' refreshes.
            If CheckStyle <> eStyleCheck.ENumValue Then
                MyBase.Checked = Not value
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Checked"))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ottiene o imposta il tipo di funzionamento del RadioButton BINDATO
    ''' </summary>
    ''' <remarks>Può essere di tipo esponenziale, e/o booleano</remarks>
    <Description("Ottiene o imposta il tipo di funzionamento del RadioButton BINDATO"), Category("EcComportamento"), DefaultValue(eStyleCheck.Standard)> _
    Public Property CheckStyle() As eStyleCheck
        Get
            Return mintCheckStyle
        End Get
        Set(ByVal value As eStyleCheck)
            mintCheckStyle = value
            ' With AutoCheck on, the base class would check this button and uncheck its
            ' siblings on click, bypassing EnumValue. Setting the style back to Standard does
            ' not turn AutoCheck on again.
            If mintCheckStyle = eStyleCheck.ENumValue Then
                MyBase.AutoCheck = False    ' L'autocheck gestisce direttamente la selezione. Qui non voglio. la gestiamo
            End If
        End Set

    End Property

    ''' <summary>
    ''' Ottiene o imposta il valore della proprietà bindata
    ''' </summary>
    '''<exclude/>
    <Description("Ottiene o imposta il valore della proprietà bindata (può essere sia un Enum che un intero)"), Category("EcComportamento"), DefaultValue(0)> _
    Public Property EnumValue() As Integer
        Get
            Return mintEnumValue
        End Get
        Set(ByVal Value As Integer)
            If CheckStyle = eStyleCheck.ENumValue Then
                ' Only a real change raises PropertyChanged. Checked follows the pair:
                ' EnumValue 2 with CheckedOnEnumValue 2 checks the button, EnumValue 3
                ' unchecks it.
                If mintEnumValue <> Value Then
                    mintEnumValue = Value
                    MyBase.Checked = (EnumValue = CheckedOnEnumValue)
                    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("EnumValue"))    'Devo aggiornare gli altri RadioButton collegati allo stesso campo
                    RaiseEvent EnumValueChanged(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ottiene o imposta il valore il quale il controllo deve essere Checked
    ''' </summary>
    <Description("Ottiene o imposta il valore il quale il controllo deve essere Checked"), Category("EcComportamento"), DefaultValue(-1)> _
    Public Property CheckedOnEnumValue() As Integer
        Get
            Return mintCheckedOnEnumValue
        End Get
        Set(ByVal Value As Integer)
            ' This recomputes Checked in every style, not only in ENumValue. With the defaults
            ' 0 and -1 the button ends up unchecked.
            If mintCheckedOnEnumValue <> Value Then
                mintCheckedOnEnumValue = Value
                MyBase.Checked = (EnumValue = CheckedOnEnumValue)
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("CheckedOnEnumValue"))    'Devo aggiornare gli altri RadioButton collegati allo stesso campo
            End If
        End Set
    End Property


    ''' <summary>
    ''' Overloads hides the base property only for callers holding an ECRadioButton reference. A
    ''' RadioButton reference sets the base Checked directly. In ENumValue mode the assigned
    ''' value is ignored, and the button always selects its own CheckedOnEnumValue.
    ''' </summary>
    Public Overloads Property Checked() As Boolean
        Get
            Return MyBase.Checked
        End Get
        Set(ByVal value As Boolean)
            If CheckStyle = eStyleCheck.ENumValue Then
                EnumValue = CheckedOnEnumValue
            Else
                MyBase.Checked = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Spessore del bordo
    ''' </summary>
    <Description("Spessore del bordo"), Category("EcAspetto"), DefaultValue(1)> _
    Public Property BorderWidth() As Integer
        Get
            Return mintBorderWidth
        End Get
        Set(ByVal value As Integer)
            mintBorderWidth = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Colore del bordo
    ''' </summary>
    <Description("Colore del bordo normale"), Category("EcAspetto")> _
    Public Property BorderColor() As Color
        Get
            Return mcolBorderColor
        End Get
        Set(ByVal Value As Color)
            mcolBorderColor = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Colore del bordo verificato (in evidenziazione)
    ''' </summary>
    <Description("Colore del bordo evidenziato"), Category("EcAspetto")> _
    Public Property HighLightedBorderColor() As Color
        Get
            Return mcolHighLightedBorderColor
        End Get
        Set(ByVal Value As Color)
            mcolHighLightedBorderColor = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Stato di evidenziazione del bordo
    ''' </summary>
    <Description("Stato di evidenziazione del bordo"), Category("EcAspetto"), DefaultValue(False)> _
    Public Property HighLighted() As Boolean
        Get
            'Evidenzio se e stato forzato da codice o se é evidenziato MOMENTANEAMENTE
            'dall'utente col mouse.
            'Quest'ultimo viene verificato solo se é attiva la proprieta HighLightOnMouseHover
            Return mblnHighLighted Or mblnHighLightedByMouse
        End Get
        Set(ByVal Value As Boolean)
            ' Only the flag set by code changes here. While the mouse highlight is on, setting
            ' False still leaves HighLighted True.
            mblnHighLighted = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Stato dell'evidenziazione automatica del bordo al passaggio del mouse
    ''' </summary>
    <Description("Evidenziazione automatica del bordo al passaggio del mouse"), Category("EcAspetto"), DefaultValue(True)> _
    Public Property HighLightOnMouseHover() As Boolean
        Get
            Return mblnHighLightOnMouseHover
        End Get
        Set(ByVal Value As Boolean)
            mblnHighLightOnMouseHover = Value
            Invalidate()
        End Set
    End Property
    <Description("Colore di sfondo da visualizzare quando il controllo è In sola lettura"), Category("EcAspetto")> _
      Public Property ReadOnlyBackColor() As System.Drawing.Color
        Get
            Return mReadOnlyBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' No repaint is requested here. The colour shows on the next paint, and only in
            ' the eSquareX style.
            mReadOnlyBackColor = Value
        End Set
    End Property
    '*************************************************************************************************************
    'Gestione ReadOnly come textbox... in ReadOnly il radio button deve apparire
    'con il giallo le note

    '''<exclude/>
    <Description("Stato di sola lettura"), Category("EcComportamento"), DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
    ''' <summary>
    ''' Valore enumerazione In caso di nessuna selezione
    ''' </summary>
    '''<exclude/>
    <Description("Valore enumerazione In caso di nessuna selezione"), Category("EcComportamento"), DefaultValue(-1)> _
    Public Property NullEnumValue() As Integer = -1
    ''' <summary>
    ''' Permette di deselezionare il controllo
    ''' </summary>
    <Description("Consente di de-selezionare un Option selezionato"), Category("EcComportamento"), DefaultValue(False)> _
    Public Property AllowDeselection() As Boolean = False

    Public Overloads Property AutoCheck() As Boolean
        Get
            Return MyBase.AutoCheck
        End Get
        Set(ByVal value As Boolean)
            If CheckStyle = eStyleCheck.ENumValue Then
                'Se in modalità binding sulla proprietà EnumValue, non mi serve l'AutoCheck
                'perchè il value è gestito sulla proprietà EnumValiue
                MyBase.AutoCheck = False
            Else
                MyBase.AutoCheck = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Aggiunge un binding relativo alla proprietà EnumValue (tutto implicito)
    ''' </summary>
    Public Sub DataBindingsAddEnumValue(ByVal dataSource As Object, ByVal dataMember As String)
        ' Formatting is enabled so an enum value from the source can convert to the Integer
        ' EnumValue. OnPropertyChanged writes each change back at once.
        Dim mobjBind As Binding = New Binding("EnumValue", dataSource, dataMember, True, DataSourceUpdateMode.OnPropertyChanged)
        AddHandler mobjBind.Format, AddressOf mobjBind_Format
        AddHandler mobjBind.Parse, AddressOf mobjBind_Parse
        DataBindings.Add(mobjBind)
    End Sub
    Public Sub DataBindingsAddEnumValue(ByVal dataSource As Object, ByVal dataMember As String, ByVal vEnumType As Type)
        ' A type that is not an enum counts as no type, so Parse falls back to the
        ' ParseENumValue event.
        If vEnumType IsNot Nothing AndAlso vEnumType.IsEnum Then
            mEnumType = vEnumType
        Else
            mEnumType = Nothing
        End If
        ' The type applies to every EnumValue binding on this control, because each Parse
        ' reads it at conversion time. The two-argument overload does not change it.
        Call DataBindingsAddEnumValue(dataSource, dataMember)
    End Sub
    ''' <summary>
    ''' Gestione click per non permettere deselezione diretta dell'option (è sempre selezionato uno)
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' On a read-only button the base call is skipped, which keeps the base class from
        ' applying AutoCheck. Click handlers are then not raised, and in ENumValue mode they
        ' are never raised.
        If Not Me.ReadOnly Then
            If CheckStyle = eStyleCheck.ENumValue Then
                ' The written NullEnumValue reads as "none" only if no button in the group has
                ' the same CheckedOnEnumValue. With an enum type it must also be a defined
                ' member, or Parse throws.
                If Checked And AllowDeselection Then
                    'Unico modo per "deselezionare": Passargli un valore NON tra quelli di enumerazione...
                    EnumValue = NullEnumValue
                Else
                    EnumValue = CheckedOnEnumValue
                End If
                ' Mono's Binding does not hear the source's PropertyChanged, so the controls bound
                ' to it, the other radios of the field too, read the source again here.
                If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix AndAlso DataBindings("EnumValue") IsNot Nothing Then
                    For Each objBind As Binding In DataBindings("EnumValue").BindingManagerBase.Bindings : objBind.ReadValue() : Next
                End If
            Else
                MyBase.OnClick(e)
            End If
        End If
    End Sub
    '''<exclude/>
    Private Sub mobjBind_Format(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        RaiseEvent FormatENumValue(sender, e)
    End Sub
    '''<exclude/>
    Private Sub mobjBind_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        ' Without an enum type only ParseENumValue handlers convert the value. With one, those
        ' handlers are never called.
        If mEnumType Is Nothing Then
            RaiseEvent ParseENumValue(sender, e)
        Else
            ' se c'è un Enum allora controlla che il valore sia consentito ed eventualmente convertilo
            If [System].Enum.IsDefined(mEnumType, e.Value) Then
                e.Value = [System].Enum.ToObject(mEnumType, e.Value)
            Else
                ' IsDefined above needs the enum's underlying type to be Integer. A value of
                ' another type makes it throw ArgumentException before this branch is reached.
                Throw New ArgumentOutOfRangeException(Me.Name, e.Value, "The value " + e.Value.ToString + " is not present in the enumeration type " + mEnumType.Name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any attempt to turn AutoSize on is reverted, so the size set in code or by eSquareX
    ''' stays fixed. Setting False again raises no further event, so this does not loop.
    ''' </summary>
    Private Sub ECRadioButton_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoSizeChanged
        AutoSize = False
    End Sub

    ''' <summary>
    ''' Paint runs after the base drawing, and in eSquareX the Clear below wipes the standard
    ''' glyph and text. With a transparent back colour nothing is cleared, and the base drawing
    ''' stays visible under the square.
    ''' </summary>
    Private Sub ECRadioButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim mobjPen As Pen
        If RenderingStyle = eRenderingStyle.eSquareX Then

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

            Dim mBackColor As System.Drawing.Color = If(Me.ReadOnly, ReadOnlyBackColor, BackColor)
            If mBackColor <> Color.Transparent Then
                e.Graphics.Clear(mBackColor)
            End If

            If BorderWidth > 0 Then
                Dim mBorderColor As Color
                ' Disabled takes priority over highlight, and highlight is ignored while
                ' read-only.
                If Not Me.Enabled Then
                    mBorderColor = Color.Gray
                ElseIf HighLighted And (Not Me.ReadOnly) Then
                    mBorderColor = HighLightedBorderColor
                Else
                    mBorderColor = BorderColor
                End If

                mobjPen = New Pen(mBorderColor, BorderWidth)
                ' The pen is centred on the outline, so the rectangle is offset by half the
                ' width. For a 19 x 19 box with width 1 it is (0, 0, 18, 18), covering pixels
                ' 0 to 18.
                Dim mobjRect As Rectangle = New Rectangle(Math.Truncate(BorderWidth / 2), Math.Truncate(BorderWidth / 2), Width - BorderWidth, Height - BorderWidth)
                e.Graphics.DrawRectangle(mobjPen, mobjRect)
                mobjPen.Dispose()

                'Visualizzo il rettangolo di focus
                If Me.Focused AndAlso Me.Enabled AndAlso Not Me.ReadOnly Then
                    ' This turns (0, 0, 18, 18) into (1, 1, 17, 17), just inside a 1-pixel
                    ' border. The focus cue is drawn only when a border is drawn.
                    mobjRect.Width += 1
                    mobjRect.Height += 1
                    mobjRect.Inflate(-1, -1)
                    System.Windows.Forms.ControlPaint.DrawFocusRectangle(e.Graphics, mobjRect)
                End If
            End If

            ' In ENumValue mode Checked follows EnumValue. For a 19 x 19 box with border 1,
            ' the lines run from (3, 3) to (15, 15) and from (3, 15) to (15, 3) with a 2-pixel
            ' pen, gray when disabled.
            If Checked Then
                Dim mForeColor As Color
                If Not Me.Enabled Then
                    mForeColor = Color.Gray
                Else
                    mForeColor = ForeColor
                End If
                'Disegno la X
                mobjPen = New Pen(mForeColor, 2)

                'Prima linea
                e.Graphics.DrawLine(mobjPen, 2 + BorderWidth, 2 + BorderWidth, Width - (2 + BorderWidth * 2), Height - (2 + BorderWidth * 2))
                'Seconda linea
                e.Graphics.DrawLine(mobjPen, 2 + BorderWidth, Height - (2 + BorderWidth * 2), Width - (2 + BorderWidth * 2), 2 + BorderWidth)
                mobjPen.Dispose()
            End If
        End If
    End Sub

    Private Sub ECRadioButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Hover highlight applies only to eSquareX, since only that style paints the border.
        If RenderingStyle = eRenderingStyle.eSquareX Then
            If HighLightOnMouseHover Then
                ' If code already set HighLighted, the mouse flag stays off, so leaving does
                ' not clear a highlight set by code.
                If Not HighLighted Then
                    mblnHighLightedByMouse = True
                    Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub ECRadioButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If RenderingStyle = eRenderingStyle.eSquareX Then
            If HighLightOnMouseHover Then
                If HighLighted Then
                    mblnHighLightedByMouse = False
                    Invalidate()
                End If
            End If
        End If
    End Sub
End Class
