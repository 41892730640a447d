''' <summary>
''' NetSubclass (003): a subclassed button, the application's message filter, a keyboard hook,
''' the clipboard viewer, the console handler and the window utilities, all reporting to one list.
''' </summary>
Public Class NetSubclassPage
    Inherits TabPage

    ''' <summary>
    ''' The left-button-down message code. OnHandleCreated puts only this code in the subclass's
    ''' Filters.
    ''' </summary>
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private ReadOnly log As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private ReadOnly target As New Button With {.Text = "Subclassed: click me", .Location = New Point(8, 8), .Size = New Size(160, 26)}
    Private ReadOnly copy As New Button With {.Text = "Copy", .Location = New Point(176, 8), .Size = New Size(70, 26)}
    Private ReadOnly typing As New TextBox With {.Location = New Point(254, 10), .Width = 200}
    Private ReadOnly count As New Label With {.Location = New Point(462, 13), .AutoSize = True}
    Private ReadOnly app As HookApplication, keyboard As HookWindows, console As HookConsole
    ''' <summary>
    ''' These two need window handles, so they are assigned in OnHandleCreated rather than in the
    ''' constructor, and cannot be ReadOnly.
    ''' </summary>
    Private subclass As SubclassWindow, clipboard As HookClipboard
    ''' <summary>
    ''' Counted on every HookApplication Message event, which may be many. The timer shows the count
    ''' in the label every 500 ms instead of adding a line to the list for each message.
    ''' </summary>
    Private messages As Integer

    Public Sub New()
        ' Must run before any hook object is built, so the Win32 functions they call are
        ' installed. Host.Register returns at once once its delegates are installed, so calling it
        ' from more than one page does no harm.
        Win32Host.Host.Register()
        Text = "NetSubclass"
        Dim top As New Panel With {.Dock = DockStyle.Top, .Height = 42}
        top.Controls.AddRange({target, copy, typing, count})
        ' The log is added before the top panel. Docking lays out the later-added panel first, so
        ' the panel takes the top 42 pixels and the Fill list takes what is left.
        Controls.Add(log)
        Controls.Add(top)
        app = New HookApplication()
        ' Discard is left False, so every message still reaches its window; the handler only
        ' counts.
        AddHandler app.Message, Sub(ByRef m As Message, ByRef discard As Boolean) messages += 1
        keyboard = New HookWindows(HookWindows.HookTypeEnum.WH_KEYBOARD)
        AddHandler keyboard.WHKEYBOARD, Sub(state, e) Report($"WHKEYBOARD {state} {e.KeyCode}")
        console = New HookConsole()
        AddHandler console.ConsoleCltrEvent, Sub(e) Report($"ConsoleCltrEvent {e}")
        ' &H50003 holds 5 in its high 16 bits and 3 in its low 16 bits, so the line shows whether
        ' HIWORD and LOWORD split it that way.
        Report($"HIWORD(&H50003)={Utils.HIWORD(&H50003)} LOWORD(&H50003)={Utils.LOWORD(&H50003)}")
        ' The time stamp makes copies in different seconds differ, so a watcher that compares
        ' clipboard contents sees each as a change. Two clicks within the same second copy equal
        ' text.
        AddHandler copy.Click, Sub() Windows.Forms.Clipboard.SetText($"NetSubclass {Date.Now:T}")
        Dim timer As New Timer With {.Interval = 500, .Enabled = True}
        AddHandler timer.Tick, Sub() count.Text = $"HookApplication: {messages} messages"
    End Sub

    ''' <summary>The hooks that need window handles start once the page and its form have them.</summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' Reading target.Handle creates the button's handle if it has none yet.
        subclass = New SubclassWindow(target.Handle)
        subclass.Filters.Add(WM_LBUTTONDOWN)
        AddHandler subclass.MessageBefore, Sub(ByRef m As Message, ByRef discard As Boolean, ByRef postValue As Integer)
                                               Report($"MessageBefore {m.Msg:X}")
                                               ' The 42 set here is the PostValue that the
                                               ' MessageAfter line prints.
                                               postValue = 42
                                           End Sub
        AddHandler subclass.MessageAfter, Sub(ByRef m As Message, ByRef postValue As Integer) Report($"MessageAfter {m.Msg:X} PostValue={postValue}")
        AddHandler subclass.MessagePosted, Sub(msg, value) Report($"MessagePosted {msg:X} {value}")
        clipboard = New HookClipboard(Handle)
        AddHandler clipboard.ClipboardChanged, Sub(h) Report($"ClipboardChanged {h}")
        ' Queues ReportWindows to run on a later pass of the message loop, after OnHandleCreated
        ' has returned.
        BeginInvoke(New Action(AddressOf ReportWindows))
    End Sub

    ''' <summary>The Utils answers, once the form and all its controls are up.</summary>
    Private Sub ReportWindows()
        Dim form As Form = FindForm()
        Report($"HookConsole Installed={console.Installed} Handle={console.Handle}")
        For Each child As IntPtr In Utils.WindowEnum(form.Handle)
            ' Control.FromHandle answers Nothing for a handle no control owns. The ?. then leaves
            ' the type name empty instead of throwing.
            Report($"WindowEnum {child} {Control.FromHandle(child)?.GetType().Name} IsChild={Utils.WindowIsChild(form.Handle, child)}")
        Next
        Report($"WindowClassName(button)={Utils.WindowClassName(target.Handle)}")
        Report($"WindowFind(""{form.Text}"")={Utils.WindowFind(Nothing, form.Text)} form={form.Handle}")
    End Sub

    Private Sub Report(ByVal line As String)
        ' Keyboard and console events may be raised off the UI thread. In that case the line is
        ' re-posted to the list's thread rather than added here.
        If log.InvokeRequired Then
            log.BeginInvoke(New Action(Of String)(AddressOf Report), line)
        Else
            log.Items.Add(line)
        End If
    End Sub

End Class
