' A narrow arrow button, built on PictureBox, that pops up any control in a ToolStripDropDown next
' to a display-area control and keeps one value in step between the two. Assigning DropDownControl
' wraps that control, or a clone of a named control that has a parent, in a single
' ToolStripControlHost inside Popup. Clicking the button toggles between OpenDropDown and
' CloseDropDown. On open the display area's value is copied into the hosted control, and on close
' it is copied back; on each side the value is Text or the property named by its
' ValuePropertyName. OnClosing decides which close requests to cancel, from the cursor position
' and the two AllowFocus flags. Many inherited layout and appearance properties are shadowed with
' setters that discard writes, which keeps the button 15 pixels wide and docked to one side.
Option Compare Text

Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design


<System.Windows.Forms.Docking(DockingBehavior.Never)>
<ComponentModel.Designer(GetType(DropDownButtonDesigner))>
Public Class DropDownButton
	Inherits PictureBox

	''' <summary>
	''' Raised at the end of a successful DropDownControl assignment, after the new host has been
	''' added to Popup.
	''' </summary>
	Public Event DropDownControlChanged As EventHandler
	''' <summary>
	''' The control the popup opens against and that shows the value. OnParentChanged sets it to the
	''' parent when it is empty. Its Enter and RightToLeftChanged events are handled below.
	''' </summary>
	Protected WithEvents _DisplayArea As Control
	''' <summary>
	''' The hosted control, which may be a clone of the one assigned. Its GotFocus and Validated
	''' events close the popup.
	''' </summary>
	Protected WithEvents _DropDownControl As Control
	''' <summary>
	''' Created in the constructor. It holds no more than one item, Host, which CloseDropDown reads
	''' as Items(0).
	''' </summary>
	Private WithEvents Popup As ToolStripDropDown
	''' <summary>
	''' Wraps _DropDownControl. OpenDropDown does nothing while it is Nothing.
	''' </summary>
	Private Host As ToolStripControlHost
	<ComponentModel.TypeConverter(GetType(ControlConverter))>
	<ComponentModel.Editor(GetType(ControlEditor), GetType(UITypeEditor))>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Description("Create new control displayed when OpenDropDown.")>
	<ComponentModel.Category("DropDown")>
	<ComponentModel.DefaultValue(GetType(Control), "Nothing")>
	<ComponentModel.DisplayName("DropDownControl(Create New)")>
	<ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
	Public Property NewDropDownControl As Control
		Get
			' Only an unnamed control is reported here, and a named one gives Nothing. The two
			' properties therefore split controls by whether they have a Name.
			Try
				If _DropDownControl Is Nothing OrElse
				   Not String.IsNullOrEmpty(_DropDownControl.Name) Then Return Nothing
				Return _DropDownControl
			Catch ex As Exception
				ErrMsg(ex)
				Return Nothing
			End Try
		End Get
		Set(value As Control)
			' Goes through DropDownControl, so the same checks, hosting and value copy apply.
			DropDownControl = value
		End Set
	End Property
	<ComponentModel.DisplayName("DropDownControl(Created in the form)")>
	<ComponentModel.DefaultValue(GetType(Control), "Nothing")>
	<ComponentModel.Description("The control displayed when OpenDropDown.")>
	<ComponentModel.Category("DropDown")>
	Public Property DropDownControl As Control
		Get
			Return _DropDownControl
		End Get
		Set(value As Control)
			Try
				Dim frm As Form = Nothing
				' The form is looked up only for a non-Nothing value, so assigning Nothing never
				' returns the old control to the form.
				If value IsNot Nothing Then frm = Me.FindForm()
				' A named control being replaced is put back on the form, undocked and at (0,0).
				' This runs before the checks below, so it happens even when the new value is then
				' rejected.
				If value IsNot _DropDownControl AndAlso _DropDownControl IsNot Nothing AndAlso
				   Not String.IsNullOrEmpty(_DropDownControl.Name) AndAlso frm IsNot Nothing Then
					_DropDownControl.Dock = DockStyle.None
					_DropDownControl.Location = New Point(0, 0)
					_DropDownControl.Parent = frm
				End If
				' Nothing is ignored, and the current control stays hosted.
				If value Is Nothing Then Return
				' The popup, its parent, its form and the display area are refused silently, and
				' the current control stays.
				If value Is Popup OrElse value Is Popup.Parent OrElse
				   value Is Popup.FindForm() OrElse value Is _DisplayArea Then Return
				' Any ToolStripDropDown, including subclasses, is refused the same way.
				If GetType(ToolStripDropDown).IsAssignableFrom(value.GetType) Then Return
				Dim ctl As Control
				' A named control that already has a parent is cloned through
				' ControlConverter.Clone, so the original stays where it is. An unnamed or
				' parentless control is hosted as is. If cloning returns Nothing, a message box is
				' shown and nothing changes.
				If Not String.IsNullOrEmpty(value.Name) AndAlso value.Parent IsNot Nothing Then
					ctl = ControlConverter.Clone(value)
					If ctl Is Nothing Then
						MsgBox("Error in Clone " & value.GetType.Name, MsgBoxStyle.OkOnly)
						Return
					End If
				Else
					ctl = value
				End If
				' Popup holds only one host, so the old one is removed first.
				Popup.Items.Clear()
				Host = Nothing
				_DropDownControl = ctl
				_DropDownControl.Margin = New Padding(0)
				_DropDownControl.Padding = New Padding(0)
				Host = New ToolStripControlHost(_DropDownControl)
				Host.Margin = New Padding(0)
				Host.Padding = New Padding(0)
				Host.AutoSize = False
				' The size comes from the assigned control, not the clone, so a 200x150 control
				' gives a 200x150 host and popup. AutoSize is turned on only after that starting
				' size is set.
				Host.Size = value.Size
				Popup.Items.Add(Host)
				Popup.Size = Host.Size
				Popup.AutoSize = True
				' The control sits at the host's origin.
				_DropDownControl.Location = New Point(0, 0)
				' The display area takes the new control's current value at once.
				If _DisplayArea IsNot Nothing Then DisplayAreaValue = DropDownControlValue
				' Called directly to reset _DroppedDown, copy the value again and focus the
				' display area, as if the popup had just closed.
				OnClosed(Nothing, Nothing)
				RaiseEvent DropDownControlChanged(Me, EventArgs.Empty)
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End Set
	End Property
	<ComponentModel.DefaultValue("")>
	<ComponentModel.Browsable(False)>
	<ComponentModel.Description("a text that will be used to create new DropDownControl")>
	Public Overridable Property ControlText As String
		Get
			Try
				' Gives an empty string when there is no control or the control is named.
				' Otherwise it gives the unnamed control's string form from ControlConverter.
				If _DropDownControl Is Nothing OrElse
				   Not String.IsNullOrEmpty(_DropDownControl.Name) Then Return ""
				Dim cc As New ControlConverter
				Return CStr(cc.ConvertTo(_DropDownControl, GetType(String)))
			Catch ex As Exception
				ErrMsg(ex)
				Return Nothing
			End Try
		End Get
		Set(value As String)
			Try
				' Nothing is ignored. Any other text is turned into a new control by
				' ControlConverter and assigned through DropDownControl.
				If value Is Nothing Then Return
				Dim cc As New ControlConverter
				DropDownControl = CType(cc.ConvertFrom(value), Control)
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End Set
	End Property
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)>
	<ComponentModel.Category("DropDown")>
	<ComponentModel.DefaultValue(GetType(Control), "Nothing")>
	Public Property DisplayArea As Control
		Get
			Try
				' The parent is the default set in OnParentChanged. It is reported as Nothing to
				' match DefaultValue, so the designer does not serialize it.
				If _DisplayArea Is Me.Parent Then Return Nothing
				Return _DisplayArea
			Catch ex As Exception
				ErrMsg(ex)
				Return Nothing
			End Try
		End Get
		Set(value As Control)
			' No checks are made here, but OpenDropDown needs a non-Nothing value.
			_DisplayArea = value
		End Set
	End Property
	<ComponentModel.Category("DropDown")>
	<ComponentModel.DefaultValue(GetType(GripLocation), "None")>
	Public Property DropDownGripLocation As GripLocation
	<ComponentModel.DefaultValue(False)>
	<ComponentModel.Category("DropDown")>
	Public Property DropDownResizable As Boolean
	<ComponentModel.DefaultValue(True)>
	<ComponentModel.Category("DropDown")>
	Public Property DropDownAllowFocus As Boolean
	<ComponentModel.DefaultValue(False)>
	<ComponentModel.Category("DropDown")>
	Public Property DisplayAreaAllowFocus As Boolean
	Public Function DroppedDown() As Boolean
		Try
			' Reports False whenever there is no dropdown control, whatever the flag holds.
			If _DropDownControl Is Nothing Then Return False
			Return _DroppedDown
		Catch ex As Exception
			ErrMsg(ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Every rule below tests the cursor position, so a close request is judged by where the mouse
	''' is as well as by its reason. Any of the three rules can set Cancel.
	''' </summary>
	Protected Sub OnClosing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles Popup.Closing
		Try
			' The cursor position in screen coordinates, compared with screen rectangles below.
			Dim p As Point = MousePosition
			' A click on this button is left to OnClick. Cancelling here keeps the popup open, so
			' OnClick sees DroppedDown and closes it, rather than the popup closing now and
			' OnClick reopening it.
			If e.CloseReason = ToolStripDropDownCloseReason.AppClicked AndAlso
				RectangleToScreen(ClientRectangle).Contains(p) Then e.Cancel = True
			' With DropDownAllowFocus on, a Close() made while the cursor is over the hosted
			' control is cancelled. This includes the one from OnDropDownControlGotFocus, so
			' clicking into the control keeps the popup open.
			If DropDownAllowFocus AndAlso DropDownControl IsNot Nothing AndAlso
			   DropDownControl.RectangleToScreen(DropDownControl.ClientRectangle).Contains(p) Then
				If e.CloseReason = ToolStripDropDownCloseReason.CloseCalled Then e.Cancel = True
			End If
			' With DisplayAreaAllowFocus on, clicks inside the display area do not close the
			' popup.
			If DisplayAreaAllowFocus AndAlso _DisplayArea IsNot Nothing AndAlso
			   _DisplayArea.RectangleToScreen(_DisplayArea.ClientRectangle).Contains(p) Then
				If e.CloseReason = ToolStripDropDownCloseReason.AppClicked Then e.Cancel = True
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	''' <summary>
	''' Closes the popup unless OnClosing cancels the request as described there.
	''' </summary>
	Private Sub OnDropDownControlGotFocus() Handles _DropDownControl.GotFocus
		Me.Popup.Close()
	End Sub
	Protected Overrides Sub OnParentChanged(e As EventArgs)
		Try
			MyBase.OnParentChanged(e)
			' Only fills an empty display area. A later parent change does not replace one that is
			' already set.
			If _DisplayArea Is Nothing AndAlso Me.Parent IsNot Nothing Then _DisplayArea = Me.Parent
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	Public Overridable Sub OpenDropDown()
		Try
			' Nothing opens until a control is hosted and a display area exists.
			If _DropDownControl Is Nothing OrElse Host Is Nothing OrElse
				_DisplayArea Is Nothing Then Return
			Dim direction As System.Windows.Forms.ToolStripDropDownDirection = ToolStripDropDownDirection.BelowRight
			Dim loc As Point
			' loc is in display-area coordinates. For a 100x21 display area, Down gives (0,22)
			' below-right, Up gives (0,0) above-right, Right gives (100,10) and Left gives (0,10).
			' The \ operator is integer division, so 21 \ 2 is 10.
			Select Case Me.DropDownDirection
				Case ArrowDirection.Up
					loc = New Point(0, 0)
					direction = ToolStripDropDownDirection.AboveRight
				Case ArrowDirection.Right
					loc = New Point(_DisplayArea.Width, _DisplayArea.Height \ 2)
					direction = ToolStripDropDownDirection.Right
				Case ArrowDirection.Left
					loc = New Point(0, _DisplayArea.Height \ 2)
					direction = ToolStripDropDownDirection.Left
				Case Else
					loc = New Point(0, _DisplayArea.Height + 1)
					direction = ToolStripDropDownDirection.BelowRight
			End Select
			Me.Popup.Show(_DisplayArea, loc, direction)
			' Grid rows are resized after Show, sized to the cells currently displayed, with
			' headers left out.
			If GetType(DataGridView).IsAssignableFrom(_DropDownControl.GetType) Then
				Dim dg As DataGridView = _DropDownControl
				dg.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders)
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	<ComponentModel.Browsable(False)>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	Protected Property DisplayAreaValue() As Object
		Get
			Try
				' Option Compare Text makes this comparison case-insensitive, so "text" also reads
				' Text directly. Any other name goes through ControlConverter.PropertyValue with
				' no index.
				If String.IsNullOrEmpty(DisplayAreaValuePropertyName) OrElse
				   DisplayAreaValuePropertyName = "Text" Then
					Return _DisplayArea.Text
				Else
					Return ControlConverter.PropertyValue(_DisplayArea, DisplayAreaValuePropertyName, Nothing)
				End If
			Catch ex As Exception
				ErrMsg(ex)
				Return Nothing
			End Try
		End Get
		Set(value As Object)
			Try
				If String.IsNullOrEmpty(DisplayAreaValuePropertyName) OrElse
				   DisplayAreaValuePropertyName = "Text" Then
					' Nothing is written as an empty string, and any other value as its ToString.
					If value Is Nothing Then
						_DisplayArea.Text = ""
					Else
						_DisplayArea.Text = value.ToString
					End If
				Else
					ControlConverter.PropertyValue(_DisplayArea, DisplayAreaValuePropertyName, Nothing) = value
				End If
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End Set
	End Property
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Protected Property DropDownControlValue() As Object
		Get
			Try
				If String.IsNullOrEmpty(DropDownControlValuePropertyName) OrElse
				   DropDownControlValuePropertyName = "Text" Then
					Return DropDownControl.Text
				Else
					' Any other property is read through ControlConverter.PropertyValue. When that
					' returns a collection, CollectionString turns it into a single value for the
					' display area.
					Dim r = ControlConverter.PropertyValue(DropDownControl, DropDownControlValuePropertyName, Nothing)
					If r IsNot Nothing AndAlso
					   GetType(ICollection).IsAssignableFrom(r.GetType) Then
						Return ControlConverter.CollectionString(CType(r, ICollection))
					Else
						Return r
					End If
				End If
			Catch ex As Exception
				ErrMsg(ex)
				Return Nothing
			End Try
		End Get
		Set(value As Object)
			Try
				If String.IsNullOrEmpty(DropDownControlValuePropertyName) OrElse
				   DropDownControlValuePropertyName = "Text" Then
					' OnOpened writes DisplayAreaValue here. Nothing becomes an empty string.
					If value Is Nothing Then
						DropDownControl.Text = ""
					Else
						DropDownControl.Text = value.ToString
					End If
				Else
					' For any other name, the value is written as given, with no conversion on
					' this side.
					ControlConverter.PropertyValue(DropDownControl, DropDownControlValuePropertyName, Nothing) = value
				End If
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End Set
	End Property
	Public Event Opened As EventHandler
	''' <summary>
	''' Runs through Popup.Opened after OpenDropDown has shown the popup.
	''' </summary>
	Public Overridable Sub OnOpened(sender As Object, e As EventArgs) Handles Popup.Opened
		Try
			_DroppedDown = True
			' The host and its control are made visible. The display area's value is then copied
			' into the control, so it starts from what is shown.
			Host.Visible = True
			Host.Control.Visible = True
			If _DisplayArea IsNot Nothing AndAlso
			   _DropDownControl IsNot Nothing Then DropDownControlValue = DisplayAreaValue
			' Raised with Nothing as the EventArgs.
			RaiseEvent Opened(Me, Nothing)
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	''' <summary>
	''' True between OnOpened and OnClosed. DroppedDown reads it for the click toggle.
	''' </summary>
	Private _DroppedDown As Boolean
	Protected Sub OnClosed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles Popup.Closed
		Try
			_DroppedDown = False
			If _DisplayArea IsNot Nothing AndAlso
			   _DropDownControl IsNot Nothing Then
				' The hosted control's value is copied back to the display area, and then the
				' display area gets focus. Focusing it can raise its Enter event, which runs
				' CloseDropDown. A focus failure is ignored.
				DisplayAreaValue = DropDownControlValue
				Try
					_DisplayArea.Focus()
				Catch
				End Try
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	Protected Overrides Sub OnClick(e As EventArgs)
		Try
			MyBase.OnClick(e)
			' Each click toggles the popup, based on _DroppedDown read through DroppedDown.
			If DroppedDown() Then
				CloseDropDown()
			Else
				OpenDropDown()
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	<System.ComponentModel.DefaultValue(System.Windows.Forms.ArrowDirection.Down)>
	Public Property DropDownDirection As System.Windows.Forms.ArrowDirection
	Public Sub New()
		' Auto-properties start at False or Nothing, so these lines make the starting values match
		' their DefaultValue attributes. They run before the Try, so they are set even if the rest
		' fails.
		Me.DropDownAllowFocus = True
		Me.DropDownDirection = ArrowDirection.Down
		Me.DropDownControlValuePropertyName = "Text"
		Me.DisplayAreaValuePropertyName = "Text"
		Try
			SetStyle(ControlStyles.FixedWidth, True)
			' Checks the runtime type. Because DropDownButton derives from PictureBox, the first
			' branch applies and shows the arrow resource as a centred Image.
			If GetType(System.Windows.Forms.PictureBox).IsAssignableFrom(Me.GetType) Then
				MyBase.BackgroundImageLayout = ImageLayout.Stretch
				MyBase.Image = My.Resources.d
				MyBase.SizeMode = PictureBoxSizeMode.CenterImage
			ElseIf GetType(System.Windows.Forms.Label).IsAssignableFrom(Me.GetType) Then
				MyBase.BackgroundImageLayout = ImageLayout.Center
				MyBase.BackgroundImage = My.Resources.d
				MyBase.AutoSize = False
				MyBase.BackColor = Color.Transparent
				MyBase.Cursor = Cursors.Hand
			End If
			' Assigning the WithEvents field wires up the Popup handlers. The DropDownControl
			' setter needs Popup to exist.
			Me.Popup = New ToolStripDropDown()
			' The width comes from DefaultSize, which is 15. Docking right puts the button on the
			' right edge of its parent.
			Me.Width = Me.DefaultSize.Width
			MyBase.Dock = DockStyle.Right
			MyBase.Cursor = Cursors.Hand
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	Protected Overrides ReadOnly Property DefaultSize() As Size
		Get
			' 15 pixels wide. OnResize holds the width at this value.
			Return New Size(15, 16)
		End Get
	End Property
	Protected Overrides Sub OnResize(e As EventArgs)
		Try
			' Any width change is undone before base handling, so setting 40 goes back to 15.
			' Height is left free.
			If Not Width = DefaultSize.Width Then Width = DefaultSize.Width
			MyBase.OnResize(e)
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	Public Sub CloseDropDown()
		Try
			' OnClosing cancels Close() when the cursor is over the control and DropDownAllowFocus
			' is on, so a second close with ItemClicked follows, which OnClosing never cancels.
			' Items(0) exists only after a DropDownControl has been set; before that there is
			' nothing more to close.
			Me.Popup.Close()
			If Popup.Items.Count = 0 Then Return
			If Popup.Items(0).Visible Then Popup.Close(ToolStripDropDownCloseReason.ItemClicked)
			If Popup.Items(0).Visible Then Stop
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
	''' <summary>
	''' The popup closes once the hosted control has finished validation.
	''' </summary>
	Private Sub OnDropDownControlValidated() Handles _DropDownControl.Validated
		Me.CloseDropDown()
	End Sub
	''' <summary>
	''' Entering the display area closes the popup. The focus call in OnClosed also enters it.
	''' </summary>
	Private Sub OnDisplayAreaEnter() Handles _DisplayArea.Enter
		Me.CloseDropDown()
	End Sub
	''' <summary>
	''' Follows the display area's reading direction: right-to-left puts the button on the left
	''' edge, and anything else puts it on the right.
	''' </summary>
	Protected Sub OnDisplayAreaRightToLeftChanged() Handles _DisplayArea.RightToLeftChanged
		Try
			If _DisplayArea.RightToLeft = RightToLeft.Yes Then
				If Me.Dock <> DockStyle.Left Then Dock = DockStyle.Left
			Else
				If Me.Dock <> DockStyle.Right Then Dock = DockStyle.Right
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub
#Region "<<NOT SERIALIZE>>"
	''' <summary>
	''' Members in this region are hidden from the designer and from serialization. Dock accepts
	''' only Left and Right. An equal value, or any other style including None, is ignored.
	''' </summary>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Overrides Property Dock As DockStyle
		Get
			Return MyBase.Dock
		End Get
		Set(value As DockStyle)
			Try
				Select Case value
					Case MyBase.Dock
						Return
					Case DockStyle.Right, DockStyle.Left
						MyBase.Dock = value
					Case Else
						Return
				End Select
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End Set
	End Property
	''' <summary>
	''' Writes are ignored, which keeps the Hand cursor the constructor set through MyBase.
	''' </summary>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	<ComponentModel.DesignOnly(True)>
	Public Overrides Property Cursor As Cursor
		Get
			Return MyBase.Cursor
		End Get
		Set(value As Cursor)
		End Set
	End Property
	''' <summary>
	''' Writes to Text are ignored.
	''' </summary>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Overrides Property Text As String
		Get
			Return MyBase.Text
		End Get
		Set(value As String)
		End Set
	End Property
	''' <summary>
	''' These Shadows properties discard writes made through a DropDownButton reference, and
	''' Obsolete makes such use warn at compile time. Code that reaches them as a PictureBox or
	''' Control, or through MyBase as the constructor does, still sets the base value.
	''' </summary>
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property BackgroundImageLayout As ImageLayout
		Get
			Return MyBase.BackgroundImageLayout
		End Get
		Set(value As ImageLayout)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property SizeMode As PictureBoxSizeMode
		Get
			Return MyBase.SizeMode
		End Get
		Set(value As PictureBoxSizeMode)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property TabStop As Boolean
		Get
			Return MyBase.TabStop
		End Get
		Set(value As Boolean)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property TabIndex As Integer
		Get
			Return MyBase.TabIndex
		End Get
		Set(value As Integer)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Location As Point
		Get
			Return MyBase.Location
		End Get
		Set(value As Point)
		End Set
	End Property
	''' <summary>
	''' Size writes through this type are ignored. OnResize would reset the width anyway.
	''' </summary>
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Size As System.Drawing.Size
		Get
			Return MyBase.Size
		End Get
		Set(value As Size)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Image As Image
		Get
			Return MyBase.Image
		End Get
		Set(value As Image)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property BackgroundImage As Image
		Get
			Return MyBase.BackgroundImage
		End Get
		Set(value As Image)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property AutoSize As Boolean
		Get
			Return MyBase.AutoSize
		End Get
		Set(value As Boolean)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property BackColor As Color
		Get
			Return MyBase.BackColor
		End Get
		Set(value As Color)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property ForeColor As Color
		Get
			Return MyBase.ForeColor
		End Get
		Set(value As Color)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property AccessibleDescription As String
		Get
			Return MyBase.AccessibleDescription
		End Get
		Set(value As String)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property AccessibleName As String
		Get
			Return MyBase.AccessibleName
		End Get
		Set(value As String)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property AccessibleRole As AccessibleRole
		Get
			Return MyBase.AccessibleRole
		End Get
		Set(value As AccessibleRole)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Anchor As AnchorStyles
		Get
			Return MyBase.Anchor
		End Get
		Set(value As AnchorStyles)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property ContextMenuStrip As ContextMenuStrip
		Get
			Return MyBase.ContextMenuStrip
		End Get
		Set(value As ContextMenuStrip)
		End Set
	End Property
	''' <summary>
	''' Enabled writes through this type are ignored, so the button cannot be disabled this way.
	''' </summary>
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Enabled As Boolean
		Get
			Return MyBase.Enabled
		End Get
		Set(value As Boolean)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property ErrorImage As Image
		Get
			Return MyBase.ErrorImage
		End Get
		Set(value As Image)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property ImageLocation As String
		Get
			Return MyBase.ImageLocation
		End Get
		Set(value As String)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property InitialImage As Image
		Get
			Return MyBase.InitialImage
		End Get
		Set(value As Image)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Margin As Padding
		Get
			Return MyBase.Margin
		End Get
		Set(value As Padding)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property MaximumSize As Size
		Get
			Return MyBase.MaximumSize
		End Get
		Set(value As Size)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property MinimumSize As Size
		Get
			Return MyBase.MinimumSize
		End Get
		Set(value As Size)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Padding As Padding
		Get
			Return MyBase.Padding
		End Get
		Set(value As Padding)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Tag As Object
		Get
			Return MyBase.Tag
		End Get
		Set(value As Object)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property UseWaitCursor As Boolean
		Get
			Return MyBase.UseWaitCursor
		End Get
		Set(value As Boolean)
		End Set
	End Property
	<Obsolete>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property WaitOnLoad As Boolean
		Get
			Return MyBase.WaitOnLoad
		End Get
		Set(value As Boolean)
		End Set
	End Property
	''' <summary>
	''' Unlike the others, Visible passes writes through and is only hidden from the designer.
	''' </summary>
	<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	<ComponentModel.Browsable(False)>
	Public Shadows Property Visible As Boolean
		Get
			Return MyBase.Visible
		End Get
		Set(value As Boolean)
			MyBase.Visible = value
		End Set
	End Property
#End Region
	''' <summary>
	''' The property read and written on the hosted control when values are copied. "Text" or an
	''' empty name means its Text.
	''' </summary>
	<ComponentModel.DefaultValue("Text")>
	Public Property DropDownControlValuePropertyName As String
	''' <summary>
	''' The same setting for the display area.
	''' </summary>
	<ComponentModel.DefaultValue("Text")>
	Public Property DisplayAreaValuePropertyName As String
End Class
