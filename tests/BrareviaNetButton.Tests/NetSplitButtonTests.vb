''' <summary>
''' Tests NetSplitButton through a subclass that calls its protected mouse, key, command-key and
''' double-click handlers directly, as window messages would. Most tests go through WithButton,
''' which shows a form at a fixed place, focuses the button, gives it a two-item context menu and
''' logs Click, SplitClick, MenuShowing and DoubleClick in the order they are raised. Each test body
''' runs under ModalCloser, so any modal form that opens meanwhile is answered with OK. The tests
''' then check the log, the menu's visibility and position, a painted pixel or the resulting size.
''' </summary>
Public Class NetSplitButtonTests

    ''' <summary>Reaches the protected input handlers, as the window's messages do.</summary>
    Private Class ProbeButton
        Inherits NetSplitButton

        ''' <summary>
        ''' The press lands at x 5, y 5 with a click count of one, near the left edge, which the
        ''' left-button test treats as the main part.
        ''' </summary>
        Public Sub Press(ByVal button As MouseButtons)
            OnMouseDown(New MouseEventArgs(button, 1, 5, 5, 0))
        End Sub

        Public Sub Key(ByVal down As Boolean, ByVal keyData As Keys)
            ' Modifiers travel inside keyData, so Ctrl+Space is passed as Keys.Space Or
            ' Keys.Control.
            If down Then OnKeyDown(New KeyEventArgs(keyData)) Else OnKeyUp(New KeyEventArgs(keyData))
        End Sub

        Public Function CommandKey(ByVal keyData As Keys) As Boolean
            ' ProcessCmdKey returns True when the key was consumed, which is what the Enter test
            ' asserts.
            Return ProcessCmdKey(New Message(), keyData)
        End Function

        Public Sub DoubleClickNow()
            OnDoubleClick(EventArgs.Empty)
        End Sub

        Public Sub Hover()
            ' The real cursor and the mouse-move point are put at the same spot, x 5 at half the
            ' height, which is 15 for a 30-pixel button.
            Cursor.Position = PointToScreen(New Point(5, Height \ 2))
            OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, 5, Height \ 2, 0))
        End Sub

    End Class

    ''' <summary>Shows a form holding a probe button with a three-item menu, and runs the test on it.</summary>
    Private Shared Sub WithButton(ByVal test As Action(Of ProbeButton, List(Of String)))
        Dim log As New List(Of String)
        ' The fixed location keeps screen coordinates predictable, and Using disposes the form and
        ' the button even when an assertion fails.
        Using form As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100)},
              button As New ProbeButton With {.Text = "Go", .Size = New Size(120, 30)}
            button.ContextMenuStrip = New ContextMenuStrip()
            button.ContextMenuStrip.Items.AddRange({New ToolStripMenuItem("One"), New ToolStripMenuItem("Two")})
            AddHandler button.Click, Sub() log.Add("Click")
            AddHandler button.SplitClick, Sub() log.Add("SplitClick")
            AddHandler button.MenuShowing, Sub() log.Add("MenuShowing")
            AddHandler button.DoubleClick, Sub() log.Add("DoubleClick")
            form.Controls.Add(button)
            form.Show()
            button.Focus()
            ' Pending window messages are handled so the form is shown and the button focused
            ' before the test body runs.
            Application.DoEvents()
            ModalCloser.Run(Sub() test(button, log))
            ' Hides the menu a test may have left open, before the form is disposed.
            button.ContextMenuStrip.Hide()
        End Using
    End Sub

    <Fact>
    Public Sub ClickOnMainPartRaisesClickAndSetsTheFormsDialogResult()
        Using form As New Form(), button As New NetSplitButton With {.DialogResult = DialogResult.Yes}
            form.Controls.Add(button)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            ' The click runs under ModalCloser because a click may open a modal form, as the
            ' licence test shows.
            ModalCloser.Run(AddressOf button.PerformClick)
            Assert.Equal(1, clicks)
            Assert.Equal(DialogResult.Yes, form.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub LicenceNagShowsOnceOnTheFirstClick()
        WithButton(Sub(button, log)
                       button.PerformClick()
                       button.PerformClick()
                   End Sub)
        ' Answered is shared and never cleared, so this count also covers clicks made by earlier
        ' tests in the same run.
        Assert.Equal(1, ModalCloser.Answered.Where(Function(caption) caption = "NetSplitButton").Count())
    End Sub

    <Fact>
    Public Sub RightButtonShowsTheMenuBelowTheButtonAndItsClickIsASplitClick()
        WithButton(Sub(button, log)
                       button.Press(MouseButtons.Right)
                       Assert.True(button.ContextMenuStrip.Visible)
                       ' The menu's top must equal the screen Y of the button's bottom edge, with
                       ' the form placed at 100, 100.
                       Assert.Equal(button.PointToScreen(New Point(0, button.Height)).Y, button.ContextMenuStrip.Top)
                       button.AlwaysDropDown = True
                       button.PerformClick()
                       ' With AlwaysDropDown set, the log holds exactly these two entries in this
                       ' order, and no Click.
                       Assert.Equal({"MenuShowing", "SplitClick"}, log)
                   End Sub)
    End Sub

    <Fact>
    Public Sub LeftButtonOnTheMainPartOpensNoMenu()
        WithButton(Sub(button, log)
                       ' The cursor sits over the same point as the press.
                       Cursor.Position = button.PointToScreen(New Point(5, 5))
                       button.Press(MouseButtons.Left)
                       Assert.False(button.ContextMenuStrip.Visible)
                       Assert.Empty(log)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SpaceClicksAndCtrlSpaceTogglesTheMenu()
        WithButton(Sub(button, log)
                       button.Key(True, Keys.Space)
                       button.Key(False, Keys.Space)
                       ' A Ctrl+Space key-up opens the menu, and the next one closes it again.
                       button.Key(False, Keys.Space Or Keys.Control)
                       Assert.True(button.ContextMenuStrip.Visible)
                       button.Key(False, Keys.Space Or Keys.Control)
                       Assert.False(button.ContextMenuStrip.Visible)
                       ' Space logs one Click, and only the opening of the menu logs MenuShowing.
                       Assert.Equal({"Click", "MenuShowing"}, log)
                   End Sub)
    End Sub

    <Fact>
    Public Sub PreventEnterSpaceKeysConsumesEnterWithoutClicking()
        WithButton(Sub(button, log)
                       button.PreventEnterSpaceKeys = True
                       Assert.True(button.CommandKey(Keys.Enter))
                       Assert.Empty(log)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickIsRaisedOnlyWhenEnabled()
        WithButton(Sub(button, log)
                       ' This call is ignored because DoubleClickEnabled is still False.
                       button.DoubleClickNow()
                       button.DoubleClickEnabled = True
                       button.DoubleClickNow()
                       Assert.Equal({"DoubleClick"}, log)
                   End Sub)
    End Sub

    <Fact>
    Public Sub FlatButtonWithABrightRedBackPaintsItsHoverColourCappedAt255()
        WithButton(Sub(button, log)
                       button.FlatStyle = FlatStyle.Flat
                       button.BackColor = Color.FromArgb(220, 20, 20)
                       button.Hover()
                       Using bitmap As New Bitmap(button.Width, button.Height)
                           button.DrawToBitmap(bitmap, button.ClientRectangle)
                           ' The pixel a third of the way across and four rows down must have
                           ' green and blue raised from 20 to 24 while red, at 220, stops at 255.
                           Assert.Equal(Color.FromArgb(255, 24, 24).ToArgb(), bitmap.GetPixel(button.Width \ 3, 4).ToArgb())
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub AutoSizeFitsTheTextAndTheImage()
        WithButton(Sub(button, log)
                       button.AutoSize = True
                       button.Text = "A much longer caption than before"
                       Dim textOnly As Integer = button.Width
                       ' The text alone pushes the width past the 120 set by WithButton.
                       Assert.True(textOnly > 120)
                       button.Image = New Bitmap(40, 40)
                       ' A 40 by 40 image alone makes the height exceed 40.
                       Assert.True(button.Height > 40)
                   End Sub)
    End Sub

    <Fact>
    Public Sub WithoutMnemonicsAnAmpersandIsMeasuredAsText()
        Dim widths As New List(Of Integer)
        For Each mnemonic As Boolean In {True, False}
            ' Each pass measures ten ampersands; with mnemonics every pair draws as one ampersand,
            ' five in all, so widths(1), without mnemonics, must be the larger.
            Using button As New NetSplitButton With {.UseCompatibleTextRendering = True, .UseMnemonic = mnemonic, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
                button.AutoSize = True
                button.Text = "&&&&&&&&&&"
                widths.Add(button.Width)
            End Using
        Next
        Assert.True(widths(1) > widths(0))
    End Sub

    <Fact>
    Public Sub ImageIndexBelowMinusOneIsRefused()
        Using button As New NetSplitButton()
            ' Only -2 is probed here.
            Assert.Throws(Of ArgumentException)(Sub() button.ImageIndex = -2)
        End Using
    End Sub

    <Fact>
    Public Sub FlatAppearanceIsAnExpandablePropertyWhoseBorderSizeResizesTheButton()
        WithButton(Sub(button, log)
                       Dim converter As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(button.FlatAppearance)
                       ' A converter that supports properties lets FlatAppearance be expanded in a
                       ' property grid, and BorderSize must be among its properties.
                       Assert.True(converter.GetPropertiesSupported())
                       Assert.NotNull(converter.GetProperties(button.FlatAppearance).Find("BorderSize", False))
                       button.AutoSize = True
                       button.FlatStyle = FlatStyle.Flat
                       Dim height As Integer = button.Height
                       ' With AutoSize on and a flat style, a thicker border must make the button
                       ' taller.
                       button.FlatAppearance.BorderSize = 10
                       Assert.True(button.Height > height)
                   End Sub)
    End Sub

End Class
