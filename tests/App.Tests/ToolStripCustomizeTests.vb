''' <summary>
''' Drives the toolstrip customize dialog through its real controls. Each test builds a strip on a
''' shown form and opens the dialog through Customize, which clicks list rows and buttons by control
''' name. The test then checks the strip's visible layout and the CurrentSettings string. Customize
''' answers every modal form that appears: OK to the licence nag, the chosen answer to the reset
''' prompt, and the test's action once on the customize form. Layout reduces a strip to its
''' available items, so hidden buttons drop out of the compared string. The save test uses a unique
''' strip name and deletes the stored setting afterwards.
''' </summary>
Public Class ToolStripCustomizeTests

    ' Each licence nag answered (a set, as a closing form may be seen on two ticks).
    Private Shared ReadOnly Nags As New HashSet(Of Form)

    ''' <summary>
    ''' An item given as "|" becomes a separator; any other string becomes a button whose Name and
    ''' Text are that string, which is the name Layout prints.
    ''' </summary>
    Private Shared Function MakeStrip(ByVal name As String, ParamArray items As String()) As ToolStrip
        Dim strip As New ToolStrip With {.Name = name}
        For Each item As String In items
            strip.Items.Add(If(item = "|", CType(New ToolStripSeparator(), ToolStripItem), New ToolStripButton(item) With {.Name = item}))
        Next
        Dim form As New Form With {.ShowInTaskbar = False}
        form.Controls.Add(strip)
        form.Show()
        Return strip
    End Function

    Private Shared Function Layout(ByVal strip As ToolStrip) As String
        ' Example: items A, separator, B with B hidden give "A |".
        Return String.Join(" ", strip.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Available).Select(Function(i) If(TypeOf i Is ToolStripSeparator, "|", i.Name)))
    End Function

    ' Runs open (ShowDialog by default); the nag gets OK, the reset prompt gets prompt, and the
    ' customize dialog is played once by act (after the timer's tick, so the prompt can be
    ' answered), which finds its controls by name.
    Private Shared Function Customize(ByVal customizer As NetToolStripCustomize, ByVal act As Action(Of Func(Of String, Control)),
                                      Optional ByVal prompt As DialogResult = DialogResult.Yes, Optional ByVal open As Action = Nothing) As DialogResult
        ' res stays None unless ShowDialogAfter fires, which lets a test tell a dialog that never
        ' opened from one that closed.
        Dim res As DialogResult = DialogResult.None, played As Boolean = False
        AddHandler customizer.ShowDialogAfter, Sub(r) res = r
        ModalCloser.Run(If(open, Sub() customizer.ShowDialog()),
            Sub(f)
                If f.Name = "DisplayAndOrder" Then
                    ' played stops act from running twice if the customize form is handed over
                    ' again. BeginInvoke queues act on that form, and the lookup searches only the
                    ' form's direct controls by name.
                    If Not played Then played = True : f.BeginInvoke(act, New Func(Of String, Control)(Function(n) f.Controls(n)))
                ElseIf f.GetType().Name = "AboutForm" Then
                    ' Setting DialogResult on a modal form closes it with that result.
                    Nags.Add(f) : f.DialogResult = DialogResult.OK
                Else
                    ' Any other form is taken to be the reset prompt and gets the caller's answer.
                    f.DialogResult = prompt
                End If
            End Sub)
        Return res
    End Function

    Private Shared Sub Pick(ByVal find As Func(Of String, Control), ByVal list As String, ByVal index As Integer, ParamArray buttons As String())
        ' The index counts rows in the named ListView as it stands at that moment, so it shifts
        ' after a remove or add. The clicks then run in the order given.
        DirectCast(find(list), ListView).Items(index).Selected = True
        For Each b As String In buttons
            DirectCast(find(b), Button).PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub ApplyHidesAButtonAddsASeparatorAndMovesAButtonUp()
        Dim strip = MakeStrip("", "A", "B", "C")
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = strip}
        Dim res = Customize(customizer, Sub(find)
                                            Pick(find, "lsvDisplayed", 1, "butRemove")   ' B hidden: A C
                                            Pick(find, "lsvDisplayed", 1)
                                            Pick(find, "lsvAvailable", 0, "butAdd")      ' separator above C: A | C
                                            Pick(find, "lsvDisplayed", 2, "butMoveUp", "butApply")  ' A C |
                                        End Sub)
        Assert.Equal(DialogResult.OK, res)
        Assert.Equal("A C |", Layout(strip))
        ' Settings list the displayed items in order, each prefixed with ';', with the separator
        ' stored as the word separator and the hidden B left out.
        Assert.Equal(";A;C;separator", customizer.CurrentSettings)
    End Sub

    <Fact>
    Public Sub SeparatorRemovedInTheDialogIsDropped()
        Dim strip = MakeStrip("", "A", "|", "B")
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = strip}
        ' Row 1 of the displayed list is the separator between A and B.
        Customize(customizer, Sub(find) Pick(find, "lsvDisplayed", 1, "butRemove", "butApply"))
        Assert.Equal("A B", Layout(strip))
        ' A removed separator is not kept as a hidden item, so it leaves no trace in the settings.
        Assert.Equal(";A;B", customizer.CurrentSettings)
    End Sub

    <Fact>
    Public Sub AutoSaveRestoreKeepsTheLayoutPerStripName()
        ' A fresh name keeps a layout saved by an earlier run from being restored here.
        Dim name As String = "Strip" & Guid.NewGuid().ToString("N")
        Try
            Customize(New NetToolStripCustomize With {.ToolStrip = MakeStrip(name, "A", "B", "C")},
                      Sub(find)
                          ' Row 2 is C, and the separator from the available list is inserted
                          ' above it, giving A B | C.
                          Pick(find, "lsvDisplayed", 2)
                          Pick(find, "lsvAvailable", 0, "butAdd", "butApply")
                      End Sub)
            ' A second strip with the same name and the original items gets the saved layout as
            ' soon as it is assigned to a new customizer, with no dialog shown.
            Dim strip = MakeStrip(name, "A", "B", "C")
            Dim restored As New NetToolStripCustomize With {.ToolStrip = strip}
            Assert.Equal("A B | C", Layout(strip))
            Assert.Equal(";A;B;separator;C", restored.CurrentSettings)
        Finally
            ' Removes the stored layout even when an assertion fails.
            DeleteSetting("ExampleVendor", "ExampleApp", name)
        End Try
    End Sub

    <Fact>
    Public Sub CancelChangesNothing()
        Dim strip = MakeStrip("", "A", "B")
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = strip}
        ' Cancel discards the removal, so the strip keeps both items and nothing is saved.
        Assert.Equal(DialogResult.Cancel, Customize(customizer, Sub(find) Pick(find, "lsvDisplayed", 0, "butRemove", "butCancel")))
        Assert.Equal("A B", Layout(strip))
        Assert.Equal("", customizer.CurrentSettings)
    End Sub

    <Fact>
    Public Sub ShowDialogBeforeCanCancel()
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = MakeStrip("", "A")}
        ' Cancelling here stops the dialog from opening. ShowDialog returns Cancel,
        ' ShowDialogAfter never fires so Customize reports None, and act never runs.
        AddHandler customizer.ShowDialogBefore, Sub(ByRef cancel As Boolean) cancel = True
        Dim shown As Boolean = False, res As DialogResult
        Assert.Equal(DialogResult.None, Customize(customizer, Sub(find) shown = True, open:=Sub() res = customizer.ShowDialog()))
        Assert.Equal(DialogResult.Cancel, res)
        Assert.False(shown)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, DialogResult.Ignore, "A B C")>
    <InlineData(DialogResult.No, DialogResult.Cancel, "A C")>
    Public Sub ResetAfterItsPromptRestoresTheOriginalItems(ByVal answer As DialogResult, ByVal result As DialogResult, ByVal expected As String)
        Dim strip = MakeStrip("", "A", "B", "C")
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = strip}
        ' The first pass hides B and applies, so reset has something to undo.
        Customize(customizer, Sub(find) Pick(find, "lsvDisplayed", 1, "butRemove", "butApply"))
        Assert.Equal(result, Customize(customizer, Sub(find)
                                                       ' Reset raises the prompt, which Customize answers
                                                       ' with answer. After Yes the layout is back to A B C
                                                       ' and the dialog closes with Ignore; after No the
                                                       ' dialog stays open and Cancel is clicked, leaving A
                                                       ' C.
                                                       DirectCast(find("butReset"), Button).PerformClick()
                                                       If answer = DialogResult.No Then DirectCast(find("butCancel"), Button).PerformClick()
                                                   End Sub, answer))
        Assert.Equal(expected, Layout(strip))
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheStripsEmptyAreaOpensTheDialog()
        Dim strip = MakeStrip("", "A")
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = strip}
        ' OnMouseDoubleClick is protected, so it is called through reflection. The point two
        ' pixels from the right edge lies past the single item A, in the strip's empty area.
        Dim doubleClick = Sub() strip.GetType().GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(strip, {New MouseEventArgs(MouseButtons.Left, 2, strip.Width - 2, 2, 0)})
        Assert.Equal(DialogResult.Cancel, Customize(customizer, Sub(find) DirectCast(find("butCancel"), Button).PerformClick(), open:=doubleClick))
    End Sub

    <Fact>
    Public Sub LocalizeChangesTheDialogTextsAndLocalizeResetRestoresThem()
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = MakeStrip("", "A")}
        Dim texts As New List(Of String)
        Dim read As Action(Of Func(Of String, Control)) = Sub(find)
                                                              texts.Add(find("butApply").Text)
                                                              DirectCast(find("butCancel"), Button).PerformClick()
                                                          End Sub
        ' Localize and LocalizeReset are shared, so the changed text would carry into later
        ' dialogs until it is reset.
        NetToolStripCustomize.Localize(NetToolStripCustomize.NetToolStripCustomizeStrings.Apply, "OK!")
        Customize(customizer, read)
        NetToolStripCustomize.LocalizeReset()
        Customize(customizer, read)
        ' The texts come from the Apply button of two separate openings, one before the reset and
        ' one after.
        Assert.Equal({"OK!", "Apply"}, texts)
    End Sub

    <Fact>
    Public Sub TheLicenceNagShowsOnce()
        Dim customizer As New NetToolStripCustomize With {.ToolStrip = MakeStrip("", "A")}
        ' Two openings on one customizer. Nags is a set shared by every test of the class, so
        ' Single holds only if the nag form appeared once in the whole run.
        For i As Integer = 1 To 2
            Customize(customizer, Sub(find) DirectCast(find("butCancel"), Button).PerformClick())
        Next
        Assert.Single(Nags)
    End Sub

    ' The About dialog's OK and its two links close it. Mono 6.8 does not hand a shell-executed
    ' URL on to xdg-open (Process.Start fails with "Cannot find the specified file", which the
    ' dialog swallows), so the hand-off itself cannot be seen here.
    <Theory>
    <InlineData("ButOK")>
    <InlineData("LabWeb")>
    <InlineData("LabMail")>
    Public Sub AboutFormOkAndLinksCloseIt(ByVal control As String)
        ' AboutForm is not public, so it is created through Activator with nonPublic set to True.
        Dim about = DirectCast(Activator.CreateInstance(GetType(NetToolStripCustomize).Assembly.GetType("About.AboutForm"), True), Form)
        about.Show()
        Dim target As Control = about.Controls(control)
        ' OnClick is invoked through reflection instead of a mouse click; each control must
        ' dispose the form on its own.
        target.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {EventArgs.Empty})
        Assert.True(about.IsDisposed)
    End Sub

End Class
