' Turns a GroupBox into a frame whose caption is a live check box, with an optional picture box
' beside it for a help image. The constructor builds the inner CheckBox at the top-left and a
' hidden PictureBox. It then hooks the check box's events so the group box re-raises them as its
' own CheckedChanged and CheckStateChanged. Text, Checked and CheckState read and write the check
' box directly, while the group box's own caption is reduced to a space. When
' DisableChildrenIfUnchecked is on, the Checked state drives Enabled on the other children, both
' on each toggle and for controls added later.
Option Strict On
Option Explicit On

Imports System.ComponentModel

<DefaultEvent("CheckedChanged")> Public Class EcCheckableGroupBox
	Inherits GroupBox
	Implements INotifyPropertyChanged

#Region " Constants "

	' Offset constants
	Private Const CHECKBOX_X_OFFSET As Integer = 7
	Private Const CHECKBOX_Y_OFFSET As Integer = 0
	Private Const TOOLTIP_SIZE As Integer = 16

#End Region

#Region " Members "

	''' <summary>
	''' When True, each child other than the check box and the picture box takes its Enabled value
	''' from the Checked state.
	''' </summary>
	Private mblnDisableChildrenIfUnchecked As Boolean = False
	Private mblnHasTooltip As Boolean = False
	Private WithEvents mCheckBox As CheckBox
	Private WithEvents mToolTip As PictureBox

#End Region

#Region " Events "
	' PropertyChanged event
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	<Description("Occurs whenever the Checked property is changed.")> _
		Public Shadows Event CheckedChanged As EventHandler

	<Description("Occurs whenever the CheckState property is changed.")> _
		Public Shadows Event CheckStateChanged As EventHandler

#End Region

#Region " Constructors "

	Public Sub New()
		MyBase.new()

		Me.SuspendLayout()

		' Create the inner CheckBox.
		mCheckBox = New CheckBox
		mCheckBox.AutoSize = True
		mCheckBox.Checked = True
		mCheckBox.CheckState = CheckState.Checked
		mCheckBox.Location = New Point(CHECKBOX_X_OFFSET, CHECKBOX_Y_OFFSET)
		mCheckBox.TabIndex = 0
		mCheckBox.UseVisualStyleBackColor = True
		' These handlers are attached after the initial Checked and CheckState values are set, so
		' creating the control raises no CheckedChanged or CheckStateChanged.
		AddHandler mCheckBox.CheckStateChanged, AddressOf checkBox_CheckStateChanged
		AddHandler mCheckBox.CheckedChanged, AddressOf checkBox_CheckedChanged
		mCheckBox.Parent = Me

		mToolTip = New PictureBox
		mToolTip.Size = New Size(TOOLTIP_SIZE, TOOLTIP_SIZE)
		mToolTip.Visible = False
		mToolTip.Parent = Me

		' ControlAdded is hooked only after the check box and picture box are parented, so the
		' enabling rule in CheckGroupBox_ControlAdded never reaches them through this path.
		AddHandler ControlAdded, AddressOf CheckGroupBox_ControlAdded
		AddHandler Paint, AddressOf CheckGroupBox_Paint

		' With visual styles available, the caption colour comes from the themed group box text
		' colour, so the check box text matches a plain GroupBox caption; otherwise the control's
		' ForeColor is used.
		If (System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported = True) Then
			Dim visualStyleRenderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer
			visualStyleRenderer =
				New System.Windows.Forms.VisualStyles.VisualStyleRenderer(
				  System.Windows.Forms.VisualStyles.VisualStyleElement.Button.GroupBox.Normal)
			Dim color As Color
			color =
			  visualStyleRenderer.GetColor(System.Windows.Forms.VisualStyles.ColorProperty.TextColor)
			Me.mCheckBox.ForeColor = color
		Else
			mCheckBox.ForeColor = Me.ForeColor
		End If

		mCheckBox.Font = Me.Font

		Me.ResumeLayout(False)
	End Sub

#End Region

#Region " Internal Stuff "

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If (disposing) Then
			mCheckBox.Dispose()
			mToolTip.Dispose()
		End If

		MyBase.Dispose(disposing)
	End Sub

	Public Overrides Property Text() As String
		Get
			Return Me.mCheckBox.Text
		End Get
		Set(ByVal value As String)
			' The base caption is set to a single space rather than the text, so the frame does
			' not draw the text itself under the check box that now shows it.
			If (mCheckBox.Text <> value) Then
				MyBase.Text = Chr(32)
				mCheckBox.Text = value
				NotifyPropertyChanged("Text")
			End If
		End Set
	End Property

	Public Overrides Property ForeColor() As Color
		Get
			Return MyBase.ForeColor
		End Get
		Set(ByVal Value As Color)
			' The comparison is made against the check box colour, not the base one. If the check
			' box already has this colour, as it may after the themed colour set in the
			' constructor, the base ForeColor is left unchanged too.
			If (Me.mCheckBox.ForeColor <> Value) Then
				Me.mCheckBox.ForeColor = Value
				MyBase.ForeColor = Value
				NotifyPropertyChanged("ForeColor")
			End If
		End Set
	End Property

	Public Overrides Property Font() As Font
		Get
			Return MyBase.Font
		End Get
		Set(ByVal Value As Font)
			' Unlike the other setters, this one applies the font without comparing and raises no
			' PropertyChanged.
			mCheckBox.Font = Value
			MyBase.Font = Value
		End Set
	End Property
#End Region

#Region " Public Methods and Properties "

	<Description("Indicates whether the component is checked or not.")> _
	<Category("Appearance")> _
	<Browsable(True)> _
	<DefaultValue(True)> _
	Public Property Checked() As Boolean
		Get
			Checked = mCheckBox.Checked
		End Get

		Set(ByVal Value As Boolean)
			' Setting the check box fires its CheckedChanged, which raises this control's
			' CheckedChanged before PropertyChanged. A user click raises CheckedChanged only, with
			' no PropertyChanged.
			If (mCheckBox.Checked <> Value) Then
				mCheckBox.Checked = Value
				NotifyPropertyChanged("Checked")
			End If
		End Set
	End Property

	<Description("Indicates the state of the component.")> _
	<Category("Appearance")> _
	<Browsable(True)> _
	<DefaultValue(CheckState.Checked)> _
	Public Property CheckState() As CheckState
		Get
			Return mCheckBox.CheckState
		End Get

		Set(ByVal Value As CheckState)
			If (mCheckBox.CheckState <> Value) Then
				mCheckBox.CheckState = Value
				NotifyPropertyChanged("CheckState")
			End If
		End Set
	End Property

	<Description("Determines if child controls of the GroupBox are disabled when the CheckBox is unchecked.")> _
	<Category("Appearance")> _
	<Browsable(True)> _
	<DefaultValue(False)> _
	Public Property DisableChildrenIfUnchecked() As Boolean
		Get
			Return mblnDisableChildrenIfUnchecked
		End Get

		Set(ByVal Value As Boolean)
			If (mblnDisableChildrenIfUnchecked <> Value) Then
				mblnDisableChildrenIfUnchecked = Value
				' Reapplies the enabling rule at once for the new setting. It also raises
				' CheckedChanged, with this group box as sender, even though Checked itself has
				' not changed.
				checkBox_CheckedChanged(Me, New EventArgs)
				NotifyPropertyChanged("DisableChildrenIfUnchecked")
			End If
		End Set
	End Property

	<Description("Determines whether the control has a Tooltip or not")> _
<Category("Appearance")> _
<Browsable(True)> _
<DefaultValue(False)> _
	Public Property HasTooltip() As Boolean
		Get
			Return mblnHasTooltip
		End Get
		Set(ByVal Value As Boolean)
			If (mblnHasTooltip <> Value) Then
				mblnHasTooltip = Value
				mToolTip.Visible = Value
				' Placed just to the right of the check box. CheckGroupBox_Paint repeats this on
				' every paint, so the image follows the auto-sized check box when its text
				' changes.
				mToolTip.Location = New Point(mCheckBox.Location.X + mCheckBox.Width, mCheckBox.Location.Y)
				NotifyPropertyChanged("HasTooltip")
			End If
		End Set
	End Property

	''' <summary>
	''' Direct access to the ToolTip image
	''' </summary>
	<Description("The image displayed in the ToolTipButton")> _
	<Category("Appearance")> _
	<Browsable(True)> _
	Public Property ToolTipImage() As System.Drawing.Image
		Get
			ToolTipImage = mToolTip.Image
		End Get
		Set(ByVal Value As System.Drawing.Image)
			mToolTip.Image = Value
			NotifyPropertyChanged("ToolTipImage")
		End Set
	End Property

	''' <summary>
	''' Access to the PictureBox displaying the image of the tooltip
	''' </summary>
	<Browsable(True)> _
	Public ReadOnly Property ToolTipObject() As System.Windows.Forms.Control
		Get
			ToolTipObject = mToolTip
		End Get
	End Property

	Protected Sub NotifyPropertyChanged(ByVal strPropertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
	End Sub

	''' <summary>
	''' Handles both the check box's own event and the direct call from DisableChildrenIfUnchecked.
	''' The sender is passed through, so on a toggle subscribers receive the inner CheckBox as
	''' sender.
	''' </summary>
	Private Sub checkBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		If (mblnDisableChildrenIfUnchecked) Then
			Dim isEnabled As Boolean = mCheckBox.Checked
			For Each c As Control In Me.Controls
				' The check box and picture box are skipped, so the user can always re-check the
				' box and the image stays enabled.
				If ((c Is mCheckBox) = False And (c Is mToolTip) = False) Then
					c.Enabled = isEnabled
				End If
			Next c
		End If

		RaiseEvent CheckedChanged(sender, e)
	End Sub

	Private Sub checkBox_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		RaiseEvent CheckStateChanged(sender, e)

	End Sub

	Private Sub CheckGroupBox_Paint(ByVal sender As Object, ByVal e As EventArgs)
		mToolTip.Location = New Point(mCheckBox.Location.X + mCheckBox.Width, mCheckBox.Location.Y)
	End Sub

	Private Sub CheckGroupBox_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
		' New children take the current Checked state only while the option is on; with it off,
		' they keep their own Enabled value.
		If (mblnDisableChildrenIfUnchecked) Then
			e.Control.Enabled = Checked
		End If
	End Sub

#End Region

End Class
