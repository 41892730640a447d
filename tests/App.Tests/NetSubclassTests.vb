''' <summary>
''' Drives the subclassing, hook, clipboard-viewer, console-handler and window-utility classes
''' against a real form that holds one button. Their events append to a list, and each test compares
''' that list as a whole with the expected order. Each test gets a fresh instance, so the
''' constructor shows a new form with a unique title and Dispose closes it. Every object under test
''' is built through Make, which answers a licence nag that may appear during construction. Results
''' that only arrive through queued messages are awaited with PumpUntil, and CBT hooks are fired
''' through Win32Host.Host.FireHook rather than by real window activity.
''' </summary>
Public Class NetSubclassTests
    Implements IDisposable

    ''' <summary>
    ''' The paint constant is what paint messages are logged as (15). The CBT constant is the hook
    ''' type passed to FireHook.
    ''' </summary>
    Private Const WM_PAINT As Integer = &HF, WH_CBT As Integer = 5
    ''' <summary>The type of every modal form the NetSubclass objects of this class opened.</summary>
    Private Shared ReadOnly Nags As New List(Of String)
    ''' <summary>
    ''' The random title lets WindowFind match this test's form by caption alone, even if forms from
    ''' other tests still exist.
    ''' </summary>
    Private ReadOnly form As New Form With {.Text = "NetSubclass " & Guid.NewGuid().ToString("N"), .StartPosition = FormStartPosition.Manual}
    Private ReadOnly button As New Button With {.Text = "Target"}
    ''' <summary>
    ''' Event handlers append here and tests compare the whole list, so both the order and the count
    ''' of entries are checked.
    ''' </summary>
    Private ReadOnly log As New List(Of String)

    ''' <summary>
    ''' Register is called before the form gets a handle; DoEvents then handles the messages queued
    ''' by Show before any test attaches to the form or button.
    ''' </summary>
    Public Sub New()
        Win32Host.Host.Register()
        form.Controls.Add(button)
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test's Using blocks have already disposed the objects under test.
        form.Dispose()
    End Sub

    ''' <summary>Builds a NetSubclass object, answering its licence nag by clicking OK.</summary>
    Private Shared Function Make(Of T)(ByVal create As Func(Of T)) As T
        ' create runs inside ModalCloser.Run so a nag opened during construction does not block
        ' the test. The nag form handed to the second lambda has its type name recorded and its
        ' AcceptButton clicked; the cast assumes that AcceptButton is a Button.
        Dim made As T = Nothing
        ModalCloser.Run(Sub() made = create(), Sub(nag)
                                                   Nags.Add(nag.GetType().FullName)
                                                   DirectCast(nag.AcceptButton, Button).PerformClick()
                                               End Sub)
        Return made
    End Function

    ''' <summary>Pumps the message loop until the condition holds (or three seconds pass).</summary>
    Private Shared Sub PumpUntil(ByVal condition As Func(Of Boolean))
        ' The deadline is fixed on entry. On timeout the loop just ends without throwing, so a
        ' missed event shows up as a failing assertion on log rather than a hang, and Sleep keeps
        ' the wait from spinning.
        Dim until As Date = Date.Now.AddSeconds(3)
        Do Until condition() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub LicenceNagShowsOnceAndOkDismissesIt()
        ' Two objects are built and disposed back to back; if the second also showed the nag, Nags
        ' would hold two entries.
        Make(Function() New HookApplication()).Dispose()
        Make(Function() New HookApplication()).Dispose()
        Assert.Equal({"App.Dialogs.AboutDialog"}, Nags)
    End Sub

    <Fact>
    Public Sub SubclassWindowRaisesFilteredMessagesBeforeAndAfterAndPostValueComesBackAsMessagePosted()
        ' Only paint messages pass the filter. The Before handler sets postValue to 42, which must
        ' reach After in the same pass and later arrive as the posted message's value.
        Using subclass As SubclassWindow = Make(Function() New SubclassWindow(button.Handle))
            subclass.Filters.Add(WM_PAINT)
            AddHandler subclass.MessageBefore, Sub(ByRef m As Message, ByRef discard As Boolean, ByRef postValue As Integer)
                                                   log.Add($"Before {m.Msg}")
                                                   postValue = 42
                                               End Sub
            AddHandler subclass.MessageAfter, Sub(ByRef m As Message, ByRef postValue As Integer) log.Add($"After {m.Msg} {postValue}")
            AddHandler subclass.MessagePosted, Sub(msg, value) log.Add($"Posted {msg} {value}")
            ' Refresh paints at once, so Before and After are raised during this call, while
            ' Posted needs queued messages pumped.
            button.Refresh()
            PumpUntil(Function() log.Contains("Posted 15 42"))
            ' Distinct collapses repeats, since the button may be painted more than once before
            ' the posted value arrives.
            Assert.Equal({"Before 15", "After 15 42", "Posted 15 42"}, log.Distinct())
        End Using
    End Sub

    <Fact>
    Public Sub SubclassWindowDiscardKeepsTheMessageFromDefaultHandlingAndDisabledRaisesNothing()
        Using subclass As SubclassWindow = Make(Function() New SubclassWindow(button.Handle))
            ' The Before handler writes 7 into the result and sets discard. After must still see
            ' 7, showing that default handling did not replace the result.
            AddHandler subclass.MessageBefore, Sub(ByRef m As Message, ByRef discard As Boolean, ByRef postValue As Integer)
                                                   m.Result = New IntPtr(7)
                                                   discard = True
                                               End Sub
            AddHandler subclass.MessageAfter, Sub(ByRef m As Message, ByRef postValue As Integer) log.Add($"After {m.Msg} {m.Result}")
            button.Refresh()
            ' Checked right after Refresh with no pumping, because Refresh sends the paint
            ' synchronously.
            Assert.Equal({"After 15 7"}, log)
            ' With the subclass disabled, a second paint must add nothing, so the log keeps its
            ' single entry.
            subclass.Enabled = False
            button.Refresh()
            Assert.Equal({"After 15 7"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub HookApplicationRaisesFilteredLoopMessagesDiscardStopsThemAndDisabledRaisesNothing()
        Using hook As HookApplication = Make(Function() New HookApplication())
            hook.Filters.Add(WM_PAINT)
            AddHandler hook.Message, Sub(ByRef m As Message, ByRef discard As Boolean)
                                         log.Add($"Message {m.Msg}")
                                         discard = True
                                     End Sub
            AddHandler form.Paint, Sub() log.Add("Paint")
            ' The first invalidate happens while the hook is disabled, so the paint reaches the
            ' form and its Paint handler logs.
            hook.Enabled = False
            form.Invalidate()
            PumpUntil(Function() log.Count > 0)
            ' Once re-enabled, the hook sees the next paint from the message loop and discards it,
            ' so Paint must not be logged a second time.
            hook.Enabled = True
            form.Invalidate()
            PumpUntil(Function() log.Count > 1)
            ' One more pass gives a paint that slipped past the hook a chance to appear before the
            ' exact-match assertion.
            Application.DoEvents()
            Assert.Equal({"Paint", "Message 15"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub HookClipboardRaisesClipboardChangedWhenTheClipboardChanges()
        Using hook As HookClipboard = Make(Function() New HookClipboard(form.Handle))
            ' h is compared with the form's handle, so the log records whether the event names the
            ' window the viewer was built for.
            AddHandler hook.ClipboardChanged, Sub(h) log.Add($"Changed {h = form.Handle}")
            Clipboard.SetText(form.Text)
            PumpUntil(Function() log.Count > 0)
            Assert.Equal({"Changed True"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub TwoClipboardViewersAreBothTold()
        Using second As New Form With {.Text = "second"}
            second.Show()
            ' The viewer built later is expected to be told first. The older one is told only if
            ' the notification is passed on to it, which gives the expected order newer, older.
            Using older As HookClipboard = Make(Function() New HookClipboard(form.Handle)),
                  newer As HookClipboard = Make(Function() New HookClipboard(second.Handle))
                AddHandler older.ClipboardChanged, Sub(h) log.Add("older")
                AddHandler newer.ClipboardChanged, Sub(h) log.Add("newer")
                Clipboard.SetText(form.Text & " twice")
                PumpUntil(Function() log.Count > 1)
                Assert.Equal({"newer", "older"}, log)
            End Using
        End Using
    End Sub

    ''' <summary>Counts the WM_DRAWCLIPBOARD messages a window gets.</summary>
    Private Class DrawClipboardCounter
        Inherits NativeWindow
        ''' <summary>
        ''' Only incremented in WndProc and read after the handle is released.
        ''' </summary>
        Public Count As Integer
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Every message still goes to the base procedure, so the form keeps working while it
            ' is counted.
            If m.Msg = &H308 Then Count += 1
            MyBase.WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub AViewerThatLeavesTheChainIsToldNoMore()
        Using second As New Form With {.Text = "second"}, third As New Form With {.Text = "third"}
            second.Show()
            third.Show()
            ' Not in the Using list because it is disposed mid-test, taking it out of the chain
            ' while the two later viewers stay.
            Dim oldest As HookClipboard = Make(Function() New HookClipboard(form.Handle))
            Using middle As HookClipboard = Make(Function() New HookClipboard(second.Handle)),
                  newest As HookClipboard = Make(Function() New HookClipboard(third.Handle))
                AddHandler middle.ClipboardChanged, Sub(h) log.Add("middle")
                oldest.Dispose()
                ' Attached after the oldest viewer has left, so it counts only notifications that
                ' reach the form's window afterwards, and it should count none.
                Dim counter As New DrawClipboardCounter()
                counter.AssignHandle(form.Handle)
                Clipboard.SetText(form.Text & " left")
                ' The newest viewer has no handler, so middle hears the change only if the
                ' notification is passed along to it.
                PumpUntil(Function() log.Count > 0)
                ' Released before the assertions, so the form's window procedure is restored
                ' whether or not they pass.
                counter.ReleaseHandle()
                Assert.Equal({"middle"}, log)
                Assert.Equal(0, counter.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub HookConsoleRaisesConsoleCltrEventOnCtrlC()
        Using hook As HookConsole = Make(Function() New HookConsole())
            AddHandler hook.ConsoleCltrEvent, Sub(e) log.Add(e.ToString())
            ' Installed is checked first, so a missing handler fails here rather than as a
            ' timeout.
            Assert.True(hook.Installed)
            ' The external kill command sends SIGINT to this process, which the hook must report
            ' as CTRL_C. WaitForExit makes sure the signal was sent before pumping starts.
            Process.Start("kill", $"-INT {Process.GetCurrentProcess().Id}").WaitForExit()
            PumpUntil(Function() log.Count > 0)
            Assert.Equal({"CTRL_C"}, log)
        End Using
    End Sub

    ''' <summary>Stands for the keyboard: queues a key message to a window.</summary>
    <Runtime.InteropServices.DllImport("user32")>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

    <Fact>
    Public Sub KeyboardHookRaisesEachKeyAndHandledStopsIt()
        ' The handler marks only B as handled, so A's key-down reaches the button's KeyDown and
        ' B's does not.
        Using hook As HookWindows = Make(Function() New HookWindows(HookWindows.HookTypeEnum.WH_KEYBOARD))
            AddHandler hook.WHKEYBOARD, Sub(state, e)
                                            log.Add($"{state} {e.KeyCode}")
                                            e.Handled = e.KeyCode = Keys.B
                                        End Sub
            AddHandler button.KeyDown, Sub(sender, e) log.Add($"Button {e.KeyCode}")
            ' For each key a pair of messages is queued to the button, which the hook logs as
            ' KeyDown then KeyUp.
            For Each key As Keys In {Keys.A, Keys.B}
                PostMessage(button.Handle, &H100, New IntPtr(key), New IntPtr(1))
                PostMessage(button.Handle, &H101, New IntPtr(key), New IntPtr(1))
            Next
            ' Five entries are expected: two per key from the hook, plus the button's KeyDown for
            ' A, since B's is stopped by Handled.
            PumpUntil(Function() log.Count >= 5)
            Assert.Equal({"KeyDown A", "Button A", "KeyUp A", "KeyDown B", "KeyUp B"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub CbtHookDiscardBlocksTheOperationAndDisabledPassesItOn()
        Using hook As HookWindows = Make(Function() New HookWindows(HookWindows.HookTypeEnum.WH_CBT))
            AddHandler hook.WHCBT, Sub(code, wParam, lParam, ByRef discard)
                                       log.Add($"CBT {code}")
                                       discard = True
                                   End Sub
            ' FireHook returns 1 while the enabled handler discards and 0 once the hook is
            ' disabled. The handler logs HCBT_ACTIVATE as its number 5, and the disabled call must
            ' add no entry.
            Assert.Equal(1, Win32Host.Host.FireHook(WH_CBT, HookWindows.HCBT_ENUM.HCBT_ACTIVATE, form.Handle, IntPtr.Zero))
            hook.Enabled = False
            Assert.Equal(0, Win32Host.Host.FireHook(WH_CBT, HookWindows.HCBT_ENUM.HCBT_ACTIVATE, form.Handle, IntPtr.Zero))
            Assert.Equal({"CBT 5"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub TwoHooksOfOneTypeBothGetTheSameLParam()
        Using older As HookWindows = Make(Function() New HookWindows(HookWindows.HookTypeEnum.WH_CBT)),
              newer As HookWindows = Make(Function() New HookWindows(HookWindows.HookTypeEnum.WH_CBT))
            ' Both handlers log lParam, so the assertion shows that the newer hook runs first and
            ' the older one still receives 1234 unchanged.
            AddHandler older.WHCBT, Sub(code, wParam, lParam, ByRef discard) log.Add($"older {lParam}")
            AddHandler newer.WHCBT, Sub(code, wParam, lParam, ByRef discard) log.Add($"newer {lParam}")
            Win32Host.Host.FireHook(WH_CBT, HookWindows.HCBT_ENUM.HCBT_ACTIVATE, form.Handle, New IntPtr(1234))
            Assert.Equal({"newer 1234", "older 1234"}, log)
        End Using
    End Sub

    <Fact>
    Public Sub UtilsFindsEnumeratesAndNamesTheFormsWindows()
        ' WindowFind gets only a caption, and the Guid title makes it unique. WindowEnum must list
        ' the button as the form's only child.
        Assert.Equal(form.Handle, Utils.WindowFind(Nothing, form.Text))
        Assert.Equal({button.Handle}, Utils.WindowEnum(form.Handle))
        Assert.True(Utils.WindowIsChild(form.Handle, button.Handle))
        Assert.False(Utils.WindowIsChild(button.Handle, form.Handle))
        ' Only the end of the class name is checked, so any prefix before Button is accepted.
        Assert.EndsWith("Button", Utils.WindowClassName(button.Handle))
    End Sub

    <Fact>
    Public Sub HiwordAndLowordSplitAValue()
        ' &H50003 splits into 5 and 3. &H80010000 is a negative Integer literal, and a HIWORD of
        ' 32769 (&H8001) shows the high word is taken without sign extension.
        Assert.Equal({5, 3, 32769}, {Utils.HIWORD(&H50003), Utils.LOWORD(New IntPtr(&H50003)), Utils.HIWORD(&H80010000)})
    End Sub

End Class
