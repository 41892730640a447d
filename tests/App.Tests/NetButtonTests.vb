''' <summary>
''' 004: the glass NetButton, App's own NetSplitButton and the Dialogs.AboutForm nag. Mouse and keys
''' reach the controls as the messages the message loop would hand them.
''' </summary>
Public Class NetButtonTests

    ''' <summary>
    ''' Standard Win32 message and virtual-key codes, handed straight to WndProc by Send.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100, WM_KEYUP As Integer = &H101, WM_LBUTTONDOWN As Integer = &H201,
        WM_LBUTTONUP As Integer = &H202, WM_LBUTTONDBLCLK As Integer = &H203, WM_RBUTTONDOWN As Integer = &H204, VK_SPACE As Integer = &H20
    ''' <summary>
    ''' The nag's window caption; tests look for it in ModalCloser.Answered and make sure no open
    ''' form still carries it.
    ''' </summary>
    Private Const NagCaption As String = "Brarevia.Net3Button"

    ''' <summary>The AboutForm nags answered by PressOk.</summary>
    Private Shared ReadOnly Nags As New HashSet(Of Form)

    ''' <summary>Answers the AboutForm nag with its own OK button, any other modal form with OK.</summary>
    Private Shared ReadOnly PressOk As Action(Of Form) =
        Sub(f)
            ' Forms without an OkButton child get DialogResult OK, which ends a modal form. Only
            ' forms that have one are recorded in Nags and closed through their own button.
            If Not f.Controls.ContainsKey("OkButton") Then f.DialogResult = DialogResult.OK : Return
            Nags.Add(f)
            DirectCast(f.Controls("OkButton"), Button).PerformClick()
        End Sub

    Public Sub New()
        ' xUnit builds a new instance for every test, so the cursor is parked far off before each
        ' one; hover effects then start only when a test moves it or calls OnMouseEnter itself.
        Cursor.Position = New Point(1000, 900) ' away from every test form unless a test moves it
    End Sub

    Private Shared Function Host(ByVal control As Control) As Form
        ' A manual start at the origin with a fixed 300x150 client area gives known screen
        ' coordinates. The control is placed at (10,10), and 50 ms of pumping lets the window be
        ' created and painted.
        Dim form As New Form With {.StartPosition = FormStartPosition.Manual, .Location = Point.Empty, .ClientSize = New Size(300, 150)}
        control.Location = New Point(10, 10)
        form.Controls.Add(control)
        form.Show()
        Pump(50)
        Return form
    End Function

    Private Shared Sub Pump(ByVal milliseconds As Integer)
        Dim watch = Stopwatch.StartNew()
        ' Runs at least one pass even for 0, then pumps messages every 10 ms until the time is up.
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < milliseconds
    End Sub

    Private Shared Function Call_(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        ' Looks the method up on the runtime type, public or not, by the argument types. When
        ' nothing matches it falls back to a non-public Control method found by name alone. Every
        ' argument must be non-Nothing, since each one's GetType is called.
        Dim method = target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, args.Select(Function(a) a.GetType()).ToArray(), Nothing)
        Return If(method, GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)).Invoke(target, args)
    End Function

    ''' <summary>Hands the control a window message, answering any modal form (the nag) on the way.</summary>
    Private Shared Sub Send(ByVal control As Control, ByVal msg As Integer, Optional ByVal wParam As Integer = 0, Optional ByVal at As Point = Nothing)
        ' lParam packs the point with Y in the high 16 bits and X in the low, so (12, 8) gives
        ' &H8000C. When no point is given, (0,0) is used.
        Dim m = Message.Create(control.Handle, msg, New IntPtr(wParam), New IntPtr((at.Y << 16) Or at.X))
        ' WndProc is protected, so it is reached through Call_, and any modal form the message
        ' opens is answered by PressOk.
        ModalCloser.Run(Sub() Call_(control, "WndProc", m), PressOk)
    End Sub

    Private Shared Sub Click(ByVal control As Control, Optional ByVal at As Point = Nothing)
        ' wParam 1 on the down message marks the left button as held; the up message carries 0.
        Send(control, WM_LBUTTONDOWN, 1, at)
        Send(control, WM_LBUTTONUP, 0, at)
    End Sub

    Private Shared Function Shot(ByVal control As Control) As Bitmap
        Dim bitmap As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(bitmap, New Rectangle(Point.Empty, control.Size))
        Return bitmap
    End Function

    ''' <summary>
    ''' Sums the HSL brightness of every pixel, so the total grows with the control's area, and a
    ''' rise of 10 reflects a change spread over many pixels.
    ''' </summary>
    Private Shared Function Brightness(ByVal bitmap As Bitmap) As Single
        Dim sum As Single = 0
        For x = 0 To bitmap.Width - 1
            For y = 0 To bitmap.Height - 1
                sum += bitmap.GetPixel(x, y).GetBrightness()
            Next
        Next
        Return sum
    End Function

    Private Shared Function Reddish(ByVal c As Color) As Boolean
        ' Counts a pixel as red only if it is not fully transparent and red beats green by more
        ' than 60, so faint or empty corner pixels do not qualify.
        Return c.A > 0 AndAlso c.R > c.G + 60
    End Function

    ''' <summary>
    ''' The menu is given one item so it has something to show; the caller's Using disposes the
    ''' menu.
    ''' </summary>
    Private Shared Function SplitWithMenu(ByVal menu As ContextMenuStrip) As Brarevia.NetButton.NetSplitButton
        menu.Items.Add("Item")
        Return New Brarevia.NetButton.NetSplitButton With {.Text = "Split", .ContextMenuStrip = menu}
    End Function

    ' ---- NetButton ----

    <Fact>
    Public Sub NetButtonMouseClickRaisesClickAndTheNagShowsOnceOkDismissingIt()
        Using button As New Brarevia.NetButton.NetButton(), form As Form = Host(button)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            Click(button)
            Click(button)
            ' Both clicks must raise Click while the nag appears only once and is closed
            ' afterwards.
            Assert.Equal(2, clicks)
            Assert.Equal(1, Nags.Count)
            Assert.Contains(NagCaption, ModalCloser.Answered)
            Assert.False(Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = NagCaption))
        End Using
    End Sub

    <Fact>
    Public Sub NetButtonSpaceAndMnemonicRaiseClick()
        Using button As New Brarevia.NetButton.NetButton With {.TextButton = "&Go"}, form As Form = Host(button)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            ' A Space key-down and key-up pair gives one Click. ProcessMnemonic with 'g' then has
            ' to match the & in "&Go", report it handled, and click again.
            Send(button, WM_KEYDOWN, VK_SPACE)
            Send(button, WM_KEYUP, VK_SPACE)
            Assert.Equal(1, clicks)
            ModalCloser.Run(Sub() Assert.True(CBool(Call_(button, "ProcessMnemonic", "g"c))), PressOk)
            Assert.Equal(2, clicks)
        End Using
    End Sub

    <Fact>
    Public Sub NetButtonGlowsWhileHoveredAndNotAfterAClickWithLightEffectOff()
        Using button As New Brarevia.NetButton.NetButton With {.TextButton = ""}, form As Form = Host(button)
            Dim plain As Single = Brightness(Shot(button))
            ' Enter and leave are called directly rather than by moving the cursor. 400 ms of
            ' pumping gives the glow time to settle, and after leaving, the total must return
            ' exactly to its starting value.
            Call_(button, "OnMouseEnter", EventArgs.Empty)
            Pump(400)
            Assert.True(Brightness(Shot(button)) > plain + 10)
            Call_(button, "OnMouseLeave", EventArgs.Empty)
            Pump(400)
            Assert.Equal(plain, Brightness(Shot(button)))
            ' With LightEffect off, a full click must leave the picture exactly as it was.
            button.LightEffect = False
            Click(button)
            Assert.Equal(plain, Brightness(Shot(button)))
        End Using
    End Sub

    <Fact>
    Public Sub NetButtonPaintsItsColoursCornerAndImage()
        Using image As New Bitmap(16, 16), button As New Brarevia.NetButton.NetButton With {.TextButton = "", .ColorBottom = Color.Red, .ImageAlign = ContentAlignment.MiddleCenter}, form As Form = Host(button)
            ' The image is filled with Lime and centred, and the test takes (50,16) as lying
            ' inside it, so that pixel must be pure Lime.
            Graphics.FromImage(image).Clear(Color.Lime)
            button.Image = image
            Dim rounded = Shot(button)
            Assert.Equal(Color.Lime.ToArgb(), rounded.GetPixel(50, 16).ToArgb())
            ' With the default corner radius, the top-left pixel falls outside the rounded shape
            ' and is not red; with radius 0 the button's red fill reaches that corner.
            Assert.False(Reddish(rounded.GetPixel(0, 0)))
            button.CornerRadius = 0
            Assert.True(Reddish(Shot(button).GetPixel(0, 0)))
        End Using
    End Sub

    <Fact>
    Public Sub AcceptButtonClosesAModalDialogWithItsDialogResult()
        For Each button As Control In {New Brarevia.NetButton.NetButton With {.DialogResult = DialogResult.Yes},
                                       New Brarevia.NetButton.NetSplitButton With {.DialogResult = DialogResult.Yes}}
            ' The button is the dialog's AcceptButton, so Enter through ProcessDialogKey clicks it
            ' and its DialogResult Yes closes the dialog with that result. The flag makes sure
            ' Enter is sent only once if the handler is called again for the dialog.
            Using dialog As New Form With {.StartPosition = FormStartPosition.Manual, .Location = Point.Empty, .AcceptButton = DirectCast(button, IButtonControl)}
                dialog.Controls.Add(button)
                Dim clicks As Integer = 0, result As DialogResult, entered As Boolean = False
                AddHandler button.Click, Sub() clicks += 1
                ModalCloser.Run(Sub() result = dialog.ShowDialog(),
                                Sub(f)
                                    If f IsNot dialog Then
                                        ' Any other modal form, such as the nag, is answered by
                                        ' PressOk.
                                        PressOk(f)
                                    ElseIf Not entered Then
                                        entered = True
                                        Call_(f, "ProcessDialogKey", Keys.Enter)
                                    End If
                                End Sub)
                Assert.Equal(DialogResult.Yes, result)
                Assert.Equal(1, clicks)
            End Using
        Next
    End Sub

    ' ---- NetSplitButton (App's copy) ----

    <Fact>
    Public Sub SplitPartOpensTheMenuBelowAndRaisesSplitClick()
        Using menu As New ContextMenuStrip(), split = SplitWithMenu(menu), form As Form = Host(split)
            Dim events As New List(Of String)
            AddHandler split.Click, Sub() events.Add("Click")
            AddHandler split.SplitClick, Sub() events.Add("SplitClick")
            AddHandler split.MenuShowing, Sub() events.Add("MenuShowing")
            ' Eight pixels in from the right edge lies in the split part, and the cursor is moved
            ' there too. The click must give MenuShowing then SplitClick with no Click, and the
            ' menu must open at the button's bottom-left in screen coordinates.
            Dim arrow As New Point(split.Width - 8, 8)
            Cursor.Position = split.PointToScreen(arrow)
            Click(split, arrow)
            Assert.Equal({"MenuShowing", "SplitClick"}, events)
            Assert.True(menu.Visible)
            Assert.Equal(split.PointToScreen(New Point(0, split.Height)), menu.Location)
        End Using
    End Sub

    <Fact>
    Public Sub AlwaysDropDownOrTheRightButtonOpensTheMenuFromTheMainPart()
        Using menu As New ContextMenuStrip(), split = SplitWithMenu(menu), form As Form = Host(split)
            Dim shows As Integer = 0
            AddHandler split.MenuShowing, Sub() shows += 1
            Cursor.Position = split.PointToScreen(New Point(10, 8))
            ' wParam 2 marks the right button, and at (10,8) it is over the main part, yet it
            ' still opens the menu.
            Send(split, WM_RBUTTONDOWN, 2, New Point(10, 8))
            Assert.True(menu.Visible)
            menu.Close()
            ' Once AlwaysDropDown is on, a left press on the main part opens the menu as well,
            ' giving two MenuShowing events in all.
            split.AlwaysDropDown = True
            Send(split, WM_LBUTTONDOWN, 1, New Point(10, 8))
            Assert.True(menu.Visible)
            Assert.Equal(2, shows)
        End Using
    End Sub

    <Fact>
    Public Sub SplitButtonKeysSpaceClicksCtrlSpaceTogglesTheMenuPreventEnterSpaceKeysSwallows()
        Using menu As New ContextMenuStrip(), split = SplitWithMenu(menu), form As Form = Host(split)
            Dim clicks As Integer = 0
            AddHandler split.Click, Sub() clicks += 1
            ' Focus plus a short pump so the key messages reach a focused control.
            split.Focus()
            Pump(50)
            Send(split, WM_KEYDOWN, VK_SPACE)
            Send(split, WM_KEYUP, VK_SPACE)
            Assert.Equal(1, clicks)
            ' Ctrl+Space on key-up opens the menu, and a second one closes it again.
            Call_(split, "OnKeyUp", New KeyEventArgs(Keys.Space Or Keys.Control))
            Assert.True(menu.Visible)
            Call_(split, "OnKeyUp", New KeyEventArgs(Keys.Space Or Keys.Control))
            Assert.False(menu.Visible)
            Dim space = Message.Create(split.Handle, WM_KEYDOWN, New IntPtr(VK_SPACE), IntPtr.Zero)
            ' PreProcessMessage returning True means the key is consumed before it reaches the
            ' control; Space passes through until PreventEnterSpaceKeys is set.
            Assert.False(split.PreProcessMessage(space))
            split.PreventEnterSpaceKeys = True
            Assert.True(split.PreProcessMessage(space))
        End Using
    End Sub

    <Fact>
    Public Sub SplitDoubleClickOnlyWithDoubleClickEnabled()
        Using split As New Brarevia.NetButton.NetSplitButton(), form As Form = Host(split)
            Dim doubles As Integer = 0
            AddHandler split.DoubleClick, Sub() doubles += 1
            AddHandler split.SplitDoubleClick, Sub() doubles += 10
            Dim arrow As New Point(split.Width - 8, 8)
            Cursor.Position = split.PointToScreen(arrow)
            ' Each pass clicks the split part, then sends a double-click and a release. Only the
            ' pass with DoubleClickEnabled may raise events, and the total of 11 reads as one
            ' DoubleClick (1) plus one SplitDoubleClick (10).
            For Each enabled In {False, True}
                split.DoubleClickEnabled = enabled
                Click(split, arrow)
                Send(split, WM_LBUTTONDBLCLK, 1, arrow)
                Send(split, WM_LBUTTONUP, 0, arrow)
            Next
            Assert.Equal(11, doubles)
        End Using
    End Sub

    <Fact>
    Public Sub SplitButtonPaintsFlatBorderImageAndGlyph()
        Using images As New ImageList(), split As New Brarevia.NetButton.NetSplitButton With {.ImageList = images, .ImageAlign = ContentAlignment.MiddleLeft}, form As Form = Host(split)
            Dim image As New Bitmap(16, 16)
            Graphics.FromImage(image).Clear(Color.Lime)
            images.Images.Add("lime", image)
            split.ImageKey = "lime"
            split.FlatStyle = FlatStyle.Flat
            split.FlatAppearance.BorderColor = Color.Red
            split.FlatAppearance.BorderSize = 2
            ' Flat style draws the border in BorderColor two pixels wide, so (1,1) is red. The
            ' Lime image sits near the left at (12,11), and the glyph in the split part is drawn
            ' in ForeColor 13 pixels from the right edge.
            Dim flat = Shot(split)
            Assert.Equal(Color.Red.ToArgb(), flat.GetPixel(1, 1).ToArgb())
            Assert.Equal(Color.Lime.ToArgb(), flat.GetPixel(12, 11).ToArgb())
            Assert.Equal(split.ForeColor.ToArgb(), flat.GetPixel(split.Width - 13, 10).ToArgb())
            split.FlatStyle = FlatStyle.Popup
            ' Popup keeps the flat border colour, while Standard draws its own border.
            Assert.Equal(Color.Red.ToArgb(), Shot(split).GetPixel(1, 1).ToArgb())
            split.FlatStyle = FlatStyle.Standard
            Assert.NotEqual(Color.Red.ToArgb(), Shot(split).GetPixel(1, 1).ToArgb())
            ' -2 is outside the accepted range, so the setter throws.
            Assert.Throws(Of ArgumentException)(Sub() split.ImageIndex = -2)
        End Using
    End Sub

    <Fact>
    Public Sub SplitButtonAutoSizeFitsTheText()
        Using split As New Brarevia.NetButton.NetSplitButton With {.AutoSizeMode = AutoSizeMode.GrowAndShrink, .AutoSize = True, .Text = "A"}, form As Form = Host(split)
            Dim narrow As Integer = split.Width
            split.Text = "A much longer caption"
            Assert.True(split.Width > narrow + 50)
            ' The expected width is the measured text plus 2 and 8 pixels plus SplitSize, within 4
            ' either way; text 100 wide with SplitSize 18 gives 128, so 124 to 132 passes.
            Dim fit As Integer = TextRenderer.MeasureText(split.Text, split.Font).Width + 2 + 8 + split.SplitSize
            Assert.InRange(split.Width, fit - 4, fit + 4)
        End Using
    End Sub

    <Fact>
    Public Sub FlatAppearanceIsAnExpandableProperty()
        Using split As New Brarevia.NetButton.NetSplitButton()
            ' The converter comes from FlatAppearance's type. It must be the Dialogs appearance
            ' converter, expose BorderColor as a sub-property so a property grid can expand it,
            ' and show the whole value as an empty string.
            Dim converter = ComponentModel.TypeDescriptor.GetConverter(split.FlatAppearance)
            Assert.IsType(Of Global.Dialogs.NetSplitButtonAppearanceConverter)(converter)
            Assert.True(converter.GetPropertiesSupported())
            Assert.NotNull(converter.GetProperties(split.FlatAppearance).Find("BorderColor", False))
            Assert.Equal("", converter.ConvertToString(split.FlatAppearance))
        End Using
    End Sub

    ' ---- Dialogs.AboutForm ----

    <Fact>
    Public Sub AboutFormOkWebAndMailCloseIt()
        ' The form is found in the button's assembly and shown modally. Each name is clicked
        ' through protected OnClick, and FormClosed must fire for the OK button and for both
        ' labels.
        Dim aboutType = GetType(Brarevia.NetButton.NetButton).Assembly.GetType("Dialogs.AboutForm")
        For Each name In {"OkButton", "WebLabel", "MailLabel"}
            Using about = DirectCast(Activator.CreateInstance(aboutType), Form)
                Dim closed As Boolean = False
                AddHandler about.FormClosed, Sub() closed = True
                ModalCloser.Run(Sub() about.ShowDialog(), Sub(f) Call_(f.Controls(name), "OnClick", EventArgs.Empty))
                Assert.True(closed, name)
            End Using
        Next
    End Sub

End Class
