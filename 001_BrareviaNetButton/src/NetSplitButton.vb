#Region "Imports namespaces"

Imports System.ComponentModel

#End Region 'Imports namespaces

#Region "NetSplitButton"

''' <summary>
''' Represents a button control with drop down menu.
''' </summary>
<DefaultProperty("Text")> _
<DefaultEvent("Click")> _
<ToolboxBitmap(GetType(NetSplitButton), "NetSplitButton.bmp")> _
Public Class NetSplitButton : Inherits Control : Implements IButtonControl

#Region "Hidden primitive properties"

#Region "Hidden default native properties"

    ''' <summary>
    ''' These defaults must stay equal to the field initializers below. The ones used in
    ''' DefaultValue attributes decide when the designer omits a property from the generated
    ''' code.
    ''' </summary>
    Const DefaultAllowDrop As Boolean = False

    Const DefaultAutoScroll As Boolean = False

    Const DefaultScroll As Boolean = False

    Const DefaultAutoSizeMode As AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly

    Const DefaultCausesValidation As Boolean = False

    Const DefaultDialogResult As DialogResult = Windows.Forms.DialogResult.None

    Const DefaultFontAutoScale As Boolean = False

    Const DefaultFlatStyle As System.Windows.Forms.FlatStyle = Windows.Forms.FlatStyle.Standard

    Const DefaultImageAlign As ContentAlignment = ContentAlignment.MiddleCenter

    Const DefaultImageIndex As Integer = -1

    Const DefaultImeMode As ImeMode = Windows.Forms.ImeMode.NoControl

    ''' <summary>
    ''' Besides serving as a default, this constant is the glyph's half-height multiplier in
    ''' DrawSplitImage. Changing it changes the triangle's height at every SplitGlyphScaling
    ''' value.
    ''' </summary>
    Const DefaultSplitGlyphScaling As Single = 1.5F

    Const DefaultSplitSize As Integer = 24

    Const DefaultTextAlign As ContentAlignment = ContentAlignment.MiddleCenter

    Const DefaultTextImageRelation As TextImageRelation = Windows.Forms.TextImageRelation.Overlay

    Const DefaultUseCompatibleTextRendering As Boolean = False

    Const DefaultUseVisualStyleBackColor As Boolean = True

    Const DefaultUseMnemonic As Boolean = True

#End Region 'Hidden default native properties

#End Region 'Hidden primitive properties

#Region "Primitive properties"

    ''' <summary>
    ''' Represents AlwaysDropDown property backing field.
    ''' </summary>
    Dim _alwaysDropDown As Boolean = False

    ''' <summary>
    ''' Represents AutoEllipsis property backing field.
    ''' </summary>
    Dim _autoEllipsis As Boolean = False

    ''' <summary>
    ''' Represents PreventEnterSpaceKeys field.
    ''' </summary>
    Dim _preventEnterSpaceKeys As Boolean = False

    ''' <summary>
    ''' Represents _splitContextMenu field.
    ''' </summary>
    Dim _splitContextMenu As ContextMenuStrip

    ''' <summary>
    ''' Represents splitButtonState field.
    ''' </summary>
    Dim _splitButtonState As SplitButtonState = SplitButtonState.Normal

    ''' <summary>
    ''' Represents dialogResult field.
    ''' </summary>
    Dim _dialogResult As DialogResult = Windows.Forms.DialogResult.None

    ''' <summary>
    ''' Represents DoubleClickEnabled property backing field.
    ''' </summary>
    Dim _doubleClickEnabled As Boolean = False

#End Region 'Primitive properties

#Region "Component and properties"

    ''' <summary>
    ''' Represents FlatStyle property backing field.
    ''' </summary>
    Dim _flatStyle As System.Windows.Forms.FlatStyle = Windows.Forms.FlatStyle.Standard

    ''' <summary>
    ''' Represens Image property backing field.
    ''' </summary>
    Dim _image As Image 'System.Drawing.Image

    ''' <summary>
    ''' Represents ImageAlign property backing field.
    ''' </summary>
    Dim _imageAlign As ContentAlignment = ContentAlignment.MiddleCenter

    ''' <summary>
    ''' Represents imageIndex property backing field.
    ''' </summary>
    Dim _imageIndex As Integer = DefaultImageIndex

    ''' <summary>
    ''' Represents imageKey property backing field.
    ''' </summary>
    Dim _imageKey As String = String.Empty

    ''' <summary>
    ''' Represents ImageList property backing field.
    ''' </summary>
    Dim _imageList As ImageList 'System.Windows.Forms.ImageList

    ''' <summary>
    ''' Represents SplitGlyphScaling property backing field.
    ''' </summary>
    Dim _splitGlyphScaling As Single = DefaultSplitGlyphScaling

    ''' <summary>
    ''' Represents SplitImageList property backing field.
    ''' </summary>
    Dim _splitImageList As ImageList 'System.Windows.Forms.ImageList

    ''' <summary>
    ''' Represents SplitSize property backing field.
    ''' </summary>
    Dim _splitSize As Integer = DefaultSplitSize

    ''' <summary>
    ''' Represents TextAlign property backing field.
    ''' </summary>
    Dim _textAlign As ContentAlignment = ContentAlignment.MiddleCenter

    ''' <summary>
    ''' Represents TextImageRelation property backing field.
    ''' </summary>
    Dim _textImageRelation As TextImageRelation = Windows.Forms.TextImageRelation.Overlay

    ''' <summary>
    ''' Represents UseCompatibleTextRendering property backing field.
    ''' </summary>
    Dim _useCompatibleTextRendering As Boolean = False

    ''' <summary>
    ''' Represent <see cref="UseMnemonic"/> property backing field.
    ''' </summary>
    Private _useMnemonic As Boolean = True

    ''' <summary>
    ''' Represents UseVisualStyleBackColor property backing field.
    ''' </summary>
    Private _useVisualStyleBackColor As Boolean = True

    ''' <summary>
    ''' Handler attached to the VisibleChanged event of the split context menu.
    ''' </summary>
    Private ReadOnly _visibleChangedHandler As New EventHandler(AddressOf splitContextMenu_VisibleChanged)

    ''' <summary>
    ''' Represents **FlatAppearance** field.
    ''' </summary>
    Dim _flatAppearance As New NetSplitButtonAppearance(Me)

    ''' <summary>
    ''' Default flat appearance used to decide whether FlatAppearance should be serialized.
    ''' </summary>
    Private ReadOnly _defaultFlatAppearance As New NetSplitButtonAppearance(Me)

#End Region 'Component and properties

#Region "Variable declarations"

    ''' <summary>
    ''' Split button whose drop down menu was shown last.
    ''' </summary>
    Private Shared _lastClickedSplitButton As NetSplitButton

    ''' <summary>
    ''' Represents splitSpaceKeyIsDown field.
    ''' </summary>
    Dim _splitSpaceKeyIsDown As Boolean

#End Region 'Variable declarations

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="NetSplitButton"/> class.
    ''' </summary>
    Public Sub New()

        ' All painting happens in OnPaint with background erase skipped. Together with double
        ' buffering, this prevents flicker.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        MyBase.DoubleBuffered = True
        ' Content alignment and the right-hand split part depend on the size, so any resize
        ' repaints everything.
        ResizeRedraw = True

    End Sub 'New

#End Region 'Constructor

#Region "Events"

    ''' <summary>
    ''' Occurs when the <see cref="AutoSize"/> property has changed.
    ''' </summary>
    <Browsable(True)> _
    <Category("Property Changed")> _
    <Description("Occurs when AutoSize property has changed")> _
    Public Shadows Custom Event AutoSizeChanged As EventHandler

        AddHandler(ByVal value As EventHandler)
            ' This forwards to the base event, so notifications raised by Control's AutoSize
            ' logic reach handlers added here.
            AddHandler MyBase.AutoSizeChanged, value
        End AddHandler

        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler MyBase.AutoSizeChanged, value
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.OnAutoSizeChanged(e)
        End RaiseEvent

    End Event 'AutoSizeChanged

    ''' <summary>
    ''' Occurs before the context menu is shown.
    ''' </summary>
    <Category("Action")> _
    <Description("Occurs before the context menu is shown")> _
    <Browsable(True)> _
    Public Event MenuShowing As EventHandler

    ''' <summary>
    ''' Occurs when the split part is clicked.
    ''' </summary>
    <Category("Action")> _
    <Description("Occurs when the split part is clicked")> _
    <Browsable(True)> _
    Public Event SplitClick As EventHandler

    ''' <summary>
    ''' Occurs when the split part is double-clicked.
    ''' </summary>
    <Category("Action")> _
    <Description("Occurs when the split part is double-clicked")> _
    <Browsable(True)> _
    Public Event SplitDoubleClick As EventHandler

#End Region 'Events

#Region "Methods"

#Region "Private methods"

    ''' <summary>
    ''' Returns a StringFormat object based on the values of various control property values.
    ''' </summary>
    Private Function GetStringFormat() As StringFormat

        Dim sf As New StringFormat()

        If RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
        End If

        If Not UseMnemonic Then
            sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
        ElseIf ShowKeyboardCues Then
            sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        Else
            sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide
        End If

        ' LineLimit draws only whole lines, and the last visible one is trimmed with the
        ' ellipsis.
        If AutoEllipsis Then
            sf.Trimming = StringTrimming.EllipsisCharacter
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.LineLimit
        End If

        Return sf

    End Function 'GetStringFormat

    ''' <summary>
    ''' Gets text formating flags.
    ''' </summary>
    Private Function GetTextFormatFlags() As TextFormatFlags

        Dim flags As TextFormatFlags

        ' The flags start at zero. TextBoxControl and WordBreak give wrapped, multi-line
        ' layout like a text box.
        flags = flags Or TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak

        If RightToLeft = System.Windows.Forms.RightToLeft.Yes Then flags = flags Or TextFormatFlags.RightToLeft
        If Not UseMnemonic Then flags = flags Or TextFormatFlags.NoPrefix
        ' HidePrefix still consumes the ampersand but hides the underline until keyboard cues
        ' are on. NoPrefix shows ampersands literally.
        If Not ShowKeyboardCues Then flags = flags Or TextFormatFlags.HidePrefix
        If AutoEllipsis Then flags = flags Or TextFormatFlags.EndEllipsis

        Return flags

    End Function 'GetTextFormatFlags

    ''' <summary>
    ''' Gets current image according to <see cref="Image"/>, <see cref="ImageList"/>, 
    ''' <see cref="ImageIndex"/> and <see cref="ImageKey"/> properties.
    ''' </summary>
    ''' <returns>Current image to use in paint process.</returns>
    Private Function GetCurrentImage() As Image

        ' Precedence is Image, then ImageList by index, then by key. An index beyond the list
        ' falls through to the key, and Nothing means no image is drawn.
        If Not _image Is Nothing Then
            Return _image
        End If

        If Not _imageList Is Nothing Then
            If Not _imageIndex = -1 Then
                If _imageIndex < _imageList.Images.Count Then
                    Return _imageList.Images(_imageIndex)
                End If
            End If
            If Not String.IsNullOrEmpty(Me._imageKey) Then
                If _imageList.Images.ContainsKey(Me._imageKey) Then
                    Return _imageList.Images(Me._imageKey)
                End If
            End If
        End If

        Return Nothing

    End Function 'GetCurrentImage

    ''' <summary>
    ''' Processes a command key.
    ''' </summary>
    ''' <param name="message">The message to process.</param>
    ''' <param name="keyData">The key data associated with the message.</param>
    ''' <returns>True if the key was processed by the control; otherwise, False.</returns>
    Protected Overrides Function ProcessCmdKey(ByRef message As Message, ByVal keyData As Keys) As Boolean

        ' Returning True here consumes the key, so neither Enter nor Space reaches the click
        ' or menu handling below.
        If keyData = Keys.Enter OrElse keyData = Keys.Space Then

            If PreventEnterSpaceKeys Then Return True

        End If

        ' Enter clicks only while focus cues are shown; otherwise it goes to base processing.
        If keyData = Keys.Enter Then
            If ShowFocusCues Then
                OnClick(EventArgs.Empty)
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(message, keyData)

    End Function 'ProcessCmdKey

    ''' <summary>
    ''' Processes a mnemonic character.
    ''' </summary>
    ''' <param name="charCode">The character to process.</param>
    ''' <returns>True if the character was processed as a mnemonic by the control; otherwise, false.</returns>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean

        ' A matching mnemonic behaves like a full click, including DialogResult and the split
        ' routing in OnClick.
        If UseMnemonic Then
            If Control.IsMnemonic(charCode, Me.Text) Then
                OnClick(EventArgs.Empty)

                Return True
            End If
        End If

        Return MyBase.ProcessMnemonic(charCode)

    End Function 'ProcessMnemonic

    ''' <summary>
    ''' Determines whether the current backcolor should be persisted.
    ''' </summary>
    ''' <returns>True if the current background color should be persisted, False else.</returns>
    Private Function ShouldSerializeBackColor() As Boolean

        ' The designer finds ShouldSerializeX and ResetX by name through reflection, so they
        ' work while private but break if renamed.
        Return Not MyBase.BackColor.Equals(Control.DefaultBackColor)

    End Function 'ShouldSerializeBackColor

    ''' <summary>
    ''' Determines whether the flat appearance property should be serialized by the Windows Forms designer.
    ''' </summary>
    ''' <returns>true to indicate the Windows Forms designer should serialize the flat appearance; false to indicate otherwise.</returns>
    Private Function ShouldSerializeFlatAppearance() As Boolean

        ' A fresh instance serves as the default. Serialization is skipped when Equals reports
        ' the current appearance equal to it.
        Return Not _flatAppearance.Equals(_defaultFlatAppearance)

    End Function 'ShouldSerializeFlatAppearance

    ''' <summary>
    ''' Handles the splitContextMenu.VisibleChanged event.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="eventArgs">The event data.</param>
    ''' <remarks>The split button's visual state is updated when the split context menu is hiding.</remarks>
    Private Sub splitContextMenu_VisibleChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)

        ' When the menu is hidden, clear the marker
        If Not ContextMenuStrip.Visible Then
            ' Clearing the shared marker stops SetVisualState from forcing HotDropDown on
            ' whichever button opened the menu. Invalidate and Update then repaint at once
            ' rather than on the next message pump.
            _lastClickedSplitButton = Nothing
        End If

        SetVisualState()
        Invalidate()
        Update()

    End Sub 'splitContextMenu_VisibleChanged

#End Region 'Private methods

#Region "Public methods"

    ''' <summary>
    ''' Provides an opportunity for the button to set the default appearance (borders) when its a default button.
    ''' </summary>
    ''' <param name="value">True if this button has become a default button</param>
    ''' <remarks>To avoid raising click events on your button, you should not call the PerformClick method in your NotifyDefault implementation</remarks>
    Public Overridable Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault

        Me.Refresh()

    End Sub 'NotifyDefault

    ''' <summary>
    ''' Raises the <see cref="MenuShowing"/> event.
    ''' </summary>
    ''' <param name="eventArgs">A <see cref="System.EventArgs"/> that contains the event data.</param>
    ''' <remarks>Override this method to change the default processing when this event occurs.</remarks>
    Protected Overridable Sub OnBeforeMenuShown(ByVal eventArgs As EventArgs)

        RaiseEvent MenuShowing(Me, eventArgs)

    End Sub 'OnBeforeMenuShown

    ''' <summary>
    ''' Overrides <see cref="System.Windows.Forms.Control.OnClick"/>.
    ''' </summary>
    ''' <param name="ea">See <see cref="System.Windows.Forms.Control.OnClick"/> for more information.</param>
    Protected Overrides Sub OnClick(ByVal ea As System.EventArgs)

        License.Verify()

        ' Routing uses the current cursor position, not the event's source. A
        ' keyboard-triggered click, PerformClick or mnemonic raises SplitClick whenever the
        ' cursor happens to be over the split part or AlwaysDropDown is set.
        If MouseIsOverSplitPart OrElse AlwaysDropDown Then
            OnSplitButtonClick(ea)
        Else
            ' If the control's ContextMenuStrip is visible it will handle the 
            ' mouse click as a click on the menu to close it.
            If _splitContextMenu Is Nothing OrElse Not _splitContextMenu.Visible Then
                Dim form As Form = Me.FindForm()
                If form IsNot Nothing Then
                    ' DialogResult is assigned before Click is raised, so Click handlers can
                    ' read or override it. For a modal form, a value other than None closes
                    ' it.
                    form.DialogResult = DialogResult
                End If

                MyBase.OnClick(ea)
            End If
        End If

    End Sub 'OnClick

    ''' <summary>
    ''' Overrides <see cref="System.Windows.Forms.Control.OnDoubleClick"/>.
    ''' </summary>
    ''' <param name="ea">See <see cref="System.Windows.Forms.Control.OnDoubleClick"/> for more information.</param>
    Protected Overrides Sub OnDoubleClick(ByVal ea As EventArgs)

        ' With DoubleClickEnabled off, neither DoubleClick nor SplitDoubleClick is raised.
        If Not DoubleClickEnabled Then Return

        ' Unlike OnClick, DoubleClick is raised even over the split part, and SplitDoubleClick
        ' follows it there.
        MyBase.OnDoubleClick(ea)

        If MouseIsOverSplitPart OrElse AlwaysDropDown Then OnSplitButtonDoubleClick(ea)

    End Sub 'OnDoubleClick

    ''' <summary>
    ''' Raises the <see cref="System.Windows.Forms.Control.OnEnabledChanged"/> event.
    ''' </summary>
    ''' <param name="ea">See <see cref="System.Windows.Forms.Control.OnEnabledChanged"/> for more information.</param>
    Protected Overrides Sub OnEnabledChanged(ByVal ea As System.EventArgs)

        ' The state is updated before EnabledChanged handlers run.
        SetVisualState()
        MyBase.OnEnabledChanged(ea)

    End Sub 'OnEnabledChanged

    ''' <summary>
    ''' Raises the <see cref="Control.GotFocus"/> event.
    ''' </summary>
    ''' <param name="ea">An EventArgs that contains the event data.</param>
    Protected Overrides Sub OnGotFocus(ByVal ea As EventArgs)

        MyBase.OnGotFocus(ea)
        Refresh()

    End Sub 'OnGotFocus

    ''' <summary>
    ''' Marks space down only if the control has the focus.
    ''' </summary>
    ''' <param name="kea">See <see cref="System.Windows.Forms.Control.OnKeyDown"/> for more information.</param>
    Protected Overrides Sub OnKeyDown(ByVal kea As System.Windows.Forms.KeyEventArgs)

        ' Only a focused button records Space as pressed. Handled and SuppressKeyPress stop
        ' the space character from going further.
        If kea.KeyCode = Keys.Space Then
            If Focused Then
                _splitSpaceKeyIsDown = True
            End If
            SetVisualState()
            kea.Handled = True
            kea.SuppressKeyPress = True
        End If

        MyBase.OnKeyDown(kea)

    End Sub 'OnKeyDown

    ''' <summary>
    ''' OnKeyUp
    ''' </summary>
    ''' <param name="kea">See <see cref="System.Windows.Forms.Control.OnKeyUp"/> for more information.</param>
    Protected Overrides Sub OnKeyUp(ByVal kea As System.Windows.Forms.KeyEventArgs)

        Dim toggleMenu As Boolean = False

        ' Ctrl + Space toggles the drop down menu.
        If _splitContextMenu IsNot Nothing Then
            ' Ctrl+Space toggles the menu whichever key is released last: Space while Ctrl is
            ' held, or Ctrl while Space is held. A menu must be assigned.
            If (kea.Modifiers = Keys.Control AndAlso (kea.KeyCode = Keys.Space Or _splitSpaceKeyIsDown)) OrElse _
                (kea.KeyCode = Keys.ControlKey AndAlso _splitSpaceKeyIsDown) Then
                toggleMenu = True
            End If
        End If

        ' In AlwaysDropDown mode, Space and Enter toggle the drop down menu, unless
        ' PreventEnterSpaceKeys is set.
        If Not toggleMenu AndAlso (kea.KeyCode = Keys.Space OrElse kea.KeyCode = Keys.Return) AndAlso AlwaysDropDown AndAlso Not PreventEnterSpaceKeys Then
            ' This also fires with no menu assigned; ShowSplitMenu then returns without
            ' raising MenuShowing.
            toggleMenu = True
        End If

        If toggleMenu Then
            ' The pressed flag is cleared first, so the main part is not drawn Pressed while
            ' the menu is open.
            _splitSpaceKeyIsDown = False
            If ContextMenuStrip Is Nothing OrElse Not ContextMenuStrip.Visible Then
                ShowSplitMenu()
            Else
                ContextMenuStrip.Hide()
                _lastClickedSplitButton = Nothing
            End If
        ElseIf _splitSpaceKeyIsDown AndAlso kea.KeyCode = Keys.Space Then
            ' Releasing Space after a focused press clicks, as a standard button does. A press
            ' that began unfocused never sets the flag, so nothing happens.
            _splitSpaceKeyIsDown = False
            OnClick(EventArgs.Empty)
        End If

        SetVisualState()

        MyBase.OnKeyUp(kea)

    End Sub 'OnKeyUp

    ''' <summary>
    ''' Raises the <see cref="Control.LostFocus"/> event.
    ''' </summary>
    ''' <param name="ea">An EventArgs that contains the event data.</param>
    Protected Overrides Sub OnLostFocus(ByVal ea As EventArgs)

        MyBase.OnLostFocus(ea)
        Refresh()

    End Sub 'OnLostFocus

    ''' <summary>
    ''' Override OnMouseCaptureChanged
    ''' </summary>
    ''' <param name="ea">See <see cref="System.Windows.Forms.Control.OnMouseCaptureChanged"/> for more information.</param>
    Protected Overrides Sub OnMouseCaptureChanged(ByVal ea As System.EventArgs)

        ' Capture affects how OnPaint draws the Normal state, so a capture change must repaint
        ' at once.
        Invalidate()
        Update()

        MyBase.OnMouseCaptureChanged(ea)

    End Sub 'OnMouseCaptureChanged

    ''' <summary>
    ''' Raises the <see cref="MouseDown"/> event.
    ''' </summary>
    ''' <param name="mea">A <see cref="MouseEventArgs"/> that contains the event data.</param>
    ''' <remarks>The split button's visual state is updated according to the state of the mouse button 
    ''' and the consequent state of the control.</remarks>
    Protected Overrides Sub OnMouseDown(ByVal mea As System.Windows.Forms.MouseEventArgs)

        If Me.Enabled Then
            ' The right button opens the menu anywhere on the button. The left button opens it
            ' only over the split part or in AlwaysDropDown mode, and it opens on press, not
            ' release.
            If AlwaysDropDown OrElse MouseIsOverSplitPart OrElse mea.Button = Windows.Forms.MouseButtons.Right Then
                ShowSplitMenu()
            End If

            ' The state is set after ShowSplitMenu so the marker is already set and the button
            ' shows HotDropDown.
            SetVisualState()
            Focus()
        End If

        MyBase.OnMouseDown(mea)

    End Sub 'OnMouseDown

    ''' <summary>
    ''' Overrides <see cref="Control.OnMouseLeave"/>
    ''' </summary>
    ''' <param name="ea">See <see cref="System.Windows.Forms.Control.OnMouseLeave"/> for more information.</param>
    Protected Overrides Sub OnMouseLeave(ByVal ea As EventArgs)

        If Me.Enabled Then SetVisualState()
        MyBase.OnMouseLeave(ea)

    End Sub 'OnMouseLeave

    ''' <summary>
    ''' Overrides <see cref="Control.OnMouseMove"/>
    ''' </summary>
    ''' <param name="mea">See <see cref="System.Windows.Forms.Control.OnMouseMove"/> for more information.</param>
    Protected Overrides Sub OnMouseMove(ByVal mea As System.Windows.Forms.MouseEventArgs)

        If Me.Enabled Then SetVisualState()
        MyBase.OnMouseMove(mea)

    End Sub 'OnMouseMove

    ''' <summary>
    ''' Overrides <see cref="Control.OnMouseUp"/>
    ''' </summary>
    ''' <param name="mea">See <see cref="System.Windows.Forms.Control.OnMouseUp"/> for more information.</param>
    Protected Overrides Sub OnMouseUp(ByVal mea As System.Windows.Forms.MouseEventArgs)

        If Me.Enabled Then SetVisualState()
        MyBase.OnMouseUp(mea)

    End Sub 'OnMouseUp

    ''' <summary>
    ''' Handles the Paint event. This method renders the entire button control.
    ''' </summary>
    ''' <param name="pea">A PaintEventArgs that contains the event data.</param>
    Protected Overrides Sub OnPaint(ByVal pea As System.Windows.Forms.PaintEventArgs)

        ' Default visual state is used by themes.
        Dim state As VisualStyles.PushButtonState = VisualStyles.PushButtonState.Default

        ' A focused normal button takes the theme's Default look and a captured one looks Hot.
        ' Hot and DropDown paint the whole face Hot, while Pressed and HotDropDown paint it
        ' Pressed. The split part is told apart only by the divider drawn in DrawSplitImage.
        If _splitButtonState = SplitButtonState.Normal Then
            If Focused Then
                state = VisualStyles.PushButtonState.Default
            ElseIf Capture Then
                state = VisualStyles.PushButtonState.Hot
            Else
                state = VisualStyles.PushButtonState.Normal
            End If
        ElseIf _splitButtonState = SplitButtonState.DropDown OrElse _splitButtonState = SplitButtonState.Hot Then
            state = VisualStyles.PushButtonState.Hot
        ElseIf _splitButtonState = SplitButtonState.HotDropDown OrElse _splitButtonState = SplitButtonState.Pressed Then
            state = VisualStyles.PushButtonState.Pressed
        ElseIf _splitButtonState = SplitButtonState.Disabled Then
            state = VisualStyles.PushButtonState.Disabled
        End If

        ' Any other FlatStyle, such as System, paints no face here; only text and the split
        ' part are drawn.
        If FlatStyle = System.Windows.Forms.FlatStyle.Flat OrElse FlatStyle = System.Windows.Forms.FlatStyle.Popup Then
            DrawFlatButton(pea.Graphics, state)
        ElseIf FlatStyle = System.Windows.Forms.FlatStyle.Standard Then
            DrawDefaultButton(pea.Graphics, state)
        End If

        ' Text is drawn before the split part. Each routine sets and resets its own clip.
        Me.DrawText(pea.Graphics)
        Me.DrawSplitImage(pea.Graphics)
        MyBase.OnPaint(pea)

    End Sub 'OnPaint

    ''' <summary>
    ''' Raises the <see cref="SplitClick"/> event.
    ''' </summary>
    ''' <param name="eventArgs">A <see cref="System.EventArgs"/> that contains the event data.</param>
    ''' <remarks>Override this method to change the default processing when this event occurs.</remarks>
    Protected Overridable Sub OnSplitButtonClick(ByVal eventArgs As EventArgs)

        RaiseEvent SplitClick(Me, eventArgs)

    End Sub 'OnSplitButtonClick

    ''' <summary>
    ''' Raises the <see cref="SplitDoubleClick"/> event.
    ''' </summary>
    ''' <param name="eventArgs">A <see cref="System.EventArgs"/> that contains the event data.</param>
    ''' <remarks>Override this method to change the default processing when this event occurs.</remarks>
    Protected Overridable Sub OnSplitButtonDoubleClick(ByVal eventArgs As EventArgs)

        RaiseEvent SplitDoubleClick(Me, eventArgs)

    End Sub 'OnSplitButtonDoubleClick

    ''' <summary>
    ''' Renders the control when <see cref="FlatStyle"/> is Flat or Popup.
    ''' </summary>
    ''' <param name="graphics">The <see cref="System.Drawing.Graphics"/> used to paint.</param>
    ''' <param name="state">The state of the button.</param>
    ''' <remarks>The method draws the border directly instead of using ButtonRenderer.DrawButton.</remarks>
    Private Sub DrawFlatButton(ByVal graphics As Graphics, ByVal state As VisualStyles.PushButtonState)

        Dim backBrush As SolidBrush


        Select Case state
            Case VisualStyles.PushButtonState.Normal
                backBrush = New SolidBrush(BackColor)

            Case VisualStyles.PushButtonState.Hot
                ' An unset MouseOverBackColor is derived from BackColor: dark colours brighten
                ' by 1.2 (capped at 255) and light ones darken by 0.9. Example: (200,200,200) has brightness
                ' 0.78 and becomes (180,180,180); (50,60,70) becomes (60,72,84). The result is
                ' fully opaque whatever BackColor's alpha.
                If Color.Empty = FlatAppearance.MouseOverBackColor Then
                    Dim factor As Single = If(BackColor.GetBrightness < 0.5, 1.2F, 0.9F)
                    backBrush = New SolidBrush(Color.FromArgb( _
                        Math.Min(255, CInt(factor * BackColor.R)), Math.Min(255, CInt(factor * BackColor.G)), Math.Min(255, CInt(factor * BackColor.B))))

                Else
                    backBrush = New SolidBrush(FlatAppearance.MouseOverBackColor)

                End If

            Case VisualStyles.PushButtonState.Pressed
                If Color.Empty = FlatAppearance.MouseDownBackColor Then

                    ' An unset MouseDownBackColor starts from a lighter base:
                    ' ControlLightLight for the system control colour, otherwise LightLight of
                    ' BackColor. The same brightness scaling then applies.
                    Dim baseColor As Color = If(BackColor = SystemColors.Control, SystemColors.ControlLightLight, ControlPaint.LightLight(BackColor))
                    Dim factor As Single = If(baseColor.GetBrightness < 0.5, 1.2F, 0.9F)
                    backBrush = New SolidBrush(Color.FromArgb( _
                        CInt(factor * baseColor.R), CInt(factor * baseColor.G), CInt(factor * baseColor.B)))

                Else
                    backBrush = New SolidBrush(FlatAppearance.MouseDownBackColor)

                End If

            Case VisualStyles.PushButtonState.Disabled
                backBrush = New SolidBrush(BackColor)

            Case VisualStyles.PushButtonState.Default
                backBrush = New SolidBrush(BackColor)

        End Select

        ' A focused button reserves one extra border pixel so the focus rectangle fits inside.
        Dim borderSize As Integer = FlatAppearance.BorderSize

        ' Adds space for focus rectangle.
        If Focused Then borderSize += 1

        ' Fills internal rectangle.
        Dim Rect As Rectangle = ClientRectangle
        ' The fill is inset by the border width, so the border strips drawn next do not
        ' overlap it.
        Rect.Inflate(-borderSize, -borderSize)
        graphics.FillRectangle(backBrush, Rect)

        'Draws border.
        Dim rc As Rectangle = ClientRectangle
        ' An unset BorderColor falls back to ForeColor.
        Dim borderBrush As SolidBrush = If(Color.Empty = FlatAppearance.BorderColor, _
            New SolidBrush(ForeColor), New SolidBrush(FlatAppearance.BorderColor))

        ' Left and right strips span the full height, while top and bottom strips fill only
        ' between them, so no pixel is painted twice. BorderSize 0 draws no border unless the
        ' button is focused.
        graphics.FillRectangle(borderBrush, rc.X, rc.Y, borderSize, rc.Height)
        graphics.FillRectangle(borderBrush, rc.X + rc.Width - borderSize, rc.Y, borderSize, rc.Height)
        graphics.FillRectangle(borderBrush, rc.X + borderSize, rc.Y, rc.Width - 2 * borderSize, borderSize)
        graphics.FillRectangle(borderBrush, rc.X + borderSize, rc.Y + rc.Height - borderSize, rc.Width - 2 * borderSize, borderSize)

        ' Paint focus rectangle.
        If Focused AndAlso ShowFocusCues Then
            Dim focusPen As Pen
            Dim focusRectangle As Rectangle
            ' The focus rectangle sits 3 px inside the border. With BorderSize 1 and focus,
            ' borderSize is 2 and the inset is 5.
            Dim focusBorderSize As Integer = borderSize + 3

            focusRectangle = ClientRectangle
            focusRectangle.Inflate(-focusBorderSize, -focusBorderSize)

            ' DrawRectangle covers Width+1 by Height+1 pixels, so the rectangle shrinks by one
            ' to stay inside the inset.
            focusRectangle.Width -= 1
            focusRectangle.Height -= 1

            focusPen = New Pen(SystemColors.ControlDark)
            graphics.DrawRectangle(focusPen, focusRectangle)
            focusPen.Dispose()
        End If

        ' Frees resources.
        backBrush.Dispose()
        borderBrush.Dispose()

    End Sub 'DrawFlatButton

    ''' <summary>
    ''' Renders splitbutton drop down part.
    ''' </summary>
    ''' <param name="graphics">The <see cref="System.Drawing.Graphics"/> used to paint.</param>
    Private Sub DrawSplitImage(ByVal graphics As Graphics)
        ' No divider in "always drop down" mode.
        If Not AlwaysDropDown Then
            ' Draws the divider.
            If SplitSize < Me.ClientSize.Width Then

                Dim hot As Boolean = SplitState = SplitButtonState.DropDown OrElse SplitState = SplitButtonState.HotDropDown
                Dim dark, light As Pen
                Dim topInset, bottomInset As Integer

                ' SystemPens are shared system objects and must not be disposed. Only the
                ' half-transparent pens created in the else branch are disposed after drawing.
                If hot Then
                    dark = SystemPens.ButtonShadow
                    light = SystemPens.ButtonFace
                Else
                    dark = New Pen(Color.FromArgb(128, SystemColors.ButtonShadow))
                    light = New Pen(Color.FromArgb(128, SystemColors.ButtonFace))
                End If

                ' The divider stops short of the top and bottom edges, leaving one more pixel
                ' at the top when the focus cue is drawn.
                topInset = If((Focused AndAlso ShowFocusCues), 5, 4)
                bottomInset = If((Not Focused OrElse Not ShowFocusCues), 5, 6)

                ' The classic, non-themed focused look adds a 1 px outline in
                ' DrawDefaultButton, so the divider moves in once more.
                If Focused AndAlso ShowFocusCues AndAlso Not Application.RenderWithVisualStyles AndAlso FlatStyle = FlatStyle.Standard Then
                    topInset += 1
                    bottomInset += 1
                End If

                ' For Flat, the insets grow with the border; BorderSize 1 leaves them as they
                ' are.
                If FlatStyle = FlatStyle.Flat Then
                    topInset += FlatAppearance.BorderSize - 1
                    bottomInset += FlatAppearance.BorderSize - 1

                    If Focused AndAlso ShowFocusCues Then
                        topInset += 2
                        bottomInset += 2
                    End If
                End If
                ' A dark line followed by a light line one pixel to its right gives the etched
                ' divider look.
                graphics.DrawLine(dark, Me.SplitBounds.Left, Me.SplitBounds.Top + topInset, _
                                    Me.SplitBounds.Left, Me.SplitBounds.Bottom - bottomInset)
                graphics.DrawLine(light, Me.SplitBounds.Left + 1, Me.SplitBounds.Top + topInset, _
                                    Me.SplitBounds.Left + 1, Me.SplitBounds.Bottom - bottomInset)

                If Not hot Then
                    ' Clean-up.
                    dark.Dispose()
                    light.Dispose()
                End If
            End If
        End If

        ' Draws the drop down part.
        If SplitBounds.Width <= 0 OrElse SplitBounds.Height <= 0 Then Return

        ' Calculates drawing area.
        Dim rect As Rectangle = SplitBounds
        ' For Flat, the width shrinks by BorderSize-2. BorderSize 1 widens it by 1 px,
        ' BorderSize 2 leaves it unchanged, and BorderSize 3 narrows it by 1 px.
        rect.Width -= If(FlatStyle = FlatStyle.Flat, FlatAppearance.BorderSize - 2, 0)

        ' The clip keeps a large split image or glyph inside the split part. ResetClip below
        ' removes it for later painting.
        graphics.SetClip(rect)

        ' Images are indexed by SplitButtonState value: Normal 0, Hot 1, Pressed 2, DropDown
        ' 3, HotDropDown 4, Disabled 5. A list with fewer images falls back to image 0 for the
        ' missing states.
        If SplitImageList IsNot Nothing AndAlso Not SplitImageList.Images.Empty Then
            Dim img As Image = SplitImageList.Images(0)

            If CInt(SplitState) < SplitImageList.Images.Count Then
                img = SplitImageList.Images(CInt(SplitState))
            End If

            ' In VB, shift binds more loosely than subtraction, so this halves the free space.
            ' Example: split width 24 and a 16 px image give a left offset of 4.
            graphics.DrawImage(img, rect.X + (rect.Width - SplitImageList.ImageSize.Width >> 1), _
                              rect.Y + (rect.Height - SplitImageList.ImageSize.Height >> 1))

        Else
            ' Calculates glyph central point.
            Dim glyphX As Single = rect.X + rect.Width / 2.0F - 1
            Dim glyphY As Single = rect.Y + rect.Height / 2.0F

            ' Draws glyph.
            graphics.CompositingQuality = Drawing2D.CompositingQuality.Default
            ' Without antialiasing, the small triangle keeps crisp pixel edges.
            graphics.SmoothingMode = Drawing2D.SmoothingMode.None
            ' The triangle is 6×scale wide and 2×DefaultSplitGlyphScaling×scale tall, with its
            ' apex pointing down. At scale 1.5 it is 9 px wide and 4.5 px tall, centred on
            ' glyphY. Zero collapses it to a point, and a negative factor flips it to point
            ' up.
            Using glyphBrush As New SolidBrush(If(Enabled, ForeColor, SystemColors.ControlDark))
                graphics.FillPolygon(glyphBrush, New PointF() { _
                    New PointF(glyphX - 3.0F * SplitGlyphScaling, glyphY - DefaultSplitGlyphScaling * SplitGlyphScaling), _
                    New PointF(glyphX + 3.0F * SplitGlyphScaling, glyphY - DefaultSplitGlyphScaling * SplitGlyphScaling), _
                    New PointF(glyphX, glyphY + DefaultSplitGlyphScaling * SplitGlyphScaling)})
            End Using

        End If

        graphics.ResetClip()

    End Sub 'DrawSplitImage

    ''' <summary>
    ''' Renders the control when <see cref="FlatStyle"/> is Standard.
    ''' </summary>
    ''' <param name="graphics">The <see cref="System.Drawing.Graphics"/> used to paint.</param>
    ''' <param name="state">The state of the button.</param>
    Private Sub DrawDefaultButton(ByVal graphics As Graphics, ByVal state As System.Windows.Forms.VisualStyles.PushButtonState)

        Dim rect As Rectangle = ClientRectangle

        ' Classic, non-themed focused buttons shrink by 1 px to leave room for the outline
        ' drawn below.
        If (Not Application.RenderWithVisualStyles) AndAlso Focused Then
            rect.Inflate(-1, -1)
        End If

        ' This is a Shared ButtonRenderer setting, so it affects all ButtonRenderer drawing in
        ' the process. It makes the renderer use visual styles only when the application does.
        ButtonRenderer.RenderMatchingApplicationState = True
        ' The text is empty here because DrawText draws the caption with its own alignment.
        ButtonRenderer.DrawButton(graphics, rect, String.Empty, Font, Focused AndAlso ShowFocusCues, state)

        If Not Application.RenderWithVisualStyles AndAlso Focused Then
            rect = ClientRectangle
            rect.Width -= 1
            rect.Height -= 1

            Using framePen As New Pen(ForeColor)
                graphics.DrawRectangle(framePen, rect)
            End Using
        End If

        ' Fills background.
        If Not UseVisualStyleBackColor Then
            Dim fillRect As Rectangle = ClientRectangle

            ' The 4 px inset keeps the themed border visible while BackColor covers the face.
            fillRect.Inflate(-4, -4)
            Using fillBrush As New SolidBrush(BackColor)
                graphics.FillRectangle(fillBrush, fillRect)
            End Using
        End If

    End Sub 'DrawDefaultButton

    ''' <summary>
    ''' Renders Text and Image in the content part of the control.
    ''' </summary>
    ''' <param name="graphics">The <see cref="System.Drawing.Graphics"/> used to paint.</param>
    Private Sub DrawText(ByVal graphics As Graphics)

        ' With no content part left, neither text nor image is drawn.
        If SplitSize >= Me.ClientSize.Width Then Exit Sub

        ' The inset matches AutoSizeButtonText: BorderSize for Flat, and a fixed 4 px
        ' otherwise.
        Dim borderSize As Integer = If(FlatStyle = System.Windows.Forms.FlatStyle.Flat, FlatAppearance.BorderSize, 4)

        Dim contentRect As Rectangle = ContentRectangle
        contentRect.Inflate(-borderSize, -borderSize)
        ' Only the left, top and bottom are inset; the right edge is restored to reach the
        ' divider. Example: 130×23 with split 24 gives a content width of 106, which inflates
        ' to x4 y4 w98 h15, then w102.
        contentRect.Width += borderSize
        If FlatStyle = System.Windows.Forms.FlatStyle.Flat Then
            ' For Flat, layout moves in 5 more px on each side, but the clip below keeps the
            ' wider rectangle.
            contentRect.Inflate(-5, -5)
        End If

        Dim clipRect As Rectangle = ContentRectangle
        clipRect.Inflate(-borderSize, -borderSize)
        clipRect.Width += borderSize
        graphics.SetClip(clipRect)

        Dim textBrush As New SolidBrush(ForeColor)
        Dim layoutRect As Rectangle = contentRect

        layoutRect.X += Padding.Left
        layoutRect.Y += Padding.Top
        ' Two more pixels come off the right so text keeps clear of the divider.
        layoutRect.Width -= Padding.Left + Padding.Right + 2
        layoutRect.Height -= Padding.Top + Padding.Bottom

        Dim textFormatFlags As TextFormatFlags = GetTextFormatFlags()
        Dim stringFormat As StringFormat = GetStringFormat()
        Dim textRect As Rectangle
        Dim sz As Drawing.Size
        If UseCompatibleTextRendering Then
            Dim sf As SizeF = graphics.MeasureString(Text, Font, layoutRect.Width, stringFormat)

            sz = sf.ToSize()

            sz.Width += 1
            sz.Width += 1  'added to prevent the text being cut by one char at times.
            textRect = New Rectangle(New Point(0, 0), sz)
        Else
            ' Measuring with the same flags and bounds as DrawText keeps the wrap points
            ' identical.
            sz = TextRenderer.MeasureText(Text, Font, layoutRect.Size, textFormatFlags)
            textRect = New Rectangle(New Point(0, 0), sz)
        End If

        ' Renders image.
        Dim image As Image = Me.GetCurrentImage()

        If image IsNot Nothing Then
            ' The image keeps its own size and is never scaled; parts outside the clip are cut
            ' off.
            Dim location As Rectangle = New Rectangle(New Point(0, 0), image.Size)

            Select Case ImageAlign
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    location.X = layoutRect.Left

                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    ' Centring truncates toward zero and shifts 1 px right. Example: layoutRect x9
                    ' w86 with a 16 px image gives 45.
                    location.X = CInt(Fix(layoutRect.Width / 2.0F - location.Width / 2.0F)) + layoutRect.X + 1

                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    location.X = layoutRect.Right - location.Width

            End Select

            Select Case ImageAlign
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    location.Y = layoutRect.Top

                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    location.Y = CInt(Fix(layoutRect.Height / 2.0F - location.Height / 2.0F)) + layoutRect.Y

                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    location.Y = layoutRect.Bottom - location.Height

            End Select

            If Enabled Then
                graphics.DrawImageUnscaled(image, location)
            Else
                ControlPaint.DrawImageDisabled(graphics, image, location.X, location.Y, BackColor)
            End If
        End If

        ' Adjust rectangle to text align property.
        Select Case TextAlign
            ' Text is placed from TextAlign alone, independent of the image, so the two can
            ' overlap.
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                textRect.X = layoutRect.Left

            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                textRect.X = CInt(Fix(layoutRect.Width / 2.0F - textRect.Width / 2.0F)) + layoutRect.X

            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                textRect.X = layoutRect.Right - textRect.Width

        End Select

        Select Case TextAlign
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                textRect.Y = layoutRect.Top

            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                textRect.Y = CInt(Fix(layoutRect.Height / 2.0F - textRect.Height / 2.0F)) + layoutRect.Y

            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                textRect.Y = layoutRect.Bottom - textRect.Height

        End Select

        ' Renders text.
        If UseCompatibleTextRendering Then

            graphics.DrawString(Text, Font, textBrush, textRect, stringFormat)
        Else
            If Enabled Then
                TextRenderer.DrawText(graphics, Text, Font, textRect, ForeColor, textFormatFlags)
            Else
                ' Themed disabled text is plain ControlDark. The classic look is embossed: a
                ' light copy offset by 1,1 with the dark text on top.
                If Application.RenderWithVisualStyles Then
                    TextRenderer.DrawText(graphics, Text, Font, textRect, SystemColors.ControlDark, textFormatFlags)
                Else
                    textRect.Offset(1, 1)
                    TextRenderer.DrawText(graphics, Text, Font, textRect, SystemColors.ControlLightLight, textFormatFlags)
                    textRect.Offset(-1, -1)
                    TextRenderer.DrawText(graphics, Text, Font, textRect, SystemColors.ControlDark, textFormatFlags)
                End If
            End If
        End If


        textBrush.Dispose()
        stringFormat.Dispose()
        graphics.ResetClip()

    End Sub 'DrawText

    ''' <summary>
    ''' Synchronously generates a <see cref="System.Windows.Forms.Control.Click"/> event for a control.
    ''' </summary>
    Public Sub PerformClick() Implements IButtonControl.PerformClick

        ' This goes through OnClick, so it raises SplitClick instead of Click when
        ' AlwaysDropDown is set or the cursor is over the split part.
        OnClick(EventArgs.Empty)

    End Sub 'PerformClick

    ''' <summary>
    ''' Resizes the button to fit its contents if <see cref="Windows.Forms.Control.AutoSize"/> property is active.
    ''' </summary>
    Friend Sub AutoSizeButtonText()

        ' Every setter that affects content calls this method; it does nothing while AutoSize
        ' is off.
        If Not AutoSize Then Exit Sub

        Dim textSize As Drawing.Size
        Dim maxSize As New Drawing.Size
        Dim graphics As Graphics = CreateGraphics()
        Dim image As Image = GetCurrentImage()

        Dim textFormatFlags As TextFormatFlags = GetTextFormatFlags()
        Dim stringFormat As StringFormat = GetStringFormat()

        If UseCompatibleTextRendering Then
            ' The horizontal spacing is required to prevent the text being cut by one char at times.
            textSize = graphics.MeasureString(Text, Font, Integer.MaxValue, stringFormat).ToSize
            textSize.Width += 2
        Else
            ' The horizontal spacing is required to prevent the text being cut by one char at times.
            textSize = TextRenderer.MeasureText(Text, Font, New Drawing.Size(Integer.MaxValue, Integer.MaxValue), textFormatFlags)
            textSize.Width += 2
        End If
        graphics.Dispose()
        stringFormat.Dispose()

        ' Text and image share the same area, so each dimension is the larger of the two.
        If image Is Nothing Then
            maxSize = textSize
        Else
            maxSize.Width = Math.Max(textSize.Width, image.Width)
            maxSize.Height = Math.Max(textSize.Height, image.Height)
        End If
        Dim proposedSize As New Drawing.Size(maxSize.Width + Padding.Horizontal, maxSize.Height + Padding.Vertical)

        Dim oneSide As Integer
        ' oneSide is the inset on each side, and the shift doubles it for both sides. Flat
        ' with BorderSize 1 adds 12 px, and standard adds 8 px. Example: text 40×13 with no
        ' padding becomes 48×21 before SplitSize is added.
        If FlatStyle = System.Windows.Forms.FlatStyle.Flat Then
            oneSide = FlatAppearance.BorderSize + 5
            proposedSize.Width += oneSide << 1
            proposedSize.Height += oneSide << 1
        Else
            oneSide = 4
            proposedSize.Width += oneSide << 1
            proposedSize.Height += oneSide << 1
        End If

        ' Suspending layout batches the separate Width and Height changes into one layout
        ' pass.
        SuspendLayout()
        ' GrowOnly never shrinks: at 130×23, that 48×21 case keeps 130×23. GrowAndShrink sets
        ' the exact size, then adds the split width.
        If GetAutoSizeMode() = System.Windows.Forms.AutoSizeMode.GrowOnly Then
            Width = Math.Max(Size.Width, proposedSize.Width + SplitSize)
            Height = Math.Max(Size.Height, proposedSize.Height)
        Else
            Size = proposedSize
            Width = Width + SplitSize
        End If

        ResumeLayout()

    End Sub 'AutoSizeButtonText

    ''' <summary>
    ''' Renders button and updates current state.
    ''' </summary>
    Public Overrides Sub Refresh()

        ' The state is recomputed before the base repaint, so the repaint reflects focus and
        ' hover as they are now.
        SetVisualState()
        MyBase.Refresh()

    End Sub 'Refresh

    ''' <summary>
    ''' Resets the BackColor property to its default value.
    ''' </summary>
    Private Sub ResetBackColor()

        BackColor = Control.DefaultBackColor

    End Sub 'ResetBackColor

    ''' <summary>
    ''' Resets the flat appearance properties to their default value.
    ''' </summary>
    Private Sub ResetFlatAppearance()

        ' A new default instance replaces the old one.
        _flatAppearance = New NetSplitButtonAppearance(Me)

    End Sub 'ResetFlatAppearance

    ''' <summary>
    ''' Shows the <see cref="ContextMenuStrip"/> if there is one.
    ''' </summary>
    Private Sub ShowSplitMenu()

        If ContextMenuStrip Is Nothing Then Return

        ' MenuShowing fires before Show, so handlers can still fill or change the menu.
        OnBeforeMenuShown(EventArgs.Empty)
        ' The menu opens at the button's bottom-left corner, in control coordinates.
        ContextMenuStrip.Show(Me, New Point(0, Height))
        ' Show raises VisibleChanged before this assignment runs, so the handler sees the
        ' marker unset. Callers therefore run SetVisualState again after ShowSplitMenu, and
        ' only then does the button show HotDropDown.
        _lastClickedSplitButton = Me

    End Sub 'ShowSplitMenu

    ''' <summary>
    ''' Updates the visual state of the split button.
    ''' </summary>
    ''' <remarks>The state depends on the control status: enabled, disabled, hot, pressed.</remarks>
    Friend Sub SetVisualState()

        If Enabled Then
            ' The marker is Shared, so when several split buttons use one ContextMenuStrip,
            ' only the button that opened it is held as HotDropDown. The others fall through
            ' to the hover tests below.
            If _splitContextMenu IsNot Nothing AndAlso _splitContextMenu.Visible AndAlso _lastClickedSplitButton Is Me Then
                ' Keeps the split button as pressed to show the drop down list.
                SplitState = SplitButtonState.HotDropDown
            Else
                ' This checks the content part. A held Space key counts as Pressed wherever
                ' the cursor is. MouseButtons is the current physical button state, not the
                ' last event's.
                If MouseIsOverContentPart OrElse _splitSpaceKeyIsDown Then
                    ' The main part is hot. Tells if it is also pressed.
                    SplitState = If(MouseButtons = System.Windows.Forms.MouseButtons.Left OrElse _
                        _splitSpaceKeyIsDown, SplitButtonState.Pressed, _
                        SplitButtonState.Hot)

                ElseIf MouseIsOverSplitPart Then
                    SplitState = If(MouseButtons = System.Windows.Forms.MouseButtons.Left, _
                        SplitButtonState.HotDropDown, SplitButtonState.DropDown)

                Else
                    SplitState = SplitButtonState.Normal
                End If
            End If
        Else
            ' A disabled button shows Disabled whatever the cursor, keys or menu do.
            SplitState = SplitButtonState.Disabled
        End If

    End Sub 'SetVisualState

#End Region 'Public methods

#Region "Self Formating (internal to NetSplitButton)"

    ''' <summary>
    ''' Throws an <see cref="ArgumentException"/> if the argument is not valid.
    ''' </summary>
    ''' <param name="argValid">True if the argument is valid.</param>
    ''' <param name="argName">The argument name.</param>
    Private Sub VerifyArgument(ByVal argValid As Boolean, ByVal argName As String)

        ' The message comes from the string table with argName formatted into it.
        If Not argValid Then
            Dim msg As New System.Text.StringBuilder()
            msg.AppendFormat(StringTable.GetString(1521), argName, True)
            Throw New ArgumentException(msg.ToString())
        End If

    End Sub 'VerifyArgument

#End Region 'Self Formating (internal to NetSplitButton)

#End Region 'Methods

#Region "Properties"

#Region "Readonly properties"

#Region "Split button bounds rectangle"

    ''' <summary>
    ''' Represents content part bounds.
    ''' </summary>
    ''' <returns>Bounds of the part left of the drop down part.</returns>
    Private ReadOnly Property ContentRectangle() As Rectangle

        Get

            ' The content part is whatever lies left of the split part. With Flat, the split
            ' part already includes the border width, so the content part narrows with it.
            Return New Rectangle( _
                   ClientRectangle.X, _
                   ClientRectangle.Y, _
                   ClientSize.Width - SplitBounds.Width, _
                   ClientSize.Height _
                    )
        End Get

    End Property 'Readonly property - ContentRectangle

    ''' <summary>
    ''' Represents drop down part bounds.
    ''' </summary>
    ''' <value>A rectangle used to define the drop down part bounds.</value>
    ''' <returns>Bounds of visible drop down part.</returns>
    Private ReadOnly Property SplitBounds() As Rectangle

        Get
            ' Worked values: ClientSize.Width 130 and SplitSize 24 give offset 106, so the
            ' split part is x=106, width 24. With Flat and BorderSize 2, offset is 104, x=104
            ' and width 26. X never goes below 0.
            Dim offset As Integer = Me.ClientSize.Width

            offset -= Math.Max(SplitSize, 0)

            If FlatStyle = System.Windows.Forms.FlatStyle.Flat Then
                offset -= FlatAppearance.BorderSize
            End If

            Return New Rectangle( _
                    ClientRectangle.X + Math.Max(offset, 0), _
                    ClientRectangle.Y, _
                    ClientSize.Width - offset, _
                    ClientSize.Height _
                     )
        End Get

    End Property 'Readonly property - SplitBounds

#End Region 'Split button bounds rectangle

    ''' <summary>
    ''' Gets the default size of the control.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As Drawing.Size

        Get
            Return New Drawing.Size(130, 23)
        End Get

    End Property 'DefaultSize

#End Region 'Readonly properties

#Region "Property handlers"

    ''' <summary>
    ''' Gets or sets the current visual state of the split button.
    ''' </summary>
    ''' <remarks>The control is repainted when the state changes.</remarks>
    Private Property SplitState() As SplitButtonState

        Get
            Return _splitButtonState
        End Get

        Set(ByVal value As SplitButtonState)
            ' Skipping unchanged values avoids a synchronous repaint on every mouse move.
            If _splitButtonState = value Then Exit Property
            _splitButtonState = value
            Invalidate()
            Update()
        End Set

    End Property 'SplitState

    ''' <summary>
    ''' Gets or sets a value indicates whether the dropdown button displays the DropDown when the control 
    ''' is clicked anywhere. If True, the dropdown button displays the DropDown when the control is clicked; otherwise, False.
    ''' </summary>
    ''' <value>
    ''' Set to True if the whole control has to drop down when clicked, False if the alternate click behavior has to be activated.
    ''' </value>
    ''' <returns>True if the dropdown button displays the DropDown when the control is clicked, and False if the alternate click behavior has been activated.</returns>
    <Browsable(True)> _
    <Category("Behavior")> _
    <Description("Indicates whether the SplitButton always shows the drop-down menu even if the non-split part is clicked.")> _
    <DefaultValue(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property AlwaysDropDown() As Boolean

        Get
            Return _alwaysDropDown
        End Get

        Set(ByVal value As Boolean)
            If _alwaysDropDown = value Then Exit Property
            _alwaysDropDown = value
            SetVisualState()
            Invalidate()
            Update()
        End Set

    End Property 'AlwaysDropDown

    ''' <summary>
    ''' Gets or sets a value indicating whether the <see cref="Control.Text"/> property is truncated with an ellipsis 
    ''' (‘...’) character if it is too long to be displayed in the current width of the control.
    ''' </summary>
    ''' <value>True if the text is to be truncated with an ellipsis; False otherwise.</value>
    ''' <returns>True if the text is truncated with an ellipsis; False otherwise.</returns>
    <Description("This property controls the activation handling of bleedover for the text that extends beyond the width of the button.")> _
    <DefaultValue(False)> _
    <Category("Behavior")> _
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property AutoEllipsis() As Boolean

        Get
            Return _autoEllipsis
        End Get

        Set(ByVal value As Boolean)
            If _autoEllipsis <> value Then
                _autoEllipsis = value
                Invalidate()
                Update()
            End If
        End Set

    End Property 'AutoEllipsis

    ''' <summary>
    ''' Gets or sets a value indicating whether the control is automatically resized to fit its contents.
    ''' </summary>
    ''' <value>true if the <see cref="NetSplitButton"/> should adjust its size to fit its contents; false if the control should not resize automatically. The default value is false.</value>
    ''' <returns>True if the control adjusts its size automatically; otherwise, false.</returns>
    <Browsable(True)> _
    <DefaultValue(False)> _
    <Description("Indicates whether the control is automatically resized to fit its contents.")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Category("Layout")> _
    Public Overrides Property AutoSize() As Boolean

        Get
            Return MyBase.AutoSize
        End Get

        Set(ByVal value As Boolean)
            If MyBase.AutoSize <> value Then

                MyBase.AutoSize = value
                ' Ellipsis trimming is turned off because an auto-sized button grows to fit
                ' its text.
                If value Then AutoEllipsis = False  ' Truncating text is not allowed in autsize mode because control shrink.

                AutoSizeButtonText()
                SetVisualState()
                Invalidate()
                Update()

            End If
        End Set

    End Property 'AutoSize

    ''' <summary>
    ''' Gets or sets the mode by which the control automatically resizes itself.
    ''' </summary>
    ''' <value>One of the AutoSizeMode values. The default is GrowOnly.</value>
    ''' <returns>One of the AutoSizeMode values.</returns>
    <Browsable(True)> _
    <Category("Layout")> _
    <Description("Allows the control to optionally shrink when AutoSize is true.")> _
    <DefaultValue(GetType(AutoSizeMode), "GrowOnly")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property AutoSizeMode() As AutoSizeMode

        Get
            Return GetAutoSizeMode()
        End Get

        Set(ByVal value As AutoSizeMode)
            If GetAutoSizeMode() <> value Then
                SetAutoSizeMode(value)

                AutoSizeButtonText()
                SetVisualState()
                Invalidate()
                Update()
            End If
        End Set

    End Property 'AutoSizeMode

    ''' <summary>
    ''' Gets or sets the background color of a split button control.
    ''' </summary>
    ''' <value>A System.Drawing.Color that represents the background color of this split button control.
    ''' The default value of the property is the standard control color, as returned by the DefaultBackColor property.</value>
    ''' <returns>A System.Drawing.Color that represents the background color of the control.
    ''' The default is the value of the System.Windows.Forms.Control.DefaultBackColor property.</returns>
    <Description("For buttons whose FlatStyle is FlatStyle.Flat, determines the appearance of the border and the colors used to indicate its state")> _
    <Category("Appearance")> _
    <Browsable(True)> _
    Public Overrides Property BackColor() As Color

        Get
            Return MyBase.BackColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            If Not MyBase.BackColor.Equals(Value) Then
                MyBase.BackColor = Value

                ' Any explicit colour turns off the visual-style back colour, so
                ' DrawDefaultButton fills the face with BackColor.
                _useVisualStyleBackColor = False
                Invalidate()
                Update()
            End If
        End Set

    End Property 'BackColor

    ''' <summary>
    ''' Gets or sets the ContextMenuStrip control shown as the drop down menu of the split button.
    ''' </summary>
    ''' <value>The ContextMenuStrip associated with this control. The default value is null.</value>
    ''' <returns>The ContextMenuStrip associated with this control.</returns>
    <Browsable(True)> _
     <DefaultValue(CStr(Nothing))> _
     <Description("ContextMenuStrip associated with this control.")> _
     <Category("Behavior")> _
     Public Overrides Property ContextMenuStrip() As ContextMenuStrip

        Get
            Return _splitContextMenu
        End Get

        Set(ByVal value As ContextMenuStrip)
            If _splitContextMenu IsNot Nothing Then
                ' Unhook the previous menu before replacing it, so it no longer drives this
                ' button's state. RemoveHandler matches only the same delegate instance, which
                ' is why the handler is kept in a ReadOnly field rather than built anew with
                ' AddressOf.
                RemoveHandler _splitContextMenu.VisibleChanged, _visibleChangedHandler
            End If

            _splitContextMenu = value

            If _splitContextMenu IsNot Nothing Then
                AddHandler _splitContextMenu.VisibleChanged, _visibleChangedHandler
            End If
        End Set

    End Property 'ContextMenuStrip

    ''' <summary>
    ''' Gets or sets a value indicating whether the double click event is raised on the control.
    ''' </summary>
    ''' <value>true if double clicks raise double click events; otherwise, false. The default is false.</value>
    ''' <returns>true if double clicks raise double click events; otherwise, false.</returns>
    <Browsable(True)> _
     <DefaultValue(False)> _
     <Description("Indicates whether the double click event is raised on the SplitButton.")> _
     <Category("Behavior")> _
     Public Property DoubleClickEnabled() As Boolean

        Get
            Return _doubleClickEnabled
        End Get

        Set(ByVal value As Boolean)
            _doubleClickEnabled = value
        End Set

    End Property 'DoubleClickEnabled

    ''' <summary>
    ''' Gets or sets the value returned to the parent form when the button is clicked.
    ''' </summary>
    ''' <value>One of the System.Windows.Forms.DialogResult values.</value>
    ''' <returns>One of the System.Windows.Forms.DialogResult values.</returns>
    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult

        Get
            Return _dialogResult
        End Get

        Set(ByVal value As DialogResult)
            _dialogResult = value
        End Set

    End Property 'DialogResult

    ''' <summary>
    ''' Gets the border and fill colors to use with the button control.
    ''' </summary>
    ''' <value>A NetSplitButtonAppearance that represents the border, fill, and check box colors for the control.</value>
    ''' <returns>A NetSplitButtonAppearance that represents the border, fill, and check box colors to use with the control.</returns>
    <Browsable(True)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
     <Category("Appearance")> _
     <Description("For buttons whose FlatStyle is FlatStyle.Flat, determines the appearance of the border and the colors used to indicate its state.")> _
     Public ReadOnly Property FlatAppearance() As NetSplitButtonAppearance

        Get
            If _flatAppearance IsNot Nothing Then
                Return _flatAppearance
            End If

            Return New NetSplitButtonAppearance(Me)
        End Get

    End Property 'FlatAppearance

    ''' <summary>
    ''' Gets or sets the flat style appearance of the button control.
    ''' </summary>
    ''' <value>One of the FlatStyle values. The default is FlatStyle.Standard.</value>
    ''' <returns>One of the FlatStyle values.</returns>
    <Browsable(True)> _
     <DefaultValue(GetType(System.Windows.Forms.FlatStyle), "Standard")> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Description("Gets or sets the visual style of the button.")> _
     <Category("Appearance")> _
     Public Property FlatStyle() As System.Windows.Forms.FlatStyle

        Get
            Return _flatStyle
        End Get

        Set(ByVal value As System.Windows.Forms.FlatStyle)
            If _flatStyle = value Then Exit Property
            _flatStyle = value

            ' Flat and other styles use different insets, so the auto size changes with the
            ' style.
            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'FlatStyle

    ''' <summary>
    ''' Gets or sets the image that is displayed on a button control.
    ''' </summary>
    ''' <value>The System.Drawing.Image to display on the button control.</value>
    ''' <returns>The System.Drawing.Image displayed on the button control.</returns>
    <Browsable(True)> _
     <DefaultValue(CStr(Nothing))> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Description("Gets or sets the image that is displayed on a button control.")> _
     <Category("Appearance")> _
     Public Property Image() As Image 'System.Drawing.Image

        Get
            Return _image
        End Get

        Set(ByVal value As Image) 'System.Drawing.Image)
            ' A reference check means changing pixels in the same Image instance does not
            ' repaint.
            If Object.ReferenceEquals(_image, value) Then Exit Property

            _image = value

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'Image

    ''' <summary>
    ''' Gets or sets the alignment of the image on the button control.
    ''' </summary>
    ''' <value>One of the System.Drawing.ContentAlignment values. The default is MiddleCenter.</value>
    ''' <returns>One of the System.Drawing.ContentAlignment values.</returns>
    <Description("The alignment of the image that will be displayed on the control.")> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Category("Appearance")> _
     <DefaultValue(GetType(System.Drawing.ContentAlignment), "MiddleCenter")> _
     <Browsable(True)> _
     Public Property ImageAlign() As ContentAlignment 'System.Drawing.ContentAlignment

        Get
            Return _imageAlign
        End Get

        Set(ByVal Value As System.Drawing.ContentAlignment)
            If _imageAlign = Value Then Exit Property
            _imageAlign = Value

            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'ImageAlign

    ''' <summary>
    ''' Gets or sets the image list index value of the image displayed on the button control.
    ''' </summary>
    ''' <value>The zero-based index value of the image list image to display on the Button. The default value is -1.</value>
    ''' <returns>The zero-based index value of the image list image to display on the Button, or -1 if no ImageIndex is assigned.</returns>
    <Category("Appearance")> _
     <DefaultValue(DefaultImageIndex)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Browsable(True)> _
     <Description("The index of the image in the ImageList to display on the control.")> _
     Public Property ImageIndex() As Integer

        Get

            ' The clamped index is only reported. The stored index is kept, and
            ' GetCurrentImage uses the stored one, so it finds no image by index.
            If _imageIndex <> -1 AndAlso _imageList IsNot Nothing Then

                If _imageIndex >= _imageList.Images.Count Then
                    Return _imageList.Images.Count - 1
                End If

            End If

            Return _imageIndex

        End Get

        Set(ByVal value As Integer)
            ' -1 or any non-negative value is accepted, and anything below -1 throws
            ' ArgumentException. No upper bound is checked here.
            VerifyArgument(value = -1 OrElse value >= 0, StringTable.GetString(1440))

            If value = _imageIndex Then Exit Property

            _imageIndex = value
            ' Index and key are mutually exclusive; setting one clears the other.
            _imageKey = String.Empty

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'ImageIndex

    ''' <summary>
    ''' Gets or sets the key accessor for the image in the System.Windows.Forms.ImageList
    ''' that is displayed on a button control.
    ''' </summary>
    ''' <value>The key of the System.Windows.Forms.ImageList image displayed on the button control.</value>
    ''' <returns>The key of the System.Windows.Forms.ImageList image displayed on the button control.</returns>
    <Category("Appearance")> _
     <Description("Gets or sets the image list index key of the image displayed on the button control.")> _
     <DefaultValue("")> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Browsable(True)> _
     Public Property ImageKey() As String

        Get
            Return _imageKey
        End Get

        Set(ByVal value As String)
            value = If(value IsNot Nothing, value, String.Empty)
            ' A change of case alone is ignored, in line with ImageList key lookup, which
            ' ignores case.
            If _imageKey.Equals(value, System.StringComparison.InvariantCultureIgnoreCase) Then Exit Property

            _imageIndex = -1
            _imageKey = value

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'ImageKey

    ''' <summary>
    ''' Gets or sets the System.Windows.Forms.ImageList that contains the System.Drawing.Image displayed on a button control.
    ''' </summary>
    ''' <value>The System.Windows.Forms.ImageList used by the control to access the Image.
    ''' The default value is null.</value>
    ''' <returns>The System.Windows.Forms.ImageList that specifies the button's image.</returns>
    <Browsable(True)> _
    <DefaultValue(CStr(Nothing))> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Description("Gets or sets the ImageList that contains the Image displayed on a button control.")> _
    <Category("Appearance")> _
    Public Property ImageList() As ImageList 'System.Windows.Forms.ImageList

        Get
            Return _imageList
        End Get

        Set(ByVal value As ImageList) 'System.Windows.Forms.ImageList)
            If Object.ReferenceEquals(_imageList, value) Then Exit Property

            _imageList = value

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'ImageList

    ''' <summary>
    ''' Gets or sets the Input Method Editor (IME) mode of this object.
    ''' </summary>
    ''' <value>One of the ImeMode values. The default is ImeMode.NoControl.</value>
    ''' <returns>One of the ImeMode values.</returns>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Description("Determine the IME (Input Method Editor) status of the object when selected.")> _
    <DefaultValue(DefaultImeMode)> _
    <Category("Behavior")> _
    Public Overloads Property ImeMode() As ImeMode

        Get
            Return MyBase.ImeMode
        End Get

        Set(ByVal Value As ImeMode)
            MyBase.ImeMode = Value
        End Set

    End Property 'ImeMode

    ''' <summary>
    ''' Indicates whether the mouse cursor is over the content part of the control.
    ''' </summary>
    Private ReadOnly Property MouseIsOverContentPart() As Boolean

        Get
            ' This reads the live cursor position, so it can be called from keyboard and click
            ' paths as well as mouse events.
            Return ContentRectangle.Contains(PointToClient(MousePosition))
        End Get

    End Property 'MouseIsOverContentPart

    ''' <summary>
    ''' Indicates whether the mouse cursor is over the split part of the control.
    ''' </summary>
    Private ReadOnly Property MouseIsOverSplitPart() As Boolean

        Get

            Return SplitBounds.Contains(PointToClient(MousePosition))

        End Get

    End Property 'MouseIsOverSplitPart

    ''' <summary>
    ''' Gets or sets a value indicating split areas glyph scaling factor.
    ''' </summary>
    ''' <value>Glyph scaling factor of the split button. Default is <c>1.5</c> </value>
    ''' <returns>Glyph scaling factor of the split button.</returns>
    <Description("Split are glyph scaling factor.")> _
    <Category("Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(True)> _
    <DefaultValue(DefaultSplitGlyphScaling)> _
    Public Property SplitGlyphScaling() As Single

        Get
            Return _splitGlyphScaling
        End Get

        Set(ByVal Value As Single)
            If Not _splitGlyphScaling = Value Then
                _splitGlyphScaling = Value

                SetVisualState()
                Invalidate()
                Update()

            End If
        End Set

    End Property 'SplitGlyphScaling

    ''' <summary>
    ''' Gets or sets the ImageList that contains the Image displayed on a split part of the button control.
    ''' </summary>
    ''' <value>ImageList for the split button part.</value>
    ''' <returns>ImageList for the split button part.</returns>
    <Category("Appearance")> _
     <Description("ImageList for the split button part.")> _
     <DefaultValue(CStr(Nothing))> _
     <Browsable(True)> _
     Public Property SplitImageList() As ImageList 'System.Windows.Forms.ImageList

        Get
            Return _splitImageList
        End Get

        Set(ByVal value As ImageList) 'System.Windows.Forms.ImageList)
            If Not Object.ReferenceEquals(_splitImageList, value) Then

                _splitImageList = value

                SetVisualState()
                Invalidate()
                Update()

            End If
        End Set

    End Property 'SplitImageList

    ''' <summary>
    ''' Gets or sets a value indicating split area width in pixels.
    ''' </summary>
    ''' <value>Split Size in pixels. Specified value will be set to effective value (split size should be not less than 0 
    ''' and not longer than the whole button size.</value>
    ''' <returns>Split Size in pixels.</returns>
    <Description("Split part width in pixels.")> _
    <Category("Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <Browsable(True)> _
     <DefaultValue(DefaultSplitSize)> _
     Public Property SplitSize() As Integer

        Get
            Return _splitSize
        End Get

        Set(ByVal Value As Integer)
            ' The value is clamped to 0..Width when set, for example Width 130: 200 becomes
            ' 130 and -5 becomes 0. Later Width changes do not re-clamp it, and because the
            ' clamp uses the current Width, Width must be set before SplitSize.
            Value = Math.Min(Math.Max(Value, 0), Width)
            If _splitSize = Value Then Exit Property

            _splitSize = Value

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'SplitSize

    ''' <summary>
    ''' Gets or sets the text caption displayed in the button.
    ''' </summary>
    ''' <value>The text displayed in the button.</value>
    ''' <returns>The text displayed in the button.</returns>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(True)> _
    <Description("Gets or sets the text caption displayed in the button.")> _
    <DefaultValue("")> _
    <Category("Appearance")> _
    Public Overrides Property Text() As String

        Get
            Return MyBase.Text
        End Get

        Set(ByVal value As String)
            ' Nothing is stored as an empty string. The ordinal comparison treats a change of
            ' case as a real change.
            value = If(value IsNot Nothing, value, String.Empty)
            If MyBase.Text.Equals(value, System.StringComparison.Ordinal) Then Exit Property

            MyBase.Text = value

            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'Text

    ''' <summary>
    ''' Gets or sets the alignment of the text on the button control.
    ''' </summary>
    ''' <value>One of the System.Drawing.ContentAlignment values. The default is MiddleCenter.</value>
    ''' <returns>One of the System.Drawing.ContentAlignment values.</returns>
    <Category("Appearance")> _
     <Browsable(True)> _
     <Description("Gets or sets the alignment of the text on the button control.")> _
     <DefaultValue(GetType(System.Drawing.ContentAlignment), "MiddleCenter")> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     Public Property TextAlign() As ContentAlignment 'System.Drawing.ContentAlignment

        Get
            Return _textAlign
        End Get

        Set(ByVal Value As System.Drawing.ContentAlignment)
            If _textAlign = Value Then Exit Property
            _textAlign = Value

            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'TextAlign

    ''' <summary>
    ''' Gets or sets a value indicating whether GDI+ (<see cref="Graphics.DrawString"/>) or GDI
    ''' (<see cref="System.Windows.Forms.TextRenderer"/>) is used to render <see cref="NetSplitButton"/> Text.
    ''' </summary>
    ''' <value>True to use GDI+ rendering; False to use GDI rendering.</value>
    ''' <returns>True to use GDI+ rendering; False to use GDI rendering.</returns>
    <Browsable(True)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
     <DefaultValue(DefaultUseCompatibleTextRendering)> _
     <Description("Specifies whether text rendering shoud be compatible with previous releases of Windows Forms.")> _
     <Category("Behavior")> _
     Public Property UseCompatibleTextRendering() As Boolean

        Get
            Return _useCompatibleTextRendering
        End Get

        Set(ByVal Value As Boolean)
            If _useCompatibleTextRendering = Value Then Exit Property
            _useCompatibleTextRendering = Value

            ' GDI+ and GDI measure text differently, so the auto size is recomputed.
            AutoSizeButtonText()
            Invalidate()
            Update()

        End Set

    End Property 'UseCompatibleTextRendering

    ''' <summary>
    ''' Gets or sets a value indicating whether an ampersand included in the text of the control
    ''' is treated as an access key prefix.
    ''' </summary>
    ''' <value>True if the control shoud process ampersand in the text as an access key prefix
    ''' character; False if the control should display the ampersand character itself.</value>
    ''' <returns>True if the control shoud process ampersand in the text as an access key prefix
    ''' character; False if the control should display the ampersand character itself.</returns>
    <Description("Gets or sets a value indicating whether an ampersand (&amp;) included in the text of the control.")> _
    <Category("Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <DefaultValue(DefaultUseMnemonic)> _
    <Browsable(True)> _
    Public Property UseMnemonic() As Boolean

        Get
            Return _useMnemonic
        End Get

        Set(ByVal Value As Boolean)
            If _useMnemonic = Value Then Exit Property
            _useMnemonic = Value

            ' Prefix handling changes the measured width, since the ampersand is either shown
            ' or consumed.
            AutoSizeButtonText()
            SetVisualState()
            Invalidate()
            Update()

        End Set

    End Property 'UseMnemonic

    ''' <summary>
    ''' Gets or sets a value indicating whether the button ignores the Enter and Space keys.
    ''' </summary>
    ''' <value>True if the button does not react to Enter and Space keys; otherwise, false. The default is false.</value>
    ''' <returns>True if the button does not react to Enter and Space keys; otherwise, false.</returns>
    <Browsable(True)> _
    <DefaultValue(False)> _
    <Description("Indicates whether the button reacts to Enter and Space keys.")> _
    <Category("Behavior")> _
    Public Property PreventEnterSpaceKeys() As Boolean

        Get
            Return _preventEnterSpaceKeys
        End Get

        Set(ByVal value As Boolean)
            _preventEnterSpaceKeys = value
        End Set

    End Property 'PreventEnterSpaceKeys

    ''' <summary>
    ''' Determines whether the backgrount is drawn using visual styles, if visual styles are supported.
    ''' </summary>
    ''' <value>True if visual styles are enabled for <see cref="NetSplitButton"/> control; False, else.</value>
    ''' <returns>Tru if visual styles are enabled for <see cref="NetSplitButton"/> control; False, else.</returns>
    <Browsable(True)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
     <DefaultValue(DefaultUseVisualStyleBackColor)> _
     <Description("Determines whether the backgrount is drawn using visual styles, if visual styles are supported.")> _
     <Category("Appearance")> _
     Public Property UseVisualStyleBackColor() As Boolean

        Get
            Return _useVisualStyleBackColor
        End Get

        Set(ByVal Value As Boolean)
            If _useVisualStyleBackColor = Value Then Exit Property

            _useVisualStyleBackColor = Value
            Invalidate()
            Update()

        End Set

    End Property 'UseVisualStyleBackColor

#End Region 'Property handlers

#End Region 'Properties

#Region "Enumerations"

    ''' <summary>
    ''' The split button state.
    ''' </summary>
    Friend Enum SplitButtonState

        ''' <summary>
        ''' Neither the main part nor the split part is hot or pressed.
        ''' </summary>
        Normal = 0

        ''' <summary>
        ''' The cursor is over the main part of the button.
        ''' </summary>
        Hot = 1

        ''' <summary>
        ''' The main part is pressed by the left mouse button or the Space key.
        ''' </summary>
        Pressed = 2

        ''' <summary>
        ''' The cursor is over the split part of the button.
        ''' </summary>
        DropDown = 3

        ''' <summary>
        ''' The split part is pressed by the left mouse button, or the drop down menu is shown.
        ''' </summary>
        HotDropDown = 4

        ''' <summary>
        ''' The control is disabled.
        ''' </summary>
        Disabled = 5

    End Enum 'SplitButtonState

#End Region 'Enumerations

End Class 'NetSplitButton

#End Region 'NetSplitButton
