' Implements a Windows Forms button whose face is split into a main part and a narrow drop-down
' strip on the right, with all drawing done by the control itself. Mouse, keyboard and menu events
' all call UpdatePartState, which picks one PartState from the live pointer position, the mouse
' buttons, a pending Space press and whether this button's menu is open; setting CurrentPartState
' repaints at once. OnPaint maps that state to a push-button state, draws the flat or standard
' background, then the text and image inside the main rectangle, and finally the separator and
' arrow in the strip. A click on the main part acts like a dialog button, while the strip, or the
' whole face with AlwaysDropDown, raises SplitClick and opens the attached ContextMenuStrip below
' the control. A Shared field remembers which button opened its menu, so only that button shows
' the pressed-split look.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Text

Namespace Brarevia.NetButton
#Region "NetSplitButton"
	''' <summary>
	''' Represents Windows Vista Split button control.
	''' </summary>
	<DefaultEvent("Click"), DefaultProperty("Text"), ToolboxBitmap(GetType(NetSplitButton), "NetSplitButton.bmp")> _
	Public Class NetSplitButton : Inherits Control : Implements IButtonControl

#Region "Constants"
		''' <summary>
		''' Default values for the public properties. The field initializers and DefaultValue
		''' attributes below restate most of them as literals, so changing a default means editing
		''' those places too.
		''' </summary>
		Private Const DefaultAlwaysDropDown As Boolean = False
		Private Const DefaultAutoEllipsis As Boolean = False
		Private Const DefaultAutoSize As Boolean = False
		Private Const DefaultAutoSizeMode As System.Windows.Forms.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
		Private Const DefaultPreventEnterSpaceKeys As Boolean = False
		Private Const DefaultDialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
		Private Const DefaultDoubleClickEnabled As Boolean = False
		Private Const DefaultFlatStyle As System.Windows.Forms.FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Private Const DefaultImageAlign As ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
		Private Const DefaultImageIndex As Integer = -1
		Private Const DefaultImeMode As System.Windows.Forms.ImeMode = System.Windows.Forms.ImeMode.NoControl
		''' <summary>
		''' Multiplies the arrow glyph's half-width of 3 px and half-height of 1.5 px. At 1.5 the
		''' triangle is 9 px wide and 4.5 px tall.
		''' </summary>
		Private Const DefaultSplitGlyphScaling As Single = 1.5F
		''' <summary>
		''' Width in pixels of the drop-down strip at the right edge. The SplitSize setter clamps it
		''' to the range 0 to Width.
		''' </summary>
		Private Const DefaultSplitSize As Integer = 24
		Private Const DefaultTextAlign As ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
		Private Const DefaultTextImageRelation As System.Windows.Forms.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
		Private Const DefaultUseCompatibleTextRendering As Boolean = False
		Private Const DefaultUseMnemonic As Boolean = True
		Private Const DefaultUseVisualStyleBackColor As Boolean = True
#End Region

#Region "Private Variables"
		''' <summary>
		''' Indicates whether the SplitButton always show the drop down arrow.
		''' </summary>
		Private myAlwaysDropDown As Boolean = False
		''' <summary>
		''' Backs the overridden ContextMenuStrip property. It is the menu that ShowDropDownMenu
		''' opens and OnKeyUp toggles.
		''' </summary>
		Private myContextMenu As ContextMenuStrip
		''' <summary>
		''' A single delegate instance is kept so the ContextMenuStrip setter can detach from the
		''' old menu the same handler it attached.
		''' </summary>
		Private ReadOnly myMenuVisibleChangedHandler As New EventHandler(AddressOf myContextMenu_VisibleChanged)
		''' <summary>
		''' Visual state of the SplitButton control.
		''' </summary>
		Private myButtonState As PartState = PartState.Normal
		''' <summary>
		''' Indicates whether the backgrount is drawn using visual styles, if visual styles are supported.
		''' </summary>
		Private myUseVisualStyleBackColor As Boolean = True
		Private myAutoEllipsis As Boolean = False
		Private myPreventEnterSpaceKeys As Boolean = False
		''' <summary>
		''' Specifies whether text rendering shoud be compatible with previous releases of Windows Forms.
		''' </summary>
		Private myUseCompatibleTextRendering As Boolean = False
		''' <summary>
		''' Indicates whether a Space press on the focused button awaits its key up.
		''' </summary>
		Private mySpacePending As Boolean
		''' <summary>
		''' Gets or sets a value that is returned to the parent form when the button is clicked.
		''' </summary>
		Private myDialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
		Private myDoubleClickEnabled As Boolean = False

		Private myFlatStyle As FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Private myImage As Image
		Private myImageAlign As ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
		''' <summary>
		''' The value -1 means no index is chosen. The ImageIndex and ImageKey setters reset each
		''' other, so normally only one selector is active.
		''' </summary>
		Private myImageIndex As Integer = -1
		Private myImageKey As String = String.Empty
		Private myImageList As ImageList
		''' <summary>
		''' Holds the live flat settings. ResetFlatAppearance swaps in a new instance, so any
		''' reference held to the old one stops affecting painting.
		''' </summary>
		Private myFlatAppearance As New NetSplitButtonAppearance(Me)
		''' <summary>
		''' A fresh instance kept only for comparison in ShouldSerializeFlatAppearance.
		''' </summary>
		Private ReadOnly myDefaultFlatAppearance As New NetSplitButtonAppearance(Me)
		Private mySplitGlyphScaling As Single = DefaultSplitGlyphScaling
		''' <summary>
		''' Gets or sets width of the split button part.
		''' </summary>
		Private mySplitSize As Integer = DefaultSplitSize
		''' <summary>
		''' Optional images for the strip, indexed by the numeric value of PartState. Image 0 is
		''' used when a state's index is beyond the list.
		''' </summary>
		Private mySplitImageList As ImageList
		Private myTextAlign As ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
		Private myTextImageRelation As TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
		Private myUseMnemonic As Boolean = True
		''' <summary>
		''' Shared by all instances: the button whose ShowDropDownMenu last opened a menu. It is
		''' cleared when that menu hides or is toggled off. UpdatePartState shows PressedSplit only
		''' when this equals Me, so a menu shared by two buttons marks only the button that opened
		''' it.
		''' </summary>
		Private Shared current As NetSplitButton
#End Region

		''' <summary>
		''' Initializes a new instance of the NetSplitButton class.
		''' </summary>
		Public Sub New()
			MyBase.New()
			' UserPaint with AllPaintingInWmPaint makes OnPaint draw everything, with no separate
			' background erase. Double buffering avoids flicker. ResizeRedraw repaints on every
			' resize, because the strip's position depends on the width.
			SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			SetStyle(ControlStyles.UserPaint, True)
			DoubleBuffered = True
			ResizeRedraw = True
		End Sub

#Region "Events"

#Region "Property Changed Events"

		''' <summary>
		''' Occurs when AutoSize property has changed
		''' </summary>
		<Browsable(True), Description("Occurs when AutoSize property has changed"), Category("Property Changed")> _
		Public Shadows Custom Event AutoSizeChanged As EventHandler
			AddHandler(ByVal value As EventHandler)
				' Re-declared with Browsable(True) so it shows in the designer's event list.
				' Handlers attach to the base event, so the base class still raises them.
				AddHandler MyBase.AutoSizeChanged, value
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				RemoveHandler MyBase.AutoSizeChanged, value
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				' Raising goes through the base OnAutoSizeChanged, which in turn raises the base
				' event.
				MyBase.OnAutoSizeChanged(e)
			End RaiseEvent
		End Event

#End Region

#Region "Action Events"

		''' <summary>
		''' Occurs when the dropdown menu is about to be shown.
		''' </summary>
		<Category("Action"), Browsable(True), Description("Occurs before the context menu is shown")> _
		Public Event MenuShowing As EventHandler

		''' <summary>
		''' Occurs when the split part is clicked.
		''' </summary>
		<Category("Action"), Browsable(True), Description("Occurs when the split part is clicked")> _
		Public Event SplitClick As EventHandler

		''' <summary>
		''' Occurs when the split part is double-clicked.
		''' </summary>
		<Category("Action"), Browsable(True), Description("Occurs when the split part is double-clicked")> _
		Public Event SplitDoubleClick As EventHandler

#End Region

#End Region

#Region "Private Methods"

		''' <summary>
		''' This is used for the TextRenderer path; GetStringFormat builds the matching
		''' StringFormat for compatible rendering. Keep both in step so measuring and drawing agree.
		''' NoPrefix shows '&amp;' literally, while HidePrefix still treats it as a prefix but hides
		''' the underline.
		''' </summary>
		Private Function GetTextFormatFlags() As TextFormatFlags
			' Example: with UseMnemonic on and keyboard cues hidden, the result is TextBoxControl,
			' WordBreak and HidePrefix, so "&Save" draws as "Save" with no underline.
			Dim r As New TextFormatFlags
			r = r Or TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak
			If RightToLeft = RightToLeft.Yes Then
				r = r Or TextFormatFlags.RightToLeft
			End If
			If Not UseMnemonic Then
				r = r Or TextFormatFlags.NoPrefix
			End If
			If Not ShowKeyboardCues Then
				r = r Or TextFormatFlags.HidePrefix
			End If
			If AutoEllipsis Then
				r = r Or TextFormatFlags.EndEllipsis
			End If
			Return r
		End Function

		''' <summary>
		''' The StringFormat counterpart of GetTextFormatFlags, used by DrawString and
		''' MeasureString. Mnemonics are a three-way choice: None when UseMnemonic is off, otherwise
		''' Show or Hide by ShowKeyboardCues. The caller must dispose the result; DrawText and
		''' ResizeToContents do.
		''' </summary>
		Private Function GetStringFormat() As StringFormat
			Dim result As New StringFormat()
			If (Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes) Then
				result.FormatFlags = (result.FormatFlags Or StringFormatFlags.DirectionRightToLeft)
			End If
			If Not UseMnemonic Then
				result.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
			ElseIf (Me.ShowKeyboardCues) Then
				result.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
			Else
				result.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide
			End If
			If Me.AutoEllipsis Then
				' LineLimit drops a partly visible last line, so the ellipsis lands on the last
				' whole line that fits.
				result.Trimming = StringTrimming.EllipsisCharacter
				result.FormatFlags = (result.FormatFlags Or StringFormatFlags.LineLimit)
			End If
			Return result
		End Function


		''' <summary>
		''' Priority is the explicit Image, then the ImageList entry by index when in range, then by
		''' key. Example: with Image Nothing, index 5 in a three-image list and key "ok" present,
		''' the "ok" image is returned; without that key, Nothing.
		''' </summary>
		Private Function GetImage() As Image
			If myImage IsNot Nothing Then
				Return myImage
			End If
			If myImageList IsNot Nothing Then
				If myImageIndex <> -1 Then
					If myImageIndex < myImageList.Images.Count Then
						Return myImageList.Images(myImageIndex)
					End If
				End If
				If Not String.IsNullOrEmpty(myImageKey) Then
					If myImageList.Images.ContainsKey(myImageKey) Then
						Return myImageList.Images(myImageKey)
					End If
				End If
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Runs during key preprocessing, before OnKeyDown. With PreventEnterSpaceKeys, returning
		''' True consumes Enter and Space here. keyData includes modifiers, so Ctrl+Enter does not
		''' match Keys.Enter. Plain Enter clicks immediately when focus cues are shown and otherwise
		''' falls to the base handling.
		''' </summary>
		Protected Overrides Function ProcessCmdKey(ByRef message As Message, ByVal keyData As Keys) As Boolean
			If keyData = Keys.Enter OrElse keyData = Keys.Space Then
				If PreventEnterSpaceKeys Then
					Return True
				End If
			End If
			If (keyData = Keys.Enter) AndAlso Me.ShowFocusCues Then
				Me.OnClick(EventArgs.Empty)
				Return True
			Else
				Return MyBase.ProcessCmdKey(message, keyData)
			End If
		End Function

		''' <summary>
		''' When IsMnemonic finds the character after '&amp;' in Text matching charCode, the button
		''' clicks through OnClick. With UseMnemonic off, the base handling decides.
		''' </summary>
		Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
			If UseMnemonic Then
				If IsMnemonic(charCode, Text) Then
					Me.OnClick(EventArgs.Empty)
					Return True
				End If
			End If
			Return MyBase.ProcessMnemonic(charCode)
		End Function

		''' <summary>
		''' A designer serialization hook found by its name. BackColor is written only when it
		''' differs from Control.DefaultBackColor; ResetBackColor is its pair.
		''' </summary>
		Private Function ShouldSerializeBackColor() As Boolean
			Return Not BackColor.Equals(Control.DefaultBackColor)
		End Function

		''' <summary>
		''' The same hook for FlatAppearance. It compares the live settings with the untouched
		''' default instance through Equals.
		''' </summary>
		Private Function ShouldSerializeFlatAppearance() As Boolean
			Return Not myFlatAppearance.Equals(myDefaultFlatAppearance)
		End Function


		''' <summary>
		''' Fires when the attached menu shows and when it hides. Clearing current on hide lets
		''' UpdatePartState leave PressedSplit. Update paints now rather than at the next idle
		''' paint.
		''' </summary>
		Private Sub myContextMenu_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			If Not ContextMenuStrip.Visible Then
				current = Nothing
			End If
			UpdatePartState()
			Invalidate()
			Update()
		End Sub

#End Region

#Region "Overrides"


		''' <summary>
		''' The IButtonControl hook a form calls when it makes this its accept button or stops doing
		''' so. The value is not stored; only a refresh runs.
		''' </summary>
		Public Overridable Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
			Refresh()
		End Sub

		''' <summary>
		''' Raised by ShowDropDownMenu just before the menu opens, so handlers can fill in or change
		''' the menu items.
		''' </summary>
		Protected Overridable Sub OnBeforeMenuShown(ByVal eventArgs As EventArgs)
			RaiseEvent MenuShowing(Me, eventArgs)
		End Sub

		''' <summary>
		''' Routes every click, including Enter, mnemonics and PerformClick. If the pointer is over
		''' the strip or AlwaysDropDown is set, only SplitClick is raised, not Click.
		''' MouseIsDropDown reads the live pointer position, so a keyboard click with the cursor
		''' resting on the strip also counts as a split click.
		''' </summary>
		Protected Overrides Sub OnClick(ByVal ea As System.EventArgs)
			License.CheckLicense()
			If (Me.MouseIsDropDown OrElse Me.AlwaysDropDown) Then
				Me.OnSplitButtonClick(ea)
			Else
				' Skipping this while the menu is open keeps a press that opened the menu from
				' also acting as a main click.
				If Me.myContextMenu Is Nothing OrElse Not Me.myContextMenu.Visible Then
					Dim parentForm As Form = FindForm()
					If Not parentForm Is Nothing Then
						' On a modal form, setting DialogResult to anything but None closes the
						' form. The form's value is set before Click handlers run, so they can
						' still change it.
						parentForm.DialogResult = myDialogResult
					End If
					MyBase.OnClick(ea)
				End If
			End If
		End Sub

		''' <summary>
		''' DoubleClick reaches subscribers only when DoubleClickEnabled is set. A double click on
		''' the strip raises both DoubleClick and SplitDoubleClick.
		''' </summary>
		Protected Overrides Sub OnDoubleClick(ByVal ea As System.EventArgs)
			If DoubleClickEnabled Then
				MyBase.OnDoubleClick(ea)
				If Me.MouseIsDropDown OrElse AlwaysDropDown Then
					OnSplitButtonDoubleClick(ea)
				End If
			End If
		End Sub

		Protected Overrides Sub OnEnabledChanged(ByVal ea As System.EventArgs)
			' The state is updated before the base call, so the Disabled look is already in place
			' when EnabledChanged handlers run.
			Me.UpdatePartState()
			MyBase.OnEnabledChanged(ea)
		End Sub

		Protected Overrides Sub OnGotFocus(ByVal ea As System.EventArgs)
			MyBase.OnGotFocus(ea)
			' The overridden Refresh recomputes the part state and repaints, so the focus
			' rectangle and focus-dependent separator insets appear at once.
			Me.Refresh()
		End Sub


		''' <summary>
		''' Space down only marks a pending press; the click happens on key up in OnKeyUp.
		''' SuppressKeyPress stops a KeyPress event for the space character.
		''' </summary>
		Protected Overrides Sub OnKeyDown(ByVal kea As KeyEventArgs)
			If kea.KeyCode = Keys.Space Then
				If Me.Focused Then
					Me.mySpacePending = True
				End If
				Me.UpdatePartState()
				kea.Handled = True
				kea.SuppressKeyPress = True
			End If
			MyBase.OnKeyDown(kea)
		End Sub

		Protected Overrides Sub OnKeyUp(ByVal kea As KeyEventArgs)

			' Toggles the menu when a menu is attached and either Ctrl+Space is released, Ctrl is
			' released while a Space press is pending, or (with any menu) Space or Enter is
			' released with AlwaysDropDown set and PreventEnterSpaceKeys off. Every other Space
			' release after a focused Space press becomes a normal click.
			If (Me.myContextMenu IsNot Nothing AndAlso _
				((kea.Modifiers = Keys.Control AndAlso (kea.KeyCode = Keys.Space Or Me.mySpacePending)) _
				OrElse (kea.KeyCode = Keys.ControlKey AndAlso Me.mySpacePending))) _
				OrElse ((kea.KeyCode = Keys.Space OrElse kea.KeyCode = Keys.Enter) AndAlso Me.AlwaysDropDown AndAlso Not Me.PreventEnterSpaceKeys) Then
				' The pending flag is cleared first, so this release toggles the menu and does not
				' also click.
				Me.mySpacePending = False
				If Me.myContextMenu Is Nothing OrElse Not Me.myContextMenu.Visible Then
					Me.ShowDropDownMenu()
				Else
					' Hiding raises VisibleChanged, whose handler also clears current and
					' repaints; current is cleared here as well in case the event doesn't fire.
					Me.myContextMenu.Hide()
					current = Nothing
				End If
			Else
				' A plain Space release clicks only if the matching key down was seen while
				' focused. Enter never clicks here; ProcessCmdKey handles it.
				If Me.mySpacePending Then
					If kea.KeyCode = Keys.Space Then
						Me.mySpacePending = False
						Me.OnClick(EventArgs.Empty)
					End If
				End If
			End If


			' Recomputed after the flag changes, so the face returns from Pressed to Hot or
			' Normal.
			Me.UpdatePartState()
			MyBase.OnKeyUp(kea)
		End Sub

		Protected Overrides Sub OnLostFocus(ByVal ea As System.EventArgs)
			MyBase.OnLostFocus(ea)
			' Repaints to remove the focus rectangle and reset the focus-dependent insets.
			Me.Refresh()
		End Sub

		Protected Overrides Sub OnMouseCaptureChanged(ByVal ea As System.EventArgs)
			' Capture affects how OnPaint maps the Normal state (Hot while capturing), so the face
			' is repainted immediately.
			Invalidate()
			Update()
			MyBase.OnMouseCaptureChanged(ea)
		End Sub

		''' <summary>
		''' The menu opens on press, not on release: from the strip, from anywhere with
		''' AlwaysDropDown, or on a right-button press anywhere. ShowDropDownMenu sets current after
		''' Show, so the UpdatePartState that follows is what brings up PressedSplit. Taking focus
		''' lets the keyboard paths work next.
		''' </summary>
		Protected Overrides Sub OnMouseDown(ByVal mea As System.Windows.Forms.MouseEventArgs)
			If Enabled Then
				If AlwaysDropDown OrElse MouseIsDropDown OrElse mea.Button = Windows.Forms.MouseButtons.Right Then
					ShowDropDownMenu()
				End If
				UpdatePartState()
				Focus()
			End If
			MyBase.OnMouseDown(mea)
		End Sub


		Protected Overrides Sub OnMouseLeave(ByVal ea As System.EventArgs)
			If Me.Enabled Then
				' Mouse move, leave and up only recompute the state from the live pointer.
				' CurrentPartState repaints only when the state changes, so moving within one part
				' costs no paint.
				Me.UpdatePartState()
			End If
			MyBase.OnMouseLeave(ea)
		End Sub

		Protected Overrides Sub OnMouseMove(ByVal mea As System.Windows.Forms.MouseEventArgs)
			If Me.Enabled Then
				Me.UpdatePartState()
			End If
			MyBase.OnMouseMove(mea)
		End Sub


		Protected Overrides Sub OnMouseUp(ByVal mea As System.Windows.Forms.MouseEventArgs)
			If Me.Enabled Then
				Me.UpdatePartState()
			End If
			MyBase.OnMouseUp(mea)
		End Sub

		''' <summary>
		''' Both halves share one push-button state, and the strip is told apart only by the
		''' separator and the split image. Normal becomes Default when focused (the default-button
		''' look), Hot while capturing, and Normal otherwise. Popup draws like Flat. The order
		''' matters: the background goes first, then text, and DrawDropDown runs last because it
		''' changes Graphics settings.
		''' </summary>
		Protected Overrides Sub OnPaint(ByVal pea As System.Windows.Forms.PaintEventArgs)
			'Draw background

			Dim rbs As System.Windows.Forms.VisualStyles.PushButtonState = Windows.Forms.VisualStyles.PushButtonState.Default
			If myButtonState = PartState.Normal Then
				If Focused Then
					rbs = Windows.Forms.VisualStyles.PushButtonState.Default
				ElseIf Capture Then
					rbs = Windows.Forms.VisualStyles.PushButtonState.Hot
				Else
					rbs = Windows.Forms.VisualStyles.PushButtonState.Normal
				End If
			ElseIf myButtonState = PartState.HotSplit OrElse myButtonState = PartState.Hot Then
				rbs = Windows.Forms.VisualStyles.PushButtonState.Hot
			ElseIf myButtonState = PartState.PressedSplit OrElse myButtonState = PartState.Pressed Then
				rbs = Windows.Forms.VisualStyles.PushButtonState.Pressed
			ElseIf myButtonState = PartState.Disabled Then
				rbs = Windows.Forms.VisualStyles.PushButtonState.Disabled
			End If
			If FlatStyle = Windows.Forms.FlatStyle.Flat OrElse FlatStyle = Windows.Forms.FlatStyle.Popup Then
				DrawFlatBackground(pea.Graphics, rbs)
			ElseIf FlatStyle = Windows.Forms.FlatStyle.Standard Then
				DrawStandardBackground(pea.Graphics, rbs)
			End If
			DrawText(pea.Graphics)
			DrawDropDown(pea.Graphics)
			MyBase.OnPaint(pea)
		End Sub

		Protected Overridable Sub OnSplitButtonClick(ByVal eventArgs As EventArgs)
			RaiseEvent SplitClick(Me, eventArgs)
		End Sub

		Protected Overridable Sub OnSplitButtonDoubleClick(ByVal eventArgs As EventArgs)
			RaiseEvent SplitDoubleClick(Me, eventArgs)
		End Sub

		''' <summary>
		''' Without a MouseOverBackColor, the Hot state brightens dark backgrounds by 20 percent and
		''' darkens light ones by 10 percent, clamped at 255. Example: BackColor (100,100,100) has
		''' brightness 0.39, so the factor is 1.2 and the fill is (120,120,120). The Pressed state
		''' first lightens the base (ControlLightLight for the system control color), then applies
		''' the same factor rule.
		''' </summary>
		Private Sub DrawFlatBackground(ByVal g As Graphics, ByVal rbs As System.Windows.Forms.VisualStyles.PushButtonState)
			Dim backBrush As SolidBrush
			Select Case rbs
				Case Windows.Forms.VisualStyles.PushButtonState.Normal
					backBrush = New SolidBrush(BackColor)
					Exit Select
				Case Windows.Forms.VisualStyles.PushButtonState.Hot
					If Color.Empty = FlatAppearance.MouseOverBackColor Then
						Dim factor As Single = (If(BackColor.GetBrightness() < 0.5F, 1.2F, 0.9F))
						backBrush = New SolidBrush(Color.FromArgb(Math.Min(255, CInt(factor * BackColor.R)), Math.Min(255, CInt(factor * BackColor.G)), Math.Min(255, CInt(factor * BackColor.B))))
					Else
						backBrush = New SolidBrush(FlatAppearance.MouseOverBackColor)
					End If
					Exit Select
				Case Windows.Forms.VisualStyles.PushButtonState.Pressed
					If Color.Empty = FlatAppearance.MouseDownBackColor Then
						Dim baseColor As Color = If(BackColor = SystemColors.Control, SystemColors.ControlLightLight, ControlPaint.LightLight(BackColor))
						Dim factor As Single = (If(baseColor.GetBrightness() < 0.5F, 1.2F, 0.9F))
						backBrush = New SolidBrush(Color.FromArgb(CInt(factor * baseColor.R), CInt(factor * baseColor.G), CInt(factor * baseColor.B)))
					Else
						backBrush = New SolidBrush(FlatAppearance.MouseDownBackColor)
					End If
					Exit Select
				Case Windows.Forms.VisualStyles.PushButtonState.Disabled
					backBrush = New SolidBrush(BackColor)
					Exit Select
				Case Windows.Forms.VisualStyles.PushButtonState.Default
					backBrush = New SolidBrush(BackColor)
					Exit Select
			End Select
			' Focus thickens the border by 1 px. The fill is inset by borderSize on each side, and
			' four strips of borderSize are painted around it. Example: a 60x23 button with
			' BorderSize 1 gets borderSize 2 when focused, so the fill is 56x19 at (2,2). The
			' border falls back to ForeColor when BorderColor is empty.
			Dim borderSize As Integer = FlatAppearance.BorderSize
			If Me.Focused Then
				borderSize += 1
			End If
			Dim rect As Rectangle = ClientRectangle
			rect.Inflate(-borderSize, -borderSize)
			g.FillRectangle(backBrush, rect)

			rect = ClientRectangle
			Dim borderBrush As SolidBrush = (If(Color.Empty = FlatAppearance.BorderColor, New SolidBrush(ForeColor), New SolidBrush(FlatAppearance.BorderColor)))

			g.FillRectangle(borderBrush, rect.X, rect.Y, borderSize, rect.Height) 'left
			g.FillRectangle(borderBrush, rect.X + rect.Width - borderSize, rect.Y, borderSize, rect.Height) 'Right
			g.FillRectangle(borderBrush, rect.X + borderSize, rect.Y, rect.Width - (2 * borderSize), borderSize) 'top
			g.FillRectangle(borderBrush, rect.X + borderSize, rect.Y + rect.Height - borderSize, rect.Width - (2 * borderSize), borderSize) 'Bottom

			If Me.Focused AndAlso Me.ShowFocusCues Then
				' The dotted focus rectangle sits 3 px inside the border and is shrunk by 1 px
				' because DrawRectangle covers width plus one pixel. Example: borderSize 2 on
				' 60x23 gives an offset of 5, so the rectangle is (5,5) and 49x12.
				Dim focusRectOffset As Integer = borderSize + 3
				Dim focusRect As Rectangle = ClientRectangle
				focusRect.Inflate(-focusRectOffset, -focusRectOffset)
				focusRect.Width -= 1
				focusRect.Height -= 1
				Dim dotPen As New Pen(SystemColors.ControlDark)
				g.DrawRectangle(dotPen, focusRect)
				dotPen.Dispose()
			End If
			backBrush.Dispose()
			borderBrush.Dispose()
		End Sub


		''' <summary>
		''' Draws two things: a dark-and-light separator pair at the strip's left edge, and the
		''' arrow glyph or split image clipped to the strip. The separator is skipped with
		''' AlwaysDropDown, where the whole face is one target, and when the strip takes the full
		''' width.
		''' </summary>
		Private Sub DrawDropDown(ByVal g As Graphics)
			If Not AlwaysDropDown AndAlso SplitSize < Me.ClientSize.Width Then
				Dim pushed As Boolean
				Select Case CurrentPartState
					Case PartState.HotSplit, PartState.PressedSplit
						pushed = True
						Exit Select
					Case Else
						pushed = False
				End Select

				' When pushed, the shared SystemPens are used and must not be disposed. Otherwise
				' half-transparent pens are created here, which is why only those are disposed
				' below.
				Dim darkPen As Pen = If(pushed, SystemPens.ButtonShadow, New Pen(Color.FromArgb(128, SystemColors.ButtonShadow)))
				Dim lightPen As Pen = If(pushed, SystemPens.ButtonFace, New Pen(Color.FromArgb(128, SystemColors.ButtonFace)))
				' The vertical insets keep the separator clear of the border and the focus
				' rectangle: 4 and 5 px normally, one more each with focus cues, and one more
				' again on Standard without visual styles. Flat adds BorderSize minus 1, plus 2
				' when focused. Example: Flat, BorderSize 2 and focused gives 5+1+2 = 8 at the top
				' and 9 at the bottom.
				Dim shadeTop As Integer = If(Not Focused OrElse Not ShowFocusCues, 4, 5)
				Dim shadeBottom As Integer = If(Not Focused OrElse Not ShowFocusCues, 5, 6)

				If Focused AndAlso ShowFocusCues AndAlso Not Application.RenderWithVisualStyles Then
					If FlatStyle = FlatStyle.Standard Then
						shadeTop += 1
						shadeBottom += 1
					End If
				End If

				If FlatStyle = FlatStyle.Flat Then
					shadeTop += (FlatAppearance.BorderSize - 1)
					shadeBottom += (FlatAppearance.BorderSize - 1)
					If Focused AndAlso ShowFocusCues Then
						shadeTop += 2
						shadeBottom += 2
					End If
				End If
				g.DrawLine(darkPen, New Point(ClientRectangleDropDown.Left, ClientRectangleDropDown.Top + shadeTop), New Point(ClientRectangleDropDown.Left, ClientRectangleDropDown.Bottom - shadeBottom))
				g.DrawLine(lightPen, New Point(ClientRectangleDropDown.Left + 1, ClientRectangleDropDown.Top + shadeTop), New Point(ClientRectangleDropDown.Left + 1, ClientRectangleDropDown.Bottom - shadeBottom))
				If Not pushed Then
					darkPen.Dispose()
					lightPen.Dispose()
				End If
			End If

			If ClientRectangleDropDown.Width > 0 AndAlso ClientRectangleDropDown.Height > 0 Then
				Dim rect As Rectangle = ClientRectangleDropDown
				' For Flat, the clip width changes by 2 minus BorderSize. Example: BorderSize 1
				' widens it by 1, and BorderSize 4 narrows it by 2.
				rect.Width -= (If(FlatStyle = FlatStyle.Flat, (FlatAppearance.BorderSize - 2), 0))
				g.SetClip(rect)

				If mySplitImageList IsNot Nothing AndAlso Not mySplitImageList.Images.Empty Then
					Dim img As Image = mySplitImageList.Images(0)
					' The state's numeric value picks the image, from Normal 0 to Disabled 5.
					' Example: with three images, HotSplit (3) falls back to image 0.
					If Convert.ToInt32(CurrentPartState) < mySplitImageList.Images.Count Then
						img = mySplitImageList.Images(Convert.ToInt32(CurrentPartState))
					End If
					' In VB, >> binds looser than minus, so this is half the leftover space, which
					' centers the image. Example: a strip 24 wide with a 16 px image gives an
					' offset of 4.
					g.DrawImage(img, rect.X + (rect.Width - mySplitImageList.ImageSize.Width >> 1), rect.Y + (rect.Height - mySplitImageList.ImageSize.Height >> 1))
				Else
					' The triangle is centered one pixel left of the strip's middle. Example: a
					' strip at x=106 and 24 wide gives xCenter 117. At scaling 1.5 the corners are
					' x 112.5 and 121.5 at yCenter minus 2.25, and the tip is at 117, yCenter plus
					' 2.25.
					Dim xCenter As Single = rect.X + rect.Width / 2.0F - 1.0F
					Dim yCenter As Single = rect.Y + rect.Height / 2.0F

					' DrawDropDown runs last in OnPaint, so these Graphics settings affect nothing
					' else the control draws in this paint.
					g.CompositingQuality = CompositingQuality.Default
					' With antialiasing off, the small triangle keeps hard pixel edges.
					g.SmoothingMode = SmoothingMode.None

					' A disabled button draws the arrow in ControlDark instead of ForeColor.
					Using glyphBrush As New SolidBrush(If(Me.Enabled, ForeColor, SystemColors.ControlDark))
						g.FillPolygon(glyphBrush, New PointF() {New PointF(xCenter - (3 * SplitGlyphScaling), yCenter - (1.5F * SplitGlyphScaling)), New PointF(xCenter + (3 * SplitGlyphScaling), yCenter - (1.5F * SplitGlyphScaling)), New PointF(xCenter, yCenter + (1.5F * SplitGlyphScaling))})
					End Using
				End If


				g.ResetClip()
			End If

		End Sub

		''' <summary>
		''' ButtonRenderer draws an empty face, and DrawText adds the caption later.
		''' RenderMatchingApplicationState makes it follow the application's visual-style setting.
		''' Without visual styles, a focused button is drawn 1 px smaller and framed with a
		''' ForeColor rectangle, giving the classic default-button border.
		''' </summary>
		Private Sub DrawStandardBackground(ByVal g As Graphics, ByVal rbs As Windows.Forms.VisualStyles.PushButtonState)
			Dim buttonRect As Rectangle = ClientRectangle
			If Not Application.RenderWithVisualStyles AndAlso Focused Then
				buttonRect.Inflate(-1, -1)
			End If
			ButtonRenderer.RenderMatchingApplicationState = True
			ButtonRenderer.DrawButton(g, buttonRect, String.Empty, Font, Focused AndAlso ShowFocusCues, rbs)
			If Not Application.RenderWithVisualStyles AndAlso Focused Then
				buttonRect = ClientRectangle
				buttonRect.Width -= 1
				buttonRect.Height -= 1
				Using framePen As New Pen(ForeColor)
					g.DrawRectangle(framePen, buttonRect)
				End Using
			End If

			' Setting BackColor turns UseVisualStyleBackColor off. A BackColor fill 4 px inside
			' the edges then covers the themed face but keeps its border; it covers the strip too,
			' before DrawDropDown paints over it.
			If Not UseVisualStyleBackColor Then
				' Only paint when the visual style back color is not used
				Dim r As Rectangle = ClientRectangle
				r.Inflate(-4, -4)
				Using fillBrush As New SolidBrush(BackColor)
					g.FillRectangle(fillBrush, r)
				End Using
			End If
		End Sub

		''' <summary>
		''' Skipped when the strip covers the whole width. Example for Standard at 130x23 with
		''' SplitSize 24: the main part is 106 wide, the 4 px inset gives (4,4) at 98x15, widening
		''' by the inset gives 102, and removing no padding but 2 px gives a 100x15 layout box.
		''' </summary>
		Private Sub DrawText(ByVal g As Graphics)
			If SplitSize >= Me.ClientSize.Width Then
				Return
			End If

			Dim inset As Integer
			If FlatStyle = Windows.Forms.FlatStyle.Flat Then
				inset = FlatAppearance.BorderSize
			Else
				inset = 4
			End If
			Dim contentRect As Rectangle = ClientRectangleMain
			contentRect.Inflate(-inset, -inset)
			' Adding the inset back lets content run up to the separator instead of stopping 4 px
			' short of it.
			contentRect.Width += inset
			If FlatStyle = Windows.Forms.FlatStyle.Flat Then
				contentRect.Inflate(-5, -5)
			End If
			Dim rect As Rectangle = ClientRectangleMain
			rect.Inflate(-inset, -inset)
			rect.Width += inset
			' Clipping to the main part keeps long text and large images out of the strip.
			g.SetClip(rect)

			Dim brushLabel As New SolidBrush(ForeColor)
			Dim contentLocation As Rectangle = contentRect
			contentLocation.X += Padding.Left
			contentLocation.Y += Padding.Top
			contentLocation.Width -= Padding.Left + Padding.Right + 2
			contentLocation.Height -= Padding.Top + Padding.Bottom
			Dim tff As TextFormatFlags = GetTextFormatFlags()
			Dim sf As StringFormat = GetStringFormat()
			Dim textBounds As Rectangle
			' Only the measured size is used here; TextAlign sets the position below. The
			' compatible path measures with Graphics, limited to the layout width, and adds 2 px
			' in total.
			If UseCompatibleTextRendering Then
				Dim extent As SizeF = g.MeasureString(Text, Font, contentLocation.Width, sf)
				Dim measured As Size = extent.ToSize()
				measured.Width += 1
				measured.Width += 1
				textBounds = New Rectangle(New Point(0, 0), measured)
			Else
				Dim measured As Size = TextRenderer.MeasureText(Text, Font, New Size(contentLocation.Width, contentLocation.Height), tff)
				textBounds = New Rectangle(New Point(0, 0), measured)
			End If
			Dim buttonImage As Image = GetImage()
			Dim imageLocation As Rectangle
			' Image and text are placed by their own alignments, independently, so with both
			' centered they overlap.
			If buttonImage IsNot Nothing Then
				imageLocation = New Rectangle(New Point(0, 0), buttonImage.Size)
				If ContentAlignment.TopLeft = ImageAlign OrElse ContentAlignment.MiddleLeft = ImageAlign OrElse ContentAlignment.BottomLeft = ImageAlign Then
					imageLocation.X = contentLocation.Left
				ElseIf ContentAlignment.TopCenter = ImageAlign OrElse ContentAlignment.MiddleCenter = ImageAlign OrElse ContentAlignment.BottomCenter = ImageAlign Then
					' Example: a layout box at x=4, 100 wide, with a 16 px image gives Fix(50 - 8)
					' + 4 + 1 = 47.
					imageLocation.X = CInt(Fix(contentLocation.Width / 2F - imageLocation.Width / 2F)) + contentLocation.X + 1
				ElseIf ContentAlignment.TopRight = ImageAlign OrElse ContentAlignment.MiddleRight = ImageAlign OrElse ContentAlignment.BottomRight = ImageAlign Then
					imageLocation.X = contentLocation.Right - imageLocation.Width
				End If
				If ContentAlignment.TopLeft = ImageAlign OrElse ContentAlignment.TopCenter = ImageAlign OrElse ContentAlignment.TopRight = ImageAlign Then
					imageLocation.Y = contentLocation.Top
				ElseIf ContentAlignment.MiddleLeft = ImageAlign OrElse ContentAlignment.MiddleCenter = ImageAlign OrElse ContentAlignment.MiddleRight = ImageAlign Then
					' Fix truncates toward zero, so an odd leftover height puts the extra pixel
					' below the image.
					imageLocation.Y = CInt(Fix(contentLocation.Height / 2F - imageLocation.Height / 2F)) + contentLocation.Y
				ElseIf ContentAlignment.BottomLeft = ImageAlign OrElse ContentAlignment.BottomCenter = ImageAlign OrElse ContentAlignment.BottomRight = ImageAlign Then
					imageLocation.Y = contentLocation.Bottom - imageLocation.Height
				End If
				If Enabled Then
					' Drawn unscaled, so an image larger than the layout box is cut off by the
					' clip.
					g.DrawImageUnscaled(buttonImage, imageLocation)
				Else
					ControlPaint.DrawImageDisabled(g, buttonImage, imageLocation.X, imageLocation.Y, BackColor)
				End If
			End If
			If ContentAlignment.TopLeft = TextAlign OrElse ContentAlignment.MiddleLeft = TextAlign OrElse ContentAlignment.BottomLeft = TextAlign Then
				textBounds.X = contentLocation.Left
			ElseIf ContentAlignment.TopCenter = TextAlign OrElse ContentAlignment.MiddleCenter = TextAlign OrElse ContentAlignment.BottomCenter = TextAlign Then
				' Example: a 40 px text in a box at x=4, 100 wide, gives 30 + 4 = 34.
				textBounds.X = CInt(Fix(contentLocation.Width / 2F - textBounds.Width / 2F)) + contentLocation.X
			ElseIf ContentAlignment.TopRight = TextAlign OrElse ContentAlignment.MiddleRight = TextAlign OrElse ContentAlignment.BottomRight = TextAlign Then
				textBounds.X = contentLocation.Right - textBounds.Width
			End If
			If ContentAlignment.TopLeft = TextAlign OrElse ContentAlignment.TopCenter = TextAlign OrElse ContentAlignment.TopRight = TextAlign Then
				textBounds.Y = contentLocation.Top
			ElseIf ContentAlignment.MiddleLeft = TextAlign OrElse ContentAlignment.MiddleCenter = TextAlign OrElse ContentAlignment.MiddleRight = TextAlign Then
				textBounds.Y = CInt(Fix(contentLocation.Height / 2F - textBounds.Height / 2F)) + contentLocation.Y
			ElseIf ContentAlignment.BottomLeft = TextAlign OrElse ContentAlignment.BottomCenter = TextAlign OrElse ContentAlignment.BottomRight = TextAlign Then
				textBounds.Y = contentLocation.Bottom - textBounds.Height
			End If
			If Me.UseCompatibleTextRendering Then
				g.DrawString(Text, Font, brushLabel, textBounds, sf)
			Else
				If Me.Enabled Then
					TextRenderer.DrawText(g, Text, Font, textBounds, ForeColor, tff)
				Else
					' Disabled text with visual styles is one ControlDark pass. Without them it is
					' embossed: a ControlLightLight copy one pixel down-right, then ControlDark on
					' top.
					If Application.RenderWithVisualStyles Then
						TextRenderer.DrawText(g, Text, Font, textBounds, SystemColors.ControlDark, tff)
					Else
						textBounds.Offset(1, 1)
						TextRenderer.DrawText(g, Text, Font, textBounds, SystemColors.ControlLightLight, tff)
						textBounds.Offset(-1, -1)
						TextRenderer.DrawText(g, Text, Font, textBounds, SystemColors.ControlDark, tff)
					End If
				End If
			End If
			brushLabel.Dispose()
			sf.Dispose()
			g.ResetClip()
		End Sub

		Public Overrides Sub Refresh()
			' Every Refresh, including from the focus handlers and NotifyDefault, first recomputes
			' the state, so the repaint reflects the current pointer and keys.
			UpdatePartState()
			MyBase.Refresh()
		End Sub

#End Region

#Region "Public Methods"


		Public Sub PerformClick() Implements IButtonControl.PerformClick
			' Goes through OnClick with the same routing, including the split test against the
			' live pointer position.
			Me.OnClick(EventArgs.Empty)
		End Sub

#End Region

#Region "Internal"

		''' <summary>
		''' Acts only when AutoSize is on. Text is measured with no width limit, the image size is
		''' taken as a lower bound, then padding and chrome are added (twice 4, or twice BorderSize
		''' plus 5 for Flat), and SplitSize is added to the width. Example: text measured 60x13
		''' becomes 62x13, and with no image or padding on Standard gives 70x21, so 94 wide with the
		''' strip. GrowOnly at 130x23 stays 130x23; the other mode sets 94x21.
		''' </summary>
		Friend Sub ResizeToContents()
			If AutoSize Then
				Dim textOffset As Integer
				Dim textSize As New Size()
				Dim contentSize As New Size()
				Dim g As Graphics = CreateGraphics()
				Dim buttonImage As Image = GetImage()
				Dim tff As TextFormatFlags = GetTextFormatFlags()
				Dim sf As StringFormat = GetStringFormat()
				Dim extent As Size
				If UseCompatibleTextRendering Then
					extent = g.MeasureString(Text, Font, Integer.MaxValue, sf).ToSize()
					extent.Width += 2
				Else
					extent = TextRenderer.MeasureText(Text, Font, New Size(Integer.MaxValue, Integer.MaxValue), tff)
					extent.Width += 2
				End If
				g.Dispose()
				sf.Dispose()

				If buttonImage IsNot Nothing Then
					textSize.Width = Math.Max(extent.Width, buttonImage.Width)
					textSize.Height = Math.Max(extent.Height, buttonImage.Height)
				Else
					textSize = extent
				End If

				' Add Button Chrome
				contentSize = textSize
				contentSize.Width += Padding.Left + Padding.Right
				contentSize.Height += Padding.Top + Padding.Bottom

				If Me.FlatStyle = FlatStyle.Flat Then
					textOffset = FlatAppearance.BorderSize + 5
					contentSize.Width += textOffset << 1
					contentSize.Height += textOffset << 1
				Else
					textOffset = 4
					contentSize.Width += textOffset << 1
					contentSize.Height += textOffset << 1
				End If
				' Set the size of the button.
				SuspendLayout()
				If Me.GetAutoSizeMode() = System.Windows.Forms.AutoSizeMode.GrowOnly Then
					Me.Width = Math.Max(Me.Size.Width, contentSize.Width + Me.SplitSize)
					Me.Height = Math.Max(Me.Size.Height, contentSize.Height)
				Else
					Me.Size = contentSize
					Me.Width = Me.Width + Me.SplitSize
				End If
				ResumeLayout()
			End If

		End Sub

		''' <summary>
		''' The values double as indices into SplitImageList, so reordering them changes which image
		''' each state draws.
		''' </summary>
		Friend Enum PartState As Integer
			Normal = 0
			Hot = 1
			Pressed = 2
			HotSplit = 3
			PressedSplit = 4
			Disabled = 5
		End Enum

		''' <summary>
		''' The order sets priority: disabled, then this button's open menu, then pointer on the
		''' main part or a pending Space, then pointer on the strip, else Normal. Pressed needs the
		''' left button down or a pending Space, so holding the right button shows only Hot. It
		''' reads Control.MouseButtons and the pointer directly, so any event handler may call it.
		''' </summary>
		Friend Sub UpdatePartState()
			If Me.Enabled Then
				If Me.myContextMenu IsNot Nothing AndAlso Me.myContextMenu.Visible AndAlso current Is Me Then
					Me.CurrentPartState = PartState.PressedSplit
				ElseIf MouseIsMain OrElse mySpacePending Then
					Me.CurrentPartState = If(System.Windows.Forms.Control.MouseButtons = System.Windows.Forms.MouseButtons.Left OrElse Me.mySpacePending, PartState.Pressed, PartState.Hot)
				ElseIf MouseIsDropDown Then
					Me.CurrentPartState = If(System.Windows.Forms.Control.MouseButtons = System.Windows.Forms.MouseButtons.Left, PartState.PressedSplit, PartState.HotSplit)
				Else
					Me.CurrentPartState = PartState.Normal
				End If
			Else
				Me.CurrentPartState = PartState.Disabled
			End If
		End Sub

		Private Sub ResetBackColor()
			BackColor = Control.DefaultBackColor
		End Sub
		''' <summary>
		''' Replaces the instance rather than resetting its fields, so the designer's reset yields
		''' default flat settings.
		''' </summary>
		Private Sub ResetFlatAppearance()
			myFlatAppearance = New NetSplitButtonAppearance(Me)
		End Sub

#End Region

#Region "Behavior"
		''' <summary>
		''' Indicates whether the SplitButton always shows the drop-down menu even if the non-split part is clicked.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("Indicates whether the SplitButton always shows the drop-down menu even if the non-split part is clicked."), Category("Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AlwaysDropDown() As Boolean
			Get
				Return Me.myAlwaysDropDown
			End Get
			Set(ByVal value As Boolean)
				If Me.myAlwaysDropDown <> value Then
					' This changes whether the separator is drawn and how clicks are routed, so
					' the face is repainted now.
					Me.myAlwaysDropDown = value
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property
		''' <summary>
		''' This property controls the activation handling of bleedover for the text that
		''' extends beyond the width of the button.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("This property controls the activation handling of bleedover for the text that extends beyond the width of the button."), Category("Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property AutoEllipsis() As Boolean
			Get
				Return myAutoEllipsis
			End Get
			Set(ByVal value As Boolean)
				If myAutoEllipsis <> value Then
					myAutoEllipsis = value
					Invalidate()
					Update()
				End If
			End Set
		End Property
		''' <summary>
		''' Indicates whether the control is automatically resized to fit its contents.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("Indicates whether the control is automatically resized to fit its contents."), Category("Layout"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overrides Property AutoSize() As Boolean
			Get
				Return MyBase.AutoSize
			End Get
			Set(ByVal value As Boolean)
				If MyBase.AutoSize <> value Then
					MyBase.AutoSize = value
					If value Then
						' Turning AutoSize on forces AutoEllipsis off, so auto-sized text is not
						' cut with an ellipsis.
						AutoEllipsis = False
					End If
					ResizeToContents()
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property
		''' <summary>
		''' Allows the control to optionally shrink when AutoSize is true.
		''' </summary>
		<Browsable(True), DefaultValue(GetType(AutoSizeMode), "GrowOnly"), Description("Allows the control to optionally shrink when AutoSize is true."), Category("Layout"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AutoSizeMode() As AutoSizeMode
			Get
				' Stored through the protected Control.GetAutoSizeMode and SetAutoSizeMode, which
				' ResizeToContents also reads to choose grow-only behavior.
				Return Me.GetAutoSizeMode()
			End Get
			Set(ByVal value As AutoSizeMode)
				If (Me.GetAutoSizeMode() <> value) Then
					Me.SetAutoSizeMode(value)
					ResizeToContents()
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property

		''' <summary>
		''' Does nothing without a menu. The menu opens at the control's bottom-left corner. current
		''' is set after Show, so the VisibleChanged raised by Show does not yet see it; callers run
		''' UpdatePartState afterwards to show PressedSplit.
		''' </summary>
		Private Sub ShowDropDownMenu()
			If ContextMenuStrip IsNot Nothing Then
				OnBeforeMenuShown(EventArgs.Empty)
				ContextMenuStrip.Show(Me, New Point(0, Height))
				current = Me
			End If
		End Sub

		''' <summary>
		''' Indicates whether the double click event is raised on the SplitButton.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("Indicates whether the double click event is raised on the SplitButton."), Category("Behavior")> _
		Public Property DoubleClickEnabled() As Boolean
			Get
				Return myDoubleClickEnabled
			End Get
			Set(ByVal value As Boolean)
				' Read only in OnDoubleClick.
				myDoubleClickEnabled = value
			End Set
		End Property


#End Region

#Region "Appearance"
		''' <summary>
		''' With buttons whose FlatStyle is FlatStyle.Flat,
		''' determines the appearance of the border and the colors used to indicate its state
		''' </summary>
		<Browsable(True), Description("For buttons whose FlatStyle is FlatStyle.Flat, determines the appearance of the border and the colors used to indicate its state"), Category("Appearance")> _
		Public Overrides Property BackColor() As Color
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal value As Color)
				' An equal value returns early and leaves UseVisualStyleBackColor unchanged. Any
				' real change turns it off, so DrawStandardBackground fills the face with the new
				' color.
				If MyBase.BackColor.Equals(value) Then
					Return
				End If
				MyBase.BackColor = value
				myUseVisualStyleBackColor = False
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Indicates whether the button reacts to Enter and Space keys.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("Indicates whether the button reacts to Enter and Space keys."), Category("Behavior")> _
		Public Property PreventEnterSpaceKeys() As Boolean
			Get
				Return Me.myPreventEnterSpaceKeys
			End Get
			Set(ByVal value As Boolean)
				' Read in ProcessCmdKey, which swallows Enter and Space, and in OnKeyUp, where it
				' stops the AlwaysDropDown menu toggle.
				Me.myPreventEnterSpaceKeys = value
			End Set
		End Property

		Private ReadOnly Property ClientRectangleMain() As Rectangle
			Get
				' The width left of the strip at full height. With Flat the strip is BorderSize
				' wider, so this part shrinks by that amount.
				Return New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientSize.Width - Me.ClientRectangleDropDown.Width, ClientSize.Height)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the ContextMenuStrip associated with this control.
		''' </summary>
		<Browsable(True), DefaultValue(CType(Nothing, String)), Description("ContextMenuStrip associated with this control."), Category("Behavior")> _
		Public Overrides Property ContextMenuStrip() As ContextMenuStrip
			Get
				Return myContextMenu
			End Get
			Set(ByVal value As ContextMenuStrip)
				' The handler is detached from the old menu before attaching to the new one, so a
				' replaced menu no longer repaints this button. Setting Nothing only detaches.
				If Me.myContextMenu IsNot Nothing Then
					RemoveHandler Me.myContextMenu.VisibleChanged, myMenuVisibleChangedHandler
				End If
				Me.myContextMenu = value
				If Me.myContextMenu IsNot Nothing Then
					AddHandler Me.myContextMenu.VisibleChanged, myMenuVisibleChangedHandler
				End If
			End Set
		End Property
		''' <summary>
		''' The only way myButtonState changes. Repainting happens only on a real change, which
		''' keeps frequent mouse-move updates cheap.
		''' </summary>
		Private Property CurrentPartState() As PartState
			Get
				Return myButtonState
			End Get
			Set(ByVal value As PartState)
				If myButtonState = value Then
					Return
				End If
				myButtonState = value
				Invalidate()
				Update()
			End Set
		End Property
		Protected Overrides ReadOnly Property DefaultSize() As Size
			Get
				' Returning 130x23 is the size a new instance gets before layout or AutoSize
				' changes it.
				Return New Size(130, 23)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the scaling factor of the split glyph.
		''' </summary>
		<Browsable(True), DefaultValue(1.5F), Description("Split are glyph scaling factor."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SplitGlyphScaling() As Single
			Get
				' Read only when the arrow polygon is built in DrawDropDown.
				Return Me.mySplitGlyphScaling
			End Get
			Set(ByVal value As Single)
				If Me.mySplitGlyphScaling <> value Then
					Me.mySplitGlyphScaling = value
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets ImageList for the split button part.
		''' </summary>
		<Browsable(True), DefaultValue(CType(Nothing, String)), Description("ImageList for the split button part."), Category("Appearance")> _
		Public Property SplitImageList() As ImageList
			Get
				' The state recompute and repaint make a new list's image show at once.
				Return Me.mySplitImageList
			End Get
			Set(ByVal value As ImageList)
				If mySplitImageList IsNot value Then
					mySplitImageList = value
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property
		Private ReadOnly Property ClientRectangleDropDown() As Rectangle
			Get
				' Example: Standard at 130 wide with SplitSize 24 gives the strip at x=106, 24
				' wide. Flat with BorderSize 1 moves it to x=105, 25 wide, so the strip includes
				' the right border. A SplitSize equal to the width puts the strip at x=0 across
				' the whole face.
				Dim dropDownLeft As Integer = ClientSize.Width
				dropDownLeft -= Math.Max(SplitSize, 0)
				If FlatStyle = FlatStyle.Flat Then
					dropDownLeft -= FlatAppearance.BorderSize
				End If
				Return New Rectangle(ClientRectangle.X + Math.Max(dropDownLeft, 0), ClientRectangle.Y, ClientSize.Width - dropDownLeft, ClientSize.Height)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the width of the split button part in pixels.
		''' </summary>
		<Browsable(True), DefaultValue(24), Description("Split part width in pixels."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SplitSize() As Integer
			Get
				Return Me.mySplitSize
			End Get
			Set(ByVal value As Integer)
				' Clamped against the width at the time of setting. Example: at width 130, 200
				' becomes 130 and -5 becomes 0. So Width must be set before a larger SplitSize, or
				' the value is cut down.
				value = Math.Min(Math.Max(value, 0), Me.Width)
				If Me.mySplitSize <> value Then
					Me.mySplitSize = value
					ResizeToContents()
					UpdatePartState()
					Invalidate()
					Update()
				End If
			End Set
		End Property
		''' <summary>
		''' The text that will be displayed on the control.
		''' </summary>
		<Browsable(True), Description("Gets or sets the text caption displayed in the button."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), DefaultValue("")> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal value As String)
				' Nothing is stored as the empty string. The ordinal comparison skips resizing and
				' repainting when the text is unchanged.
				value = If(value Is Nothing, String.Empty, value)
				If MyBase.Text.Equals(value, StringComparison.Ordinal) Then
					Return
				End If
				MyBase.Text = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets the alignment of the text on the button control.
		''' </summary>
		<Browsable(True), Description("Gets or sets the alignment of the text on the button control."), Category("Appearance"), DefaultValue(GetType(ContentAlignment), "MiddleCenter"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property TextAlign() As ContentAlignment
			Get
				Return Me.myTextAlign
			End Get
			Set(ByVal value As ContentAlignment)
				If Me.myTextAlign = value Then
					Return
				End If
				' Alignment is applied in DrawText; the state recompute here only refreshes the
				' face.
				Me.myTextAlign = value
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Specifies whether text rendering shoud be compatible with previous releases of Windows Forms.
		''' </summary>
		<Browsable(True), DefaultValue(False), Description("Specifies whether text rendering shoud be compatible with previous releases of Windows Forms."), Category("Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property UseCompatibleTextRendering() As Boolean
			Get
				Return Me.myUseCompatibleTextRendering
			End Get
			Set(ByVal value As Boolean)
				If Me.myUseCompatibleTextRendering = value Then
					Return
				End If
				' Measuring differs between the two text APIs, so the auto size is recomputed.
				Me.myUseCompatibleTextRendering = value
				ResizeToContents()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets a value indicating whether an ampersand (&amp;) included in the text of the control.
		''' </summary>
		<Browsable(True), DefaultValue(True), Description("Gets or sets a value indicating whether an ampersand (&amp;) included in the text of the control."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property UseMnemonic() As Boolean
			Get
				Return Me.myUseMnemonic
			End Get
			Set(ByVal value As Boolean)
				If Me.myUseMnemonic = value Then
					Return
				End If
				' A '&' shown literally or as an underline changes the measured width, so the size
				' is recomputed.
				Me.myUseMnemonic = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property

		''' <summary>
		''' Determines whether the backgrount is drawn using visual styles, if visual styles are supported.
		''' </summary>
		<Browsable(True), DefaultValue(True), Description("Determines whether the backgrount is drawn using visual styles, if visual styles are supported."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property UseVisualStyleBackColor() As Boolean
			Get
				' Read only by DrawStandardBackground, so it has no effect for Flat or Popup.
				Return myUseVisualStyleBackColor
			End Get
			Set(ByVal value As Boolean)
				If myUseVisualStyleBackColor = value Then
					Return
				End If
				myUseVisualStyleBackColor = value
				Invalidate()
				Update()
			End Set
		End Property


		''' <summary>
		''' Throws ArgumentException with the property name in the message when the condition is
		''' False.
		''' </summary>
		Private Sub CheckExpression(ByVal condition As Boolean, ByVal parameterName As String)
			If Not condition Then
				Dim message As New StringBuilder()
				message.AppendFormat("The value passed cannot be set to the property {0}.", parameterName, True)
				Throw New ArgumentException(message.ToString())
			End If
		End Sub

		''' <summary>
		''' With buttons whose FlatStyle is FlatStyle.Flat, determines the appearance of the border and the colors used to indicate its state.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Browsable(True), Description("For buttons whose FlatStyle is FlatStyle.Flat, determines the appearance of the border and the colors used to indicate its state."), Category("Appearance")> _
		Public ReadOnly Property FlatAppearance() As NetSplitButtonAppearance
			Get
				If Me.myFlatAppearance Is Nothing Then
					Return New NetSplitButtonAppearance(Me)
				End If
				Return Me.myFlatAppearance
			End Get
		End Property

		''' <summary>
		''' Gets or sets the flat style appearance of the button control.
		''' </summary>
		<Browsable(True), DefaultValue(GetType(FlatStyle), "Standard"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Description("Gets or sets the visual style of the button."), Category("Appearance")> _
		Public Property FlatStyle() As FlatStyle
			Get
				' The style changes both the chrome size in ResizeToContents and the strip bounds,
				' so both are recomputed.
				Return Me.myFlatStyle
			End Get
			Set(ByVal value As FlatStyle)
				If Me.myFlatStyle = value Then
					Return
				End If
				Me.myFlatStyle = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets the image that is displayed on a button control.
		''' </summary>
		<Browsable(True), Description("Gets or sets the image that is displayed on a button control."), Category("Appearance"), DefaultValue(CType(Nothing, String)), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Image() As Image
			Get
				Return Me.myImage
			End Get
			Set(ByVal value As Image)
				' Compared by reference, so assigning the same Image object again does nothing.
				If Me.myImage Is value Then
					Return
				End If
				Me.myImage = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' The alignment of the image that will be displayed on the control.
		''' </summary>
		<Browsable(True), Description("The alignment of the image that will be displayed on the control."), Category("Appearance"), DefaultValue(GetType(ContentAlignment), "MiddleCenter"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ImageAlign() As ContentAlignment
			Get
				Return Me.myImageAlign
			End Get
			Set(ByVal value As ContentAlignment)
				' Applied only when an image is found by GetImage.
				If Me.myImageAlign = value Then
					Return
				End If
				Me.myImageAlign = value
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets the index of the image in the ImageList to display on the button control.
		''' </summary>
		<Browsable(True), Description("The index of the image in the ImageList to display on the control."), Category("Appearance"), DefaultValue(-1), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ImageIndex() As Integer
			Get
				' An index past the list is reported as the last valid index. GetImage uses the
				' stored value, so such an index draws nothing. Example: stored 5 with 3 images
				' makes the getter return 2.
				If Me.myImageIndex <> -1 AndAlso Me.myImageList IsNot Nothing Then
					If Me.myImageIndex >= Me.myImageList.Images.Count Then
						Return Me.myImageList.Images.Count - 1
					End If
				End If
				Return Me.myImageIndex
			End Get
			Set(ByVal value As Integer)
				' Values below -1 are rejected, and -1 means no index. Setting an index clears
				' ImageKey, so GetImage will not fall back to a key.
				CheckExpression(value = -1 OrElse value >= 0, "ImageIndex")
				If Me.myImageIndex = value Then
					Return
				End If
				Me.myImageIndex = value
				Me.myImageKey = String.Empty
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets the image list index key of the image displayed on the button control.
		''' </summary>
		<Browsable(True), DefaultValue(""), Description("Gets or sets the image list index key of the image displayed on the button control."), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ImageKey() As String
			Get
				Return Me.myImageKey
			End Get
			Set(ByVal value As String)
				value = If(value IsNot Nothing, value, String.Empty)
				' The comparison ignores case, so changing only the letter case of the key is
				' ignored. Any real change resets ImageIndex to -1.
				If Me.myImageKey.Equals(value, StringComparison.InvariantCultureIgnoreCase) Then
					Return
				End If
				Me.myImageIndex = -1
				Me.myImageKey = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property
		''' <summary>
		''' Gets or sets the ImageList that contains the Image displayed on a button control.
		''' </summary>
		<Browsable(True), DefaultValue(CType(Nothing, String)), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Description("Gets or sets the ImageList that contains the Image displayed on a button control."), Category("Appearance")> _
		Public Property ImageList() As ImageList
			Get
				Return Me.myImageList
			End Get
			Set(ByVal value As ImageList)
				If Me.myImageList Is value Then
					Return
				End If
				' Replacing the list can change the image GetImage finds, so the size and face are
				' recomputed.
				Me.myImageList = value
				ResizeToContents()
				UpdatePartState()
				Invalidate()
				Update()
			End Set
		End Property


		''' <summary>
		''' Determine the IME (Input Method Editor) status of the object when selected.
		''' </summary>
		<Browsable(False), Description("Determine the IME (Input Method Editor) status of the object when selected."), Category("Behavior"), DefaultValue(0), EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Shadows Property ImeMode() As ImeMode
			Get
				Return MyBase.ImeMode
			End Get
			Set(ByVal value As ImeMode)
				' Shadowed only to hide it from the designer and editor; the value is passed
				' straight to the base.
				MyBase.ImeMode = value
			End Set
		End Property

#End Region

#Region "IButtonControl Members"

		Public Property DialogResult() As System.Windows.Forms.DialogResult Implements System.Windows.Forms.IButtonControl.DialogResult
			Get
				' Applied to the parent form only on a main-part click routed by OnClick.
				Return Me.myDialogResult
			End Get
			Set(ByVal value As System.Windows.Forms.DialogResult)
				myDialogResult = value
			End Set
		End Property
#End Region

#Region "Private properties"

		''' <summary>Indicates whether the mouse is over the display part of the splitbutton.</summary>
		Private ReadOnly Property MouseIsMain() As Boolean
			Get
				' Uses Control.MousePosition at call time, not event coordinates, converted to
				' client space. Outside the control both this and MouseIsDropDown are False, which
				' UpdatePartState maps to Normal.
				Dim mainRect As Rectangle = ClientRectangleMain
				Return mainRect.Contains(PointToClient(MousePosition))
			End Get
		End Property
		''' <summary>Indicates whether the mouse is over the dropdown part of the splitbutton.</summary>
		Private ReadOnly Property MouseIsDropDown() As Boolean
			Get
				' Tested after MouseIsMain in UpdatePartState, so a point on the shared edge
				' counts as main.
				Dim dropDown As Rectangle = ClientRectangleDropDown
				Return dropDown.Contains(PointToClient(MousePosition))
			End Get
		End Property

#End Region

	End Class

#End Region

End Namespace
