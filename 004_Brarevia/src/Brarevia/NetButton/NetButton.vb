' Draws a rounded, glossy push button that works as an IButtonControl on a Windows Forms form.
' Mouse, keyboard (Space or Enter) and access-key input update the shared _buttonState and
' glowAlpha fields. The FadeIn and FadeOut timers step glowAlpha toward full or zero. Each change
' ends in Invalidate, and OnPaint reads those fields to layer a bottom fill, a top gradient, the
' image, the text, the glow and two borders. GetPath supplies the rounded outline both for
' painting and for the Region that OnResize cuts the control to, and every click taken through the
' OnClick override hands DialogResult to the owning form before the handlers run.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace Brarevia.NetButton
<DefaultProperty("TextButton"),DefaultEvent("Click"),ToolboxBitmap(GetType(NetButton), "NetButton.bmp")> _
Partial Public Class NetButton : Inherits Control : Implements IButtonControl

#Region " Constructors "

    ''' <summary>
    ''' Designer constructor: the control registers itself in the given container so the container
    ''' disposes it with the rest of its components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
    ' MyClass.New runs this class's own parameterless constructor, so styles and components exist
    ' before the control is added to the container.
    MyClass.New()

    'Required for Windows.Forms Class Composition Designer support
    If Not (container Is Nothing) Then
        container.Add(Me)
    End If

End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
    MyBase.New()

    ' UserPaint with AllPaintingInWmPaint puts all drawing in OnPaint. ResizeRedraw repaints the
    ' whole face on every size change, and OptimizedDoubleBuffer keeps the layered drawing from
    ' flickering.
    Call SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Call SetStyle(ControlStyles.ResizeRedraw, True)
    Call SetStyle(ControlStyles.Selectable, True)
    Call SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    ' Needed so the shadowed BackColor property can hand Color.Transparent to the base control.
    Call SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    Call SetStyle(ControlStyles.UserPaint, True)
    Call SetStyle(ControlStyles.Opaque, False)

    'This call is required by the Windows.Forms Form Designer.
    InitializeComponent()

End Sub

#End Region

#Region " ## Members ## "

    'Events
    Public Event TextButtonChanged()                        '... Event that occurs when Button text changed.

    'Property Values
    Private _borderStyle As BorderStyle = BorderStyle.None '... Holds border style of button.
    ''' <summary>
    ''' These colour defaults match both the shared Default* properties and the DefaultValue
    ''' attributes on the colour properties; change them together.
    ''' </summary>
    Private _colorBottom As Color = Color.FromKnownColor(KnownColor.ControlDark) '... Holds bottom color of button.
    Private _colorDisabled As Color = Color.FromKnownColor(KnownColor.DimGray) '... Holds disabled colour of button.
    Private _colorLight As Color = Color.FromKnownColor(KnownColor.HighlightText) '... Holds light colour of button.
    Private _colorText As Color = Color.FromKnownColor(KnownColor.ControlText) '... Holds text color of button.
    Private _colorTop As Color = Color.FromKnownColor(KnownColor.ControlLightLight) '... Holds top colour of button.
    ''' <summary>
    ''' CornerRadius feeds every GetPath call: all four corners of the fill, the borders, the clip
    ''' and the Region, but only the two top corners of the upper gradient.
    ''' </summary>
    Private _cornerRadius As Int32 = 8                     '... Holds corner radius of button.
    Private _dialogResult As DialogResult = DialogResult   '... Holds dialog result value.
    Private _image As Image                                '... Holds image displayed on button.
    Private _imageAlign As ContentAlignment = ContentAlignment.MiddleLeft '... Holds alignment of image displayed on button.
    ''' <summary>
    ''' In this file only OnKeyUp sets this, so OnMouseUp calls OnClick itself only for releases
    ''' simulated from Space or Enter.
    ''' </summary>
    Private clickArmed As Boolean = False                  '... Determines if the next mouse up raises a click.
    Private isUpdating As Boolean = False
    Private spareTextOne As String = ""
    Private spareTextTwo As String = ""
    Private spareTextThree As String = ""
    ''' <summary>
    ''' Ranges from 0 to 255 and is used as the alpha of the glow centre; the fade timers move it in
    ''' steps of 30.
    ''' </summary>
    Private glowAlpha As Integer = 0                       '... Holds current opacity value of LightEffect.
    Private _lightEffect As Boolean = True                 '... Determines if light effect is enabled.
    ''' <summary>
    ''' Set by the mouse and keyboard handlers; OnPaint uses Pressed to choose stronger bottom and
    ''' weaker top opacities.
    ''' </summary>
    Private _buttonState As ButtonState = ButtonState.None '... Holds current button state.
    Private _textButton As String = "TextButton"           '... Holds text that is displayed on button.
    Private _textButtonAlign As ContentAlignment = ContentAlignment.MiddleCenter '... Holds alignment of text that is displayed on button.
    Private _useMnemonic As Boolean = True                 '... Holds value that determines if access key.

#End Region

#Region " ## Methods ## "

    ''' <summary>
    ''' A control without a parent counts as selectable whenever it is enabled and visible; with a
    ''' parent, the answer comes from CanFocus.
    ''' </summary>
    Private Function IsSelectable() As Boolean
        If (Not Enabled OrElse Not Visible) Then Return False
        If (Not (Me.Parent Is Nothing)) Then Return Me.CanFocus Else Return True
    End Function 'IsSelectable

    ''' <summary>
    ''' An access key fires only when UseMnemonic is on, the control can be selected, the character
    ''' matches the &amp;-prefixed letter in TextButton, and Focus succeeds; otherwise the base
    ''' handling decides.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If (Me.UseMnemonic AndAlso Me.IsSelectable() AndAlso IsMnemonic(charCode, Me.TextButton)) Then
            If (Focus()) Then
                ' MyBase.OnClick raises Click directly, so this path does not go through this
                ' class's OnClick and does not set the form's DialogResult.
                MyBase.OnClick(EventArgs.Empty)
                Return True
            Else
                Return False
            End If
        End If
        Return MyBase.ProcessMnemonic(charCode)
    End Function 'ProcessMnemonic

    ''' <summary>
    ''' Space or Enter held together with Alt, Ctrl or Shift does not press the button.
    ''' </summary>
    Private Function NoModifierKeys(ByVal kea As KeyEventArgs) As Boolean
        Return Not kea.Alt AndAlso Not kea.Control AndAlso Not kea.Shift
    End Function 'NoModifierKeys

    ''' <summary>
    ''' Cursor.Position is in screen coordinates and is converted to client coordinates before the
    ''' hit test.
    ''' </summary>
    Private Function GetMouseOver() As Boolean
        Dim rect As Rectangle = Me.ClientRectangle
        Return rect.Contains(Me.PointToClient(Cursor.Position))
    End Function 'GetMouseOver

    ''' <summary>
    ''' Builds a closed-looking rounded outline clockwise from the top-left corner. Radius shapes
    ''' the top-left corner, then upRight, downRight and downLeft shape the other corners in turn,
    ''' and a value of 0 gives a square corner.
    ''' </summary>
    Private Function GetPath(ByVal rect As RectangleF, ByVal Radius As Single, ByVal upRight As Single, ByVal downRight As Single, ByVal downLeft As Single) As GraphicsPath
        'Provide rounded edges to rectangle.
        Dim x As Single = rect.X
        Dim y As Single = rect.Y
        Dim Width As Single = rect.Width
        Dim Height As Single = rect.Height

        Dim path As GraphicsPath = New GraphicsPath()

        ' Each corner is a Bezier whose two control points sit on the corner itself, which pulls
        ' the curve into a quarter-round. For example, Radius 8 at (0,0) runs from (0,8) to (8,0).
        path.AddBezier(x, y + Radius, x, y, x + Radius, y, x + Radius, y)

        ' Top edge between the corner curves; for a 100 wide rectangle with radius 8 it runs from
        ' x=8 to x=92.
        path.AddLine(x + Radius, y, x + Width - upRight, y)
        path.AddBezier(x + Width - upRight, y, x + Width, y, x + Width, y + upRight, x + Width, y + upRight)

        path.AddLine(x + Width, y + upRight, x + Width, y + Height - downRight)
        path.AddBezier(x + Width, y + Height - downRight, x + Width, y + Height, x + Width - downRight, y + Height, x + Width - downRight, y + Height)

        path.AddLine(x + Width - downRight, y + Height, x + downLeft, y + Height)
        path.AddBezier(x + downLeft, y + Height, x, y + Height, x, y + Height - downLeft, x, y + Height - downLeft)

        ' The left edge returns to the start of the first curve, which completes the outline.
        path.AddLine(x, y + Height - downLeft, x, y + Radius)

        Return path
    End Function 'GetPath

    ''' <summary>
    ''' Converts a ContentAlignment into the two independent StringFormat axes, starting from
    ''' GenericTypographic so no extra padding is added around the text.
    ''' </summary>
    Private Function GetTextAlignStringFormat(ByVal content As ContentAlignment) As StringFormat
        'Provide text format for text displaying.
        Dim format As New StringFormat(StringFormat.GenericTypographic)

        ' Right-to-left controls draw the text in reading order from the right.
        If (Me.RightToLeft = Windows.Forms.RightToLeft.Yes) Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft

        ' The row of the alignment picks the vertical axis: Top is Near, Middle is Center, Bottom
        ' is Far.
        Select Case content
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                format.LineAlignment = StringAlignment.Near
                Exit Select
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                format.LineAlignment = StringAlignment.Center
                Exit Select
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                format.LineAlignment = StringAlignment.Far
                Exit Select
        End Select

        ' The column picks the horizontal axis, so BottomRight ends up Far on both axes and
        ' MiddleCenter Center on both.
        Select Case content
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                format.Alignment = StringAlignment.Near
                Exit Select
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                format.Alignment = StringAlignment.Center
                Exit Select
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                format.Alignment = StringAlignment.Far
                Exit Select
        End Select

        ' With mnemonics on, an & in TextButton is hidden and the next letter is underlined,
        ' matching what ProcessMnemonic responds to.
        If Me.UseMnemonic Then format.HotkeyPrefix = HotkeyPrefix.Show

        ' Text too long for the layout rectangle is cut with an ellipsis instead of spilling out.
        format.Trimming = StringTrimming.EllipsisCharacter

        Return format
    End Function 'GetTextAlignStringFormat

    ''' <summary>
    ''' FadeIn tick: from 0, glowAlpha goes 30, 60 … 240, and the ninth tick would reach 270, so it
    ''' clamps to 255 and stops the timer.
    ''' </summary>
    Private Sub LightEffectIn(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FadeIn.Tick
        ' Ticks can still arrive while the control is being torn down, and Invalidate is skipped
        ' then.
        If Not (Me.IsDisposed OrElse Me.Disposing) Then
            If ((Me.glowAlpha + 30) >= 255) Then
                Me.glowAlpha = 255
                FadeIn.Stop()
            Else
                Me.glowAlpha += 30
            End If
            Invalidate()
        End If
    End Sub 'LightEffectIn

    ''' <summary>
    ''' FadeOut tick: from 255 it goes 225 … 15, and the ninth tick would reach -15, so it clamps to
    ''' 0 and stops the timer.
    ''' </summary>
    Private Sub LightEffectOut(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FadeOut.Tick
        If Not (Me.IsDisposed OrElse Me.Disposing) Then
            If ((Me.glowAlpha - 30) <= 0) Then
                Me.glowAlpha = 0
                FadeOut.Stop()
            Else
                Me.glowAlpha -= 30
            End If
            Invalidate()
        End If
    End Sub 'LightEffectOut

    ''' <summary>
    ''' Stops both timers so no Tick reaches a disposed control, then disposes the image clone that
    ''' the Image setter made and the control owns.
    ''' </summary>
    Private Sub NetButton_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'Release resources.
        FadeIn.Enabled = False
        FadeOut.Enabled = False
        If (Not (_image Is Nothing)) Then
            Me._image.Dispose()
            _image = Nothing
        End If
    End Sub 'NetButton_Disposed

    ''' <summary>
    ''' The form calls this when default-button status changes; the value is not stored and only a
    ''' synchronous repaint follows.
    ''' </summary>
    Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
        Me.Refresh()
    End Sub 'NotifyDefault

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' The form's DialogResult is set before the Click handlers, as a Button does. The base call
        ' runs the Click handlers first. CheckLicense runs after them on every click
        ' path that goes through this override, including PerformClick and the keyboard.
        Dim form As Form = FindForm()
        If form IsNot Nothing Then form.DialogResult = _dialogResult
        Call MyBase.OnClick(e)
        License.CheckLicense()
    End Sub 'OnClick

    ''' <summary>
    ''' The text brush switches between ColorText and ColorDisabled on Enabled, so the face must be
    ''' redrawn.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.Invalidate()
    End Sub 'OnEnabledChanged

    ''' <summary>
    ''' The inner border colour depends on Focused, so gaining or losing focus repaints.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        Me.Invalidate()
    End Sub 'OnEnter

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        Me.Invalidate()
    End Sub 'OnFontChanged

    ''' <summary>
    ''' Space or Enter without modifiers is passed to OnMouseDown as a left-button press, so the key
    ''' shows the same pressed look as the mouse.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        If NoModifierKeys(e) Then
            If (e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter) Then
                Dim ToCall As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

                OnMouseDown(ToCall)
            End If
        End If
    End Sub 'OnKeyDown

    ''' <summary>
    ''' The key release arms a click first, so the simulated mouse-up that follows raises OnClick
    ''' and then disarms.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        If NoModifierKeys(e) Then
            If (e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter) Then
                clickArmed = True
                Dim ToCall As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

                OnMouseUp(ToCall)
            End If
        End If
    End Sub 'OnKeyUp

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        MyBase.OnLeave(e)
        Me.Invalidate()
    End Sub 'OnLeave

    ''' <summary>
    ''' Only the left button presses. Any fade is frozen and the glow jumps to full so the press
    ''' shows at once.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If (e.Button = MouseButtons.Left) Then

            _buttonState = ButtonState.Pressed 'Holds out button state.
            If (_lightEffect = True) Then
                FadeIn.Stop()
                FadeOut.Stop()
            End If
            ' This is set even when LightEffect is off, because OnPaint still draws the glow while
            ' the state is Pressed.
            glowAlpha = 255
            Me.Invalidate()
        End If
    End Sub 'OnMouseDown

    ''' <summary>
    ''' Entering starts the glow fade-in from zero through LightEffectIsIn.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        _buttonState = ButtonState.Hover 'Holds out button state.
        Call LightEffectIsIn()
    End Sub 'OnMouseEnter

    ''' <summary>
    ''' Leaving clears the state and fades the glow out from full through LightEffectIsOut.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        _buttonState = ButtonState.None 'Holds out button state.
        Call LightEffectIsOut()
    End Sub 'OnMouseLeave

    ''' <summary>
    ''' A left release returns to Hover, on the view that the cursor or key is still on the button,
    ''' and freezes the glow at its current value.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If (e.Button = MouseButtons.Left) Then

            _buttonState = ButtonState.Hover 'Holds out button state.
            If (_lightEffect = True) Then
                FadeIn.Stop()
                FadeOut.Stop()

            End If
            Me.Invalidate()
            ' Click is raised here only after a keyboard release; the flag is cleared after
            ' OnClick returns.
            If (clickArmed = True) Then
                OnClick(EventArgs.Empty)
                clickArmed = False
            End If
        End If
    End Sub 'OnMouseUp

    ''' <summary>
    ''' Draws in layers, each over the last: translucent bottom fill, top-half gradient, image,
    ''' text, glow, outer border, then inner border.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim graph As Graphics = e.Graphics
        Dim rect As Rectangle = Me.ClientRectangle
        'Provide smoothing for drawing.
        graph.SmoothingMode = SmoothingMode.AntiAlias
        graph.InterpolationMode = InterpolationMode.HighQualityBicubic

        Dim UpperOpacity, BottomOpacity As Int32
        ' A bottom alpha of 127 is about half of 255, and 204, used while pressed, is 80 percent,
        ' so pressing darkens the face.
        BottomOpacity = 127

        If (_buttonState = ButtonState.Pressed) Then BottomOpacity = 204
        ' Shrinks by one pixel so the path's right and bottom edges fall inside the client area.
        rect.Width -= 1 : rect.Height -= 1

        'Paint and draw bottom of button.
        Using path As GraphicsPath = GetPath(rect, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius), fill As SolidBrush = New SolidBrush(Color.Transparent)
            graph.FillPath(fill, path)
            PaintAppearance(graph)
            graph.ResetClip()
            Using BorderFill As SolidBrush = New SolidBrush(Color.FromArgb(BottomOpacity, Me.ColorBottom))
                graph.FillPath(BorderFill, path)
            End Using
        End Using 'Clean-up resources.

        'Do painting, if state is pressed at another time paint button.
        If (_buttonState = ButtonState.Pressed) Then
            UpperOpacity = 60
        Else
            UpperOpacity = 150
        End If
        ' The gloss covers only the upper half; for a 30-high control that is 15 pixels, rounded
        ' only at the top corners.
        rect = New Rectangle(0, 0, Me.Width, Me.Height \ 2)

        'Paint and draw top of button.
        Using path As GraphicsPath = GetPath(rect, CornerRadius, CornerRadius, 0, 0), GradientBrush As LinearGradientBrush = New LinearGradientBrush(path.GetBounds(), Color.FromArgb(UpperOpacity, ColorTop), Color.FromArgb(UpperOpacity \ 3, ColorTop), LinearGradientMode.Vertical)
            graph.FillPath(GradientBrush, path)
        End Using 'Clean-up resources.

        'Draw background image.
        If Me._image IsNot Nothing Then
            ' The image is drawn at its own size with an 8-pixel margin; TopLeft and any value not
            ' listed keep the (8,8) start.
            Dim TheSize As Size = _image.Size
            'Set X and Y coords of bounds rectangle
            rect = New Rectangle(8, 8, TheSize.Width, TheSize.Height)

            'Calculate the X and Y coords for all image allignments.
            Select Case Me.ImageAlign
                Case ContentAlignment.TopCenter
                    ' Centring example: a 16-wide image on a 100-wide button starts at 50 - 8 =
                    ' 42.
                    rect = New Rectangle(Me.Width \ 2 - TheSize.Width \ 2, 8, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.TopRight
                    rect = New Rectangle(Me.Width - 8 - TheSize.Width, 8, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.MiddleLeft
                    rect = New Rectangle(8, Me.Height \ 2 - TheSize.Height \ 2, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.MiddleCenter
                    rect = New Rectangle(Me.Width \ 2 - TheSize.Width \ 2, Me.Height \ 2 - TheSize.Height \ 2, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.MiddleRight
                    rect = New Rectangle(Me.Width - 8 - TheSize.Width, Me.Height \ 2 - TheSize.Height \ 2, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.BottomLeft
                    rect = New Rectangle(8, Me.Height - 8 - TheSize.Height, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.BottomCenter
                    rect = New Rectangle(Me.Width \ 2 - TheSize.Width \ 2, Me.Height - 8 - TheSize.Height, TheSize.Width, TheSize.Height)
                    Exit Select
                Case ContentAlignment.BottomRight
                    rect = New Rectangle(Me.Width - 8 - TheSize.Width, Me.Height - 8 - TheSize.Height, TheSize.Width, TheSize.Height)
                    Exit Select
            End Select

            graph.DrawImage(_image, rect)
        End If


        'Draw text that is displaying on top of button.
        Using format As StringFormat = Me.GetTextAlignStringFormat(Me.TextButtonAlign)
            ' The text box leaves about 8 pixels on each side; a 100 by 30 button gives an 83 by
            ' 13 layout area.
            rect = New Rectangle(8, 8, Me.Width - 17, Me.Height - 17)
            'Monitor Enabled to draw control.
            If Me.Enabled Then
                Using textBrush As SolidBrush = New SolidBrush(ColorText)
                    Call graph.DrawString(TextButton, Font, textBrush, rect, format)
                End Using
            Else
                Using textBrush As SolidBrush = New SolidBrush(ColorDisabled)
                    Call graph.DrawString(TextButton, Font, textBrush, rect, format)
                End Using
            End If
        End Using 'Clean-up resources.

        'Paint mask light effect if mouse hovering.
        If State = ButtonState.Pressed OrElse Me.LightEffect Then
            PaintAppearance(graph)
            Using path As GraphicsPath = New GraphicsPath()
                ' The ellipse is wider than the control and starts near mid-height, so its centre
                ' sits low. For 100 by 30 it spans x -5 to 106 and y 5 to 46, with the centre at
                ' about (50, 25).
                path.AddEllipse(-5, (Me.Height \ 2) - 10, Me.Width + 11, Me.Height + 11)

                Using RoundBrush As PathGradientBrush = New PathGradientBrush(path)
                    RoundBrush.CenterColor = Color.FromArgb(glowAlpha, ColorLight)
                    ' The centre takes glowAlpha and the rim is fully transparent, so the light
                    ' fades toward the edges.
                    RoundBrush.SurroundColors = New Color() {Color.FromArgb(0, ColorLight)}
                    graph.FillPath(RoundBrush, path)
                End Using
            End Using
            graph.ResetClip()
        End If

        'Draw the button border.
        rect = Me.ClientRectangle
        rect.Width -= 1 : rect.Height -= 1
        Dim col As Color


        col = ColorBottom


        Using path As GraphicsPath = Me.GetPath(rect, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius), borderPen As Pen = New Pen(col)
            graph.DrawPath(borderPen, path)
        End Using 'Clean-up resources.

        ' Inner border, one pixel inside the outer one, drawn in ColorBottom when focused and
        ' ColorTop otherwise; this is the only focus cue.
        rect = Me.ClientRectangle
        rect.X += 1 : rect.Y += 1 : rect.Width -= 3 : rect.Height -= 3
        If Me.Focused Then
            col = ColorBottom
        Else
            col = ColorTop
        End If


        'Draw control border.
        Using path As GraphicsPath = Me.GetPath(rect, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius), borderPen As Pen = New Pen(col)
            graph.DrawPath(borderPen, path)
        End Using 'Clean-up resources.
        ' The base call comes last, so Paint event handlers draw over the finished button.
        MyBase.OnPaint(e)

    End Sub 'OnPaint

    ''' <summary>
    ''' Cuts the control's window to the rounded outline, so the area outside the corners is neither
    ''' drawn nor hit-tested.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        Dim rect As Rectangle = Me.ClientRectangle
        ' The outline is grown by a pixel on every side so the Region does not shave off the
        ' borders drawn on the edge pixels.
        rect.X -= 1
        rect.Y -= 1
        rect.Width += 2
        rect.Height += 2

        'Provide shape to button.
        Using path As GraphicsPath = GetPath(rect, CornerRadius, CornerRadius, CornerRadius, CornerRadius)
            Region = New Region(path)
        End Using
    End Sub 'OnResize

    Protected Overrides Sub OnStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnStyleChanged(e)
        Invalidate()
    End Sub 'OnStyleChanged

    Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
        MyBase.OnSystemColorsChanged(e)
        Invalidate()
    End Sub 'OnSystemColorsChanged

    ''' <summary>
    ''' Calls the OnClick override directly, without checking Enabled or Visible.
    ''' </summary>
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        OnClick(EventArgs.Empty)
    End Sub 'PerformClick

    ''' <summary>
    ''' Sets the Graphics clip to the inner rounded outline; the caller must call ResetClip once the
    ''' clipped drawing is done.
    ''' </summary>
    Private Sub PaintAppearance(ByVal g As Graphics)

        Dim rect As Rectangle = Me.ClientRectangle
        rect.X += 1 : rect.Y += 1 : rect.Width -= 3 : rect.Height -= 3

        'Set clipping.
        Using path As GraphicsPath = GetPath(rect, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius, Me.CornerRadius)
            g.SetClip(path)
        End Using
    End Sub 'PaintAppearance

    ''' <summary>
    ''' Both timers are stopped first so a fade-in and a fade-out never run against each other.
    ''' </summary>
    Private Sub LightEffectIsIn()
        Me.FadeIn.Stop()
        Me.FadeOut.Stop()

        If (Me.Visible AndAlso Me.Enabled AndAlso _lightEffect) Then
            ' The glow is reset to 0 so every hover fades in from dark, even if a fade-out was
            ' only part way through.
            If glowAlpha <> 0 Then
                glowAlpha = 0
                Invalidate()
            End If
            FadeIn.Start()
        Else
            ' Hidden, disabled or effect-off buttons show no glow at all.
            glowAlpha = 0
            Invalidate()
        End If
    End Sub 'LightEffectIsIn

    ''' <summary>
    ''' Stops both timers for the same reason as LightEffectIsIn, before starting the fade-out.
    ''' </summary>
    Private Sub LightEffectIsOut()
        Me.FadeOut.Stop()
        Me.FadeIn.Stop()

        If (Me.Visible AndAlso Me.Enabled AndAlso Me._lightEffect) Then
            ' The fade-out always starts from full brightness, even when the fade-in had not
            ' reached it.
            If Me.glowAlpha <> 255 Then
                Me.glowAlpha = 255
                Me.Invalidate()
            End If
            FadeOut.Start()
        Else
            glowAlpha = 0
            Me.Invalidate()
        End If
    End Sub 'LightEffectIsOut

#End Region

    ''' <summary>
    ''' Read through State; OnPaint and the LightEffect setter compare against these values.
    ''' </summary>
    <System.ComponentModel.Description("A private enumeration that determines the mouse state in relation to the current instance of the control.")> _
    Public Enum ButtonState As Integer 'Holds the button states.
        <System.ComponentModel.Description("The button is not pressed and mouse is not over.")> _
        None = 0
        <System.ComponentModel.Description("The mouse is over the button.")> _
        Hover = 1
        <System.ComponentModel.Description("The left button of mouse is currently pressed in button.")> _
        Pressed = 2
    End Enum 'ButtonState

#Region " ## Properties ## "

    ''' <summary>
    ''' The colour setters all follow one pattern: store and repaint only when the value differs, so
    ''' setting the same colour costs nothing.
    ''' </summary>
    <Category("NetButton"), Description("Gets/Sets the bottom color of the button."), DefaultValue(GetType(Color), "ControlDark")> _
    Public Property ColorBottom() As Color
        Get
            Return Me._colorBottom
        End Get
        Set(ByVal Value As Color)
            If Me._colorBottom <> Value Then
                Me._colorBottom = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'ColorBottom

    <Category("NetButton"), Description("Gets/Sets the disabled color of text button."), DefaultValue(GetType(Color), "DimGray")> _
    Public Property ColorDisabled() As Color
        Get
            Return Me._colorDisabled
        End Get
        Set(ByVal Value As Color)
            If Me._colorDisabled <> Value Then
                Me._colorDisabled = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("Appearance"), Description("Gets/Sets the light effect colour used when the mouse is inside the button."), DefaultValue(GetType(Color), "HighlightText")> _
    Public Property ColorLight() As Color
        Get
            Return Me._colorLight
        End Get
        Set(ByVal Value As Color)
            If Me._colorLight <> Value Then
                Me._colorLight = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'ColorLight

    <Category("NetButton"), Description("Gets/Sets the color of button text."), DefaultValue(GetType(Color), "ControlText")> _
    Public Property ColorText() As Color
        Get
            Return Me._colorText
        End Get
        Set(ByVal Value As Color)
            If Me._colorText <> Value Then
                Me._colorText = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("NetButton"), Description("Gets/Sets the top colour of the button."), DefaultValue(GetType(Color), "ControlLightLight")> _
    Public Property ColorTop() As Color
        Get
            Return Me._colorTop
        End Get
        Set(ByVal Value As Color)
            If Me._colorTop <> Value Then
                Me._colorTop = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'ColorTop

    ''' <summary>
    ''' The value is not checked; OnPaint uses it on the next repaint and OnResize when it next
    ''' rebuilds the Region.
    ''' </summary>
    <Category("NetButton"), DefaultValue(8), Description("Gets/Sets rhe radius for the button corners.")> _
    Public Property CornerRadius() As Int32
        Get
            Return Me._cornerRadius
        End Get
        Set(ByVal Value As Int32)
            If Me._cornerRadius <> Value Then
                Me._cornerRadius = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'CornerRadius

#Region " ## Shared Properties ## "

    ''' <summary>
    ''' These shared getters return new Color values matching the field initializers and are not
    ''' tied to any instance.
    ''' </summary>
    <Description("Gets the default bottom color.")> _
    Public Shared ReadOnly Property DefaultColorBottom() As Color
        Get
            Return Color.FromKnownColor(KnownColor.ControlDark)
        End Get
    End Property

    <Description("Gets the default disabled color.")> _
    Public Shared ReadOnly Property DefaultColorDisabled() As Color
        Get
            Return Color.FromKnownColor(KnownColor.DimGray)
        End Get
    End Property

    <Description("Gets the default light color.")> _
    Public Shared ReadOnly Property DefaultColorLight() As Color
        Get
            Return Color.FromKnownColor(KnownColor.HighlightText)
        End Get
    End Property

    <Description("Gets the default text color.")> _
    Public Shared ReadOnly Property DefaultColorText() As Color
        Get
            Return Color.FromKnownColor(KnownColor.ControlText)
        End Get
    End Property

    <Description("Gets the default top color.")> _
    Public Shared ReadOnly Property DefaultColorTop() As Color
        Get
            Return Color.FromKnownColor(KnownColor.ControlLightLight)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' OnClick hands it to the form, so as AcceptButton it closes a modal dialog.
    ''' </summary>
    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            ' Stored as is, with no repaint, because it changes nothing on screen.
            Return _dialogResult
        End Get
        Set(ByVal value As DialogResult)
            _dialogResult = value
        End Set
    End Property 'DialogResult

    <Category("NetButton"), DefaultValue(CType(Nothing, String)), Description("Gets/Sets the image displayed on the button.")> _
    Public Overloads Property Image() As Image
        Get
            ' Returns the clone the control owns, not the object that was assigned.
            Return _image
        End Get
        Set(ByVal Value As Image)
            ' The previous image is disposed and a clone of the new one is kept, so the caller
            ' keeps ownership of the image it passed in. Setting Nothing clears the image, and
            ' assigning the current image back keeps it.
            If Value Is _image Then Exit Property
            If (Not (_image Is Nothing)) Then
                Me._image.Dispose() 'Clean-up current resource
                Me._image = Nothing 'Set to nothing the current resource
            End If
            If Value IsNot Nothing Then
                _image = CType(Value.Clone, Image)
            End If
            Me.Invalidate()
        End Set
    End Property 'Image

    ''' <summary>
    ''' Read only by OnPaint; the position is computed from the control and image sizes on each
    ''' paint.
    ''' </summary>
    <Category("NetButton"), DefaultValue(GetType(ContentAlignment), "MiddleLeft"), Description("Gets/Sets the alignment of the image displayed in the button.")> _
    Public Property ImageAlign() As ContentAlignment
        Get
            Return _imageAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            If Me._imageAlign <> Value Then
                Me._imageAlign = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'ImageAlign

    ''' <summary>
    ''' Turning the effect on while the cursor is over a visible, enabled button marks Hover and
    ''' starts a fade-in at once. Turning it off keeps glowAlpha, but OnPaint then draws the glow
    ''' only while pressed.
    ''' </summary>
    <DefaultValue(True), Category("NetButton"), Description("Gets/Sets if light effect is enabled.")> _
    Public Property LightEffect() As Boolean
        Get
            Return Me._lightEffect
        End Get
        Set(ByVal value As Boolean)
            If Me._lightEffect = value Then Exit Property
            _lightEffect = value

            If _lightEffect Then
                If Me.Visible AndAlso Me.Enabled Then
                    If GetMouseOver() Then _buttonState = ButtonState.Hover
                    If _buttonState = ButtonState.Hover Then LightEffectIsIn()
                End If
            End If
            Me.Invalidate()

        End Set
    End Property 'LightEffect

    ''' <summary>
    ''' Hidden from the designer and not serialized because it only reflects live mouse and keyboard
    ''' input.
    ''' </summary>
    <Description("Gets the current state of button."), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property State() As ButtonState
        Get
            Return _buttonState
        End Get
    End Property 'State

    ''' <summary>
    ''' Repaints before raising TextButtonChanged, so handlers see the new text already queued for
    ''' drawing.
    ''' </summary>
    <DefaultValue("TextButton"), Category("NetButton"), Description("Gets/Sets the text that is displayed on the button.")> _
    Public Property TextButton() As String
        Get
            Return _textButton
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between them neither
            ' repaints nor raises the event.
            If _textButton = Value Then Exit Property
            Me._textButton = Value
            Me.Invalidate()
            RaiseEvent TextButtonChanged()
        End Set
    End Property 'TextButton

    <Category("NetButton"), Description("Gets/Sets the alignment of the text that is displayed on the button."), DefaultValue(GetType(ContentAlignment), "MiddleCenter")> _
    Public Property TextButtonAlign() As ContentAlignment
        Get
            Return _textButtonAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            If Me._textButtonAlign <> Value Then
                Me._textButtonAlign = Value
                Me.Invalidate()
            End If
        End Set
    End Property 'TextButtonAlign

    ''' <summary>
    ''' Changes both how &amp; is drawn in GetTextAlignStringFormat and whether ProcessMnemonic
    ''' responds to the access key.
    ''' </summary>
    <Category("NetButton"), Description("Gets/Sets a value indicating whether the control interprets an ampersand character (&) in the control's TextButton property to be an access key prefix character."), DefaultValue(True)> _
    Public Property UseMnemonic() As Boolean
        Get
            Return Me._useMnemonic
        End Get
        Set(ByVal Value As Boolean)
            If Me._useMnemonic = Value Then Exit Property
            _useMnemonic = Value
            Me.Invalidate()
        End Set
    End Property 'UseMnemonic

#End Region

#Region " ## Hided Properties ## "

    ''' <summary>
    ''' Always reads Transparent, and any assigned colour is replaced by Transparent, so the parent
    ''' shows through outside the painted layers.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackColor() As Color
        Get
            Return Color.Transparent
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = Color.Transparent
        End Set
    End Property

    ''' <summary>
    ''' Always empty, because all drawing comes from OnPaint.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackgroundImage() As Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As Image)
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackgroundImageLayout() As ImageLayout
        Get
            Return ImageLayout.None
        End Get
        Set(ByVal value As ImageLayout)
            MyBase.BackgroundImageLayout = ImageLayout.None
        End Set
    End Property

    ''' <summary>
    ''' Reads back ColorText; the value passed to the setter is not kept, and the base ForeColor
    ''' receives ColorText instead.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property ForeColor() As Color
        Get
            Return _colorText
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = _colorText
        End Set
    End Property

#End Region

End Class 'NetButton
End Namespace
