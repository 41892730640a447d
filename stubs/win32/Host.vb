' Stands in for Windows (user32, kernel32, gdi32, comctl32): the managed implementations behind
' libwin32host.so. A program calls Win32Host.Host.Register() once at its start; the exported
' functions then work on Mono's own windows.
Public NotInheritable Class Host

    Private Sub New()
    End Sub

#Region "Native half (libwin32host.so)"
    <DllImport("win32host")> Private Shared Function Win32Host_Set(ByVal name As String, ByVal fn As IntPtr) As Integer
    End Function
    <DllImport("win32host")> Private Shared Sub Win32Host_SetLastError(ByVal [error] As Integer)
    End Sub
    <DllImport("win32host")> Private Shared Function Win32Host_CallHook(ByVal proc As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function
    <DllImport("win32host")> Private Shared Function Win32Host_CallEnum(ByVal proc As IntPtr, ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function
    <DllImport("win32host")> Private Shared Function Win32Host_CallCtrl(ByVal proc As IntPtr, ByVal ctrlType As Integer) As Integer
    End Function
    <DllImport("win32host")> Private Shared Function Win32Host_WatchConsole(ByVal dispatch As IntPtr) As Integer
    End Function

    Private Delegate Function HHIFn(ByVal a As IntPtr, ByVal b As IntPtr, ByVal c As IntPtr) As Integer
    Private Delegate Function IIFn(ByVal a As Integer) As Integer
    Private Delegate Function MsgIFn(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Private Delegate Function SetHookFn(ByVal idHook As Integer, ByVal proc As IntPtr, ByVal hMod As IntPtr, ByVal threadId As Integer) As IntPtr
    Private Delegate Function HIFn(ByVal a As IntPtr) As Integer
    Private Delegate Function NextHookFn(ByVal hhk As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Delegate Function HHFn(ByVal a As IntPtr) As IntPtr
    Private Delegate Function HHI2Fn(ByVal a As IntPtr, ByVal b As IntPtr) As Integer
    Private Delegate Function HHH2Fn(ByVal a As IntPtr, ByVal b As IntPtr) As IntPtr
    Private Delegate Function ClassNameFn(ByVal hwnd As IntPtr, ByVal buffer As IntPtr, ByVal maxCount As Integer) As Integer
    Private Delegate Function IFn() As Integer
    Private Delegate Function HFn() As IntPtr
    Private Delegate Function HIIFn(ByVal a As IntPtr, ByVal b As Integer) As Integer
    Private Delegate Function SendFn(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal wide As Integer) As IntPtr

    ' The delegates stay reachable here for as long as native code may call them.
    Private Shared ReadOnly Installed As New List(Of [Delegate])

    Private Shared Sub Install(ByVal name As String, ByVal fn As [Delegate])
        Installed.Add(fn)
        Win32Host_Set(name, Marshal.GetFunctionPointerForDelegate(fn))
    End Sub
#End Region

    ''' <summary>Installs the managed implementations of the exported functions and the source of
    ''' the keyboard, mouse and get-message hooks. Call it once at the program's start, on the
    ''' thread that runs the forms.</summary>
    Public Shared Sub Register()
        If Installed.Count > 0 Then Return
        Install("EnumChildWindows", New HHIFn(AddressOf EnumChildWindows))
        Install("GetAsyncKeyState", New IIFn(AddressOf GetAsyncKeyState))
        Install("PostMessage", New MsgIFn(AddressOf PostMessage))
        Install("SetWindowsHookEx", New SetHookFn(AddressOf SetWindowsHookEx))
        Install("UnhookWindowsHookEx", New HIFn(AddressOf UnhookWindowsHookEx))
        Install("CallNextHookEx", New NextHookFn(AddressOf CallNextHookEx))
        Install("SetClipboardViewer", New HHFn(AddressOf SetClipboardViewer))
        Install("ChangeClipboardChain", New HHI2Fn(AddressOf ChangeClipboardChain))
        Install("GetClassName", New ClassNameFn(AddressOf GetClassName))
        Install("FindWindow", New HHH2Fn(AddressOf FindWindow))
        Install("GetWindowRect", New HHI2Fn(AddressOf GetWindowRect))
        Install("GetClipBox", New HHI2Fn(AddressOf GetClipBox))
        Install("InitCommonControlsEx", New HIFn(AddressOf InitCommonControlsEx))
        Install("GetCurrentThreadId", New IFn(AddressOf GetCurrentThreadId))
        Install("SetConsoleCtrlHandler", New HIIFn(AddressOf SetConsoleCtrlHandler))
        Install("GetConsoleWindow", New HFn(AddressOf GetConsoleWindow))
        Install("SendMessage", New SendFn(AddressOf SendMessage))
        ' The hooks are fed from this application message filter, so they see only messages this
        ' process's loop dispatches. On Windows, a hook for all threads sees the whole desktop's
        ' input.
        Application.AddMessageFilter(New InputSource())
    End Sub

#Region "Windows and messages"
    Private Shared ReadOnly Swf As Reflection.Assembly = GetType(Control).Assembly
    Private Shared ReadOnly MsgType As Type = Swf.GetType("System.Windows.Forms.Msg")
    Private Shared ReadOnly XplatTypes As Type() = {GetType(IntPtr), MsgType, GetType(IntPtr), GetType(IntPtr)}
    Private Const AnyStatic As BindingFlags = BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
    Private Shared ReadOnly XplatSend As MethodInfo = Swf.GetType("System.Windows.Forms.XplatUI").GetMethod("SendMessage", AnyStatic, Nothing, XplatTypes, Nothing)
    Private Shared ReadOnly XplatPost As MethodInfo = Swf.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", AnyStatic, Nothing, XplatTypes, Nothing)
    Private Shared ReadOnly CreateParamsOf As PropertyInfo = GetType(Control).GetProperty("CreateParams", BindingFlags.Instance Or BindingFlags.NonPublic)

    ''' <summary>Sends a message to a window's WndProc through Mono's XplatUI.</summary>
    Private Shared Function Deliver(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Return CType(XplatSend.Invoke(Nothing, New Object() {hwnd, [Enum].ToObject(MsgType, msg), wParam, lParam}), IntPtr)
    End Function

    Private Shared Function PostMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Return If(CBool(XplatPost.Invoke(Nothing, New Object() {hwnd, [Enum].ToObject(MsgType, msg), wParam, lParam})), 1, 0)
    End Function

    Private Shared Function ClassNameOf(ByVal c As Control) As String
        Dim cp As CreateParams = CType(CreateParamsOf.GetValue(c, Nothing), CreateParams)
        If cp IsNot Nothing AndAlso Not String.IsNullOrEmpty(cp.ClassName) Then Return cp.ClassName
        ' With no class name in CreateParams, this stub gives the .NET type name. On Windows,
        ' every window has a registered class name.
        Return c.GetType().Name
    End Function

    Private Shared Function FromHandle(ByVal hwnd As IntPtr) As Control
        Dim c As Control = Control.FromHandle(hwnd)
        If c Is Nothing Then Win32Host_SetLastError(1400) ' ERROR_INVALID_WINDOW_HANDLE
        Return c
    End Function

    Private Shared Function EnumChildWindows(ByVal hParent As IntPtr, ByVal proc As IntPtr, ByVal lParam As IntPtr) As Integer
        ' A zero parent enumerates the top-level windows, as EnumWindows does.
        If hParent = IntPtr.Zero Then
            ' Only this process's open forms count as top-level windows here. EnumWindows on
            ' Windows lists every top-level window on the desktop.
            For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                If f.IsHandleCreated AndAlso Win32Host_CallEnum(proc, f.Handle, lParam) = 0 Then Exit For
            Next
            Return 1
        End If
        Dim parent As Control = FromHandle(hParent)
        If parent Is Nothing Then Return 0
        EnumDescendants(parent, proc, lParam)
        Return 1
    End Function

    ''' <summary>Visits each child and then its descendants; False once the callback answers 0.</summary>
    Private Shared Function EnumDescendants(ByVal parent As Control, ByVal proc As IntPtr, ByVal lParam As IntPtr) As Boolean
        For Each child As Control In New List(Of Control)(parent.Controls.Cast(Of Control)())
            If child.IsHandleCreated Then
                If Win32Host_CallEnum(proc, child.Handle, lParam) = 0 Then Return False
                If Not EnumDescendants(child, proc, lParam) Then Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function GetClassName(ByVal hwnd As IntPtr, ByVal buffer As IntPtr, ByVal maxCount As Integer) As Integer
        Dim c As Control = FromHandle(hwnd)
        If c Is Nothing OrElse maxCount < 1 Then Return 0
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(ClassNameOf(c))
        Dim n As Integer = Math.Min(bytes.Length, maxCount - 1)
        Marshal.Copy(bytes, 0, buffer, n)
        Marshal.WriteByte(buffer, n, 0)
        Return n
    End Function

    Private Shared Function FindWindow(ByVal className As IntPtr, ByVal windowName As IntPtr) As IntPtr
        ' A null string matches any class or title; class names compare without case.
        Dim cls As String = If(className = IntPtr.Zero, Nothing, Marshal.PtrToStringAnsi(className))
        Dim title As String = If(windowName = IntPtr.Zero, Nothing, Marshal.PtrToStringAnsi(windowName))
        ' Searches only this process's open forms, where FindWindow on Windows searches all
        ' top-level windows.
        For Each f As Form In Application.OpenForms
            If f.IsHandleCreated AndAlso (cls Is Nothing OrElse String.Equals(ClassNameOf(f), cls, StringComparison.OrdinalIgnoreCase)) _
                AndAlso (title Is Nothing OrElse f.Text = title) Then Return f.Handle
        Next
        Return IntPtr.Zero
    End Function

    Private Shared Sub WriteRect(ByVal rect As IntPtr, ByVal r As Rectangle)
        Marshal.WriteInt32(rect, 0, r.Left)
        Marshal.WriteInt32(rect, 4, r.Top)
        Marshal.WriteInt32(rect, 8, r.Right)
        Marshal.WriteInt32(rect, 12, r.Bottom)
    End Sub

    ''' <summary>The window's bounds in screen coordinates.</summary>
    Private Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByVal rect As IntPtr) As Integer
        Dim c As Control = FromHandle(hwnd)
        If c Is Nothing Then Return 0
        WriteRect(rect, If(c.Parent Is Nothing, c.Bounds, c.Parent.RectangleToScreen(c.Bounds)))
        Return 1
    End Function

    ''' <summary>A GDI+ device context gives its visible clip bounds; a window handle is no device
    ''' context. Answers SIMPLEREGION (2), NULLREGION (1) or ERROR (0).</summary>
    Private Shared Function GetClipBox(ByVal hdc As IntPtr, ByVal rect As IntPtr) As Integer
        Dim r As Rectangle
        If Control.FromHandle(hdc) IsNot Nothing Then Return 0
        Try
            Using g As Graphics = Graphics.FromHdc(hdc)
                r = Rectangle.Round(g.VisibleClipBounds)
            End Using
        Catch ex As Exception
            Return 0
        End Try
        WriteRect(rect, r)
        Return If(r.Width > 0 AndAlso r.Height > 0, 2, 1)
    End Function

    ''' <summary>Mono's windows need no class registration: a well-formed INITCOMMONCONTROLSEX
    ''' (dwSize 8) answers TRUE.</summary>
    Private Shared Function InitCommonControlsEx(ByVal icc As IntPtr) As Integer
        ' The dwICC field is never read: a dwSize of 8 succeeds whatever classes are asked for,
        ' and nothing is registered.
        Return If(icc <> IntPtr.Zero AndAlso Marshal.ReadInt32(icc) = 8, 1, 0)
    End Function

    Private Shared Function GetCurrentThreadId() As Integer
        ' Answers the managed thread id, not the operating-system thread id that Windows gives. A
        ' hook set for one thread therefore matches only ids taken from this function.
        Return Threading.Thread.CurrentThread.ManagedThreadId
    End Function
#End Region

#Region "Animate control (SysAnimate32)"
    Private Const ACM_OPENA As Integer = &H464, ACM_PLAY As Integer = &H465, ACM_STOP As Integer = &H466, ACM_OPENW As Integer = &H467
    Private Const ACN_START As Integer = 1, ACN_STOP As Integer = 2, ACS_AUTOPLAY As Integer = 4
    Private Const WM_REFLECT_COMMAND As Integer = &H2111

    Private Class Clip
        Public Frames As Integer
        Public MicroSecPerFrame As Integer
        Public Timer As Timer
    End Class
    Private Shared ReadOnly Clips As New Dictionary(Of IntPtr, Clip)

    ''' <summary>SendMessage and SendMessageA pass an 8-bit string (wide = 0), SendMessageW a
    ''' UTF-16 one. ACM_* messages to a SysAnimate32 window work the clip; any other message goes
    ''' to the window's WndProc.</summary>
    Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal wide As Integer) As IntPtr
        Dim c As Control = Control.FromHandle(hwnd)
        If c IsNot Nothing AndAlso String.Equals(ClassNameOf(c), "SysAnimate32", StringComparison.OrdinalIgnoreCase) Then
            Select Case msg
                Case ACM_OPENA, ACM_OPENW
                    CloseClip(hwnd)
                    If lParam = IntPtr.Zero Then Return New IntPtr(1)
                    ' lParam is always read as a file path. Windows also accepts a resource name
                    ' or resource id there.
                    Dim clip As Clip = ReadAvi(If(wide <> 0, Marshal.PtrToStringUni(lParam), Marshal.PtrToStringAnsi(lParam)))
                    If clip Is Nothing Then Return IntPtr.Zero
                    Clips(hwnd) = clip
                    If (CType(CreateParamsOf.GetValue(c, Nothing), CreateParams).Style And ACS_AUTOPLAY) <> 0 Then Play(hwnd, -1, &HFFFF0000)
                    Return New IntPtr(1)
                Case ACM_PLAY
                    Return New IntPtr(If(Play(hwnd, wParam.ToInt32(), lParam.ToInt32()), 1, 0))
                Case ACM_STOP
                    If Not Clips.ContainsKey(hwnd) Then Return IntPtr.Zero
                    StopTimer(Clips(hwnd))
                    Notify(hwnd, ACN_STOP)
                    Return New IntPtr(1)
            End Select
        End If
        Return Deliver(hwnd, msg, wParam, lParam)
    End Function

    ''' <summary>Reads the avih header of a RIFF 'AVI ' file; Nothing when the file is not a
    ''' readable AVI.</summary>
    Private Shared Function ReadAvi(ByVal path As String) As Clip
        Try
            Using r As New BinaryReader(File.OpenRead(path))
                If Encoding.ASCII.GetString(r.ReadBytes(4)) <> "RIFF" Then Return Nothing
                r.ReadInt32()
                If Encoding.ASCII.GetString(r.ReadBytes(4)) <> "AVI " Then Return Nothing
                Do While r.BaseStream.Position + 8 <= r.BaseStream.Length
                    Dim id As String = Encoding.ASCII.GetString(r.ReadBytes(4))
                    Dim size As Integer = r.ReadInt32()
                    If id = "LIST" Then
                        ' Steps into the header list, over any other list.
                        If Encoding.ASCII.GetString(r.ReadBytes(4)) <> "hdrl" Then r.BaseStream.Seek(size - 4 + (size And 1), SeekOrigin.Current)
                    ElseIf id = "avih" AndAlso size >= 40 Then
                        ' Only the frame time and frame count are taken. No frame is ever drawn,
                        ' unlike the Windows animation control, which paints the clip.
                        Dim clip As New Clip With {.MicroSecPerFrame = r.ReadInt32()}
                        r.ReadBytes(12)
                        clip.Frames = r.ReadInt32()
                        Return clip
                    Else
                        r.BaseStream.Seek(size + (size And 1), SeekOrigin.Current)
                    End If
                Loop
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>Plays frames LOWORD(frames) to HIWORD(frames) (&amp;HFFFF: the last), repeats times
    ''' (-1: without end); ACN_STOP follows once they have played at the clip's frame rate.</summary>
    Private Shared Function Play(ByVal hwnd As IntPtr, ByVal repeats As Integer, ByVal frames As Integer) As Boolean
        If Not Clips.ContainsKey(hwnd) Then Return False
        Dim clip As Clip = Clips(hwnd)
        Dim first As Integer = frames And &HFFFF, last As Integer = (frames >> 16) And &HFFFF
        If last = &HFFFF Then last = clip.Frames - 1
        If first > last OrElse last >= clip.Frames Then Return False
        StopTimer(clip)
        Notify(hwnd, ACN_START)
        If repeats >= 0 Then
            Dim ms As Long = CLng(last - first + 1) * clip.MicroSecPerFrame * repeats \ 1000
            clip.Timer = New Timer With {.Interval = CInt(Math.Max(1, Math.Min(Integer.MaxValue, ms)))}
            AddHandler clip.Timer.Tick, Sub()
                                            StopTimer(clip)
                                            Notify(hwnd, ACN_STOP)
                                        End Sub
            clip.Timer.Start()
        End If
        Return True
    End Function

    Private Shared Sub StopTimer(ByVal clip As Clip)
        If clip.Timer Is Nothing Then Return
        clip.Timer.Dispose()
        clip.Timer = Nothing
    End Sub

    Private Shared Sub CloseClip(ByVal hwnd As IntPtr)
        If Not Clips.ContainsKey(hwnd) Then Return
        StopTimer(Clips(hwnd))
        Clips.Remove(hwnd)
    End Sub

    ''' <summary>Delivers the notification as the reflected WM_COMMAND WinForms would pass the
    ''' control: HIWORD(wParam) the code, LOWORD the control's id (its handle), lParam its handle.</summary>
    Private Shared Sub Notify(ByVal hwnd As IntPtr, ByVal code As Integer)
        Deliver(hwnd, WM_REFLECT_COMMAND, New IntPtr((CLng(code) << 16) Or (hwnd.ToInt64() And &HFFFF)), hwnd)
    End Sub
#End Region

#Region "Hooks"
    Private Class Hook
        Public Type As Integer
        Public Proc As IntPtr
        Public ThreadId As Integer
        Public Handle As IntPtr
    End Class
    ' Newest first, as Windows calls a chain.
    Private Shared ReadOnly Hooks As New List(Of Hook)
    Private Shared lastHook As Integer = &H10000

    Private Shared Function SetWindowsHookEx(ByVal idHook As Integer, ByVal proc As IntPtr, ByVal hMod As IntPtr, ByVal threadId As Integer) As IntPtr
        If idHook < -1 OrElse idHook > 14 Then Win32Host_SetLastError(1426) : Return IntPtr.Zero ' ERROR_INVALID_HOOK_FILTER
        If proc = IntPtr.Zero Then Win32Host_SetLastError(1427) : Return IntPtr.Zero ' ERROR_INVALID_FILTER_PROC
        lastHook += 1
        ' hMod is ignored, where Windows needs it for a hook on all threads. The hook only ever
        ' runs in this process.
        Dim h As New Hook With {.Type = idHook, .Proc = proc, .ThreadId = threadId, .Handle = New IntPtr(lastHook)}
        Hooks.Insert(0, h)
        Return h.Handle
    End Function

    Private Shared Function UnhookWindowsHookEx(ByVal hhk As IntPtr) As Integer
        Dim i As Integer = Hooks.FindIndex(Function(h) h.Handle = hhk)
        If i < 0 Then Win32Host_SetLastError(1404) : Return 0 ' ERROR_INVALID_HOOK_HANDLE
        Hooks.RemoveAt(i)
        Return 1
    End Function

    Private Shared Function CallNextHookEx(ByVal hhk As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Dim i As Integer = Hooks.FindIndex(Function(h) h.Handle = hhk)
        ' Windows ignores hhk and passes the call on; here an unknown handle ends the chain with
        ' 0.
        If i < 0 Then Return IntPtr.Zero
        Return New IntPtr(CallChain(Hooks(i).Type, i + 1, code, wParam, lParam))
    End Function

    ''' <summary>Calls the first hook of the type, from the given place in the chain, installed for
    ''' all threads or this one; 0 when there is none.</summary>
    Private Shared Function CallChain(ByVal hookType As Integer, ByVal start As Integer, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim thread As Integer = GetCurrentThreadId()
        For i As Integer = start To Hooks.Count - 1
            Dim h As Hook = Hooks(i)
            If h.Type = hookType AndAlso (h.ThreadId = 0 OrElse h.ThreadId = thread) Then Return Win32Host_CallHook(h.Proc, code, wParam, lParam)
        Next
        Return 0
    End Function

    ''' <summary>Stands for the system: calls the chain of hooks of the given type (WH_CBT,
    ''' WH_SHELL, WH_DEBUG, WH_CALLWNDPROC, ... which Mono gives no source for) with the given
    ''' arguments, and answers what the chain answers.</summary>
    Public Shared Function FireHook(ByVal hookType As Integer, ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Return CallChain(hookType, 0, code, wParam, lParam)
    End Function

    Private Const WH_KEYBOARD As Integer = 2, WH_GETMESSAGE As Integer = 3, WH_MOUSE As Integer = 7
    Private Shared ReadOnly KeysDown As New HashSet(Of Integer)
    Private Shared ReadOnly KeysPressed As New HashSet(Of Integer)

    ''' <summary>Calls the keyboard, mouse and get-message hooks for the messages Mono's loop
    ''' dispatches, and follows the keys' state for GetAsyncKeyState.</summary>
    Private Class InputSource
        Implements IMessageFilter

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim msg As Integer = m.Msg
            If msg = &H100 OrElse msg = &H101 OrElse msg = &H104 OrElse msg = &H105 Then ' WM_(SYS)KEYDOWN/UP
                Dim up As Boolean = (msg And 1) = 1
                Dim vk As Integer = m.WParam.ToInt32()
                If up Then
                    KeysDown.Remove(vk)
                ElseIf KeysDown.Add(vk) Then
                    KeysPressed.Add(vk)
                End If
                ' Bit 31 (transition) and bit 30 (previous state) are set on key up.
                Dim flags As Integer = (m.LParam.ToInt32() And &H3FFFFFFF) Or If(up, &HC0000000, 0)
                If CallChain(WH_KEYBOARD, 0, 0, m.WParam, New IntPtr(flags)) <> 0 Then Return True
            ElseIf msg >= &H200 AndAlso msg <= &H20E AndAlso HasHook(WH_MOUSE) Then
                ' MOUSEHOOKSTRUCT: pt (screen), hwnd, wHitTestCode (HTCLIENT), dwExtraInfo.
                Dim pt As Point = Control.MousePosition
                Dim c As Control = Control.FromHandle(m.HWnd)
                If c IsNot Nothing AndAlso msg <> &H20A AndAlso msg <> &H20E Then
                    Dim lp As Integer = m.LParam.ToInt32()
                    pt = c.PointToScreen(New Point((lp << 16) >> 16, lp >> 16))
                End If
                Dim mhs As IntPtr = Marshal.AllocHGlobal(32)
                Try
                    Marshal.WriteInt32(mhs, 0, pt.X)
                    Marshal.WriteInt32(mhs, 4, pt.Y)
                    Marshal.WriteIntPtr(mhs, 8, m.HWnd)
                    ' wHitTestCode is always HTCLIENT and dwExtraInfo always 0, where Windows
                    ' gives the real hit-test result.
                    Marshal.WriteInt64(mhs, 16, 1)
                    Marshal.WriteInt64(mhs, 24, 0)
                    If CallChain(WH_MOUSE, 0, 0, New IntPtr(msg), mhs) <> 0 Then Return True
                Finally
                    Marshal.FreeHGlobal(mhs)
                End Try
            End If
            If HasHook(WH_GETMESSAGE) Then
                ' MSG: hwnd, message, wParam, lParam, time, pt; the hooks may change it.
                Dim pmsg As IntPtr = Marshal.AllocHGlobal(48)
                Try
                    Marshal.WriteIntPtr(pmsg, 0, m.HWnd)
                    Marshal.WriteInt64(pmsg, 8, msg)
                    Marshal.WriteIntPtr(pmsg, 16, m.WParam)
                    Marshal.WriteIntPtr(pmsg, 24, m.LParam)
                    Marshal.WriteInt32(pmsg, 32, Environment.TickCount)
                    Marshal.WriteInt32(pmsg, 36, Control.MousePosition.X)
                    Marshal.WriteInt32(pmsg, 40, Control.MousePosition.Y)
                    Marshal.WriteInt32(pmsg, 44, 0)
                    ' wParam is always PM_REMOVE. Windows passes PM_NOREMOVE when a message is
                    ' peeked without being removed.
                    CallChain(WH_GETMESSAGE, 0, 0, New IntPtr(1), pmsg) ' PM_REMOVE
                    m.Msg = Marshal.ReadInt32(pmsg, 8)
                    m.WParam = Marshal.ReadIntPtr(pmsg, 16)
                    m.LParam = Marshal.ReadIntPtr(pmsg, 24)
                Finally
                    Marshal.FreeHGlobal(pmsg)
                End Try
            End If
            Return False
        End Function

        Private Shared Function HasHook(ByVal hookType As Integer) As Boolean
            Return Hooks.Exists(Function(h) h.Type = hookType)
        End Function
    End Class

    ''' <summary>Bit 15: the key or button is down now; bit 0: it went down since the last
    ''' call.</summary>
    Private Shared Function GetAsyncKeyState(ByVal vKey As Integer) As Integer
        Dim down As Boolean
        Select Case vKey
            Case 1 : down = (Control.MouseButtons And MouseButtons.Left) <> 0
            Case 2 : down = (Control.MouseButtons And MouseButtons.Right) <> 0
            Case 4 : down = (Control.MouseButtons And MouseButtons.Middle) <> 0
            Case 5 : down = (Control.MouseButtons And MouseButtons.XButton1) <> 0
            Case 6 : down = (Control.MouseButtons And MouseButtons.XButton2) <> 0
            ' A left or right Shift, Ctrl or Alt code answers for either key, where Windows tells
            ' them apart. Mouse buttons never set bit 0, because KeysPressed only takes codes from
            ' key messages.
            Case 16, &HA0, &HA1 : down = (Control.ModifierKeys And Keys.Shift) <> 0
            Case 17, &HA2, &HA3 : down = (Control.ModifierKeys And Keys.Control) <> 0
            Case 18, &HA4, &HA5 : down = (Control.ModifierKeys And Keys.Alt) <> 0
            ' Other keys are known only from key messages this process's loop sees, unlike
            ' Windows, which reports the global keyboard state.
            Case Else : down = KeysDown.Contains(vKey)
        End Select
        Return If(down, &H8000, 0) Or If(KeysPressed.Remove(vKey), 1, 0)
    End Function
#End Region

#Region "Clipboard viewer chain"
    Private Const WM_DRAWCLIPBOARD As Integer = &H308, WM_CHANGECBCHAIN As Integer = &H30D
    ' The first viewer first.
    Private Shared ReadOnly Viewers As New List(Of IntPtr)
    Private Shared clipboardWatch As Timer
    Private Shared clipboardSeen As String

    Private Shared Function SetClipboardViewer(ByVal hwnd As IntPtr) As IntPtr
        Dim previous As IntPtr = If(Viewers.Count > 0, Viewers(0), IntPtr.Zero)
        Viewers.Remove(hwnd)
        Viewers.Insert(0, hwnd)
        If clipboardWatch Is Nothing Then
            clipboardSeen = ClipboardContent()
            ' Polls every 250 ms and compares formats and text. A change that leaves both the same
            ' sends no WM_DRAWCLIPBOARD, and changes between ticks fold into one, where Windows
            ' notifies on each change.
            clipboardWatch = New Timer With {.Interval = 250}
            AddHandler clipboardWatch.Tick, AddressOf WatchClipboard
            clipboardWatch.Start()
        End If
        Return previous
    End Function

    Private Shared Function ChangeClipboardChain(ByVal hwndRemove As IntPtr, ByVal hwndNext As IntPtr) As Integer
        If Not Viewers.Remove(hwndRemove) Then Return 0
        If Viewers.Count > 0 Then Deliver(Viewers(0), WM_CHANGECBCHAIN, hwndRemove, hwndNext)
        Return 1
    End Function

    ''' <summary>What the clipboard holds: its formats and its text.</summary>
    Private Shared Function ClipboardContent() As String
        Dim data As IDataObject = Clipboard.GetDataObject()
        If data Is Nothing Then Return String.Empty
        Dim formats As String = String.Join(",", data.GetFormats())
        If data.GetDataPresent(DataFormats.UnicodeText) Then Return formats & ":" & CStr(data.GetData(DataFormats.UnicodeText))
        Return formats
    End Function

    Private Shared Sub WatchClipboard(ByVal sender As Object, ByVal e As EventArgs)
        If Viewers.Count = 0 Then Return
        Dim content As String = ClipboardContent()
        If content = clipboardSeen Then Return
        clipboardSeen = content
        Deliver(Viewers(0), WM_DRAWCLIPBOARD, IntPtr.Zero, IntPtr.Zero)
    End Sub
#End Region

#Region "Console"
    ' In the order added; Windows calls the last added first.
    Private Shared ReadOnly CtrlHandlers As New List(Of IntPtr)
    Private Shared ignoreCtrlC As Boolean
    Private Shared ReadOnly Dispatch As IIFn = AddressOf DispatchCtrl

    Private Shared Function SetConsoleCtrlHandler(ByVal handler As IntPtr, ByVal add As Integer) As Integer
        SyncLock CtrlHandlers
            If handler = IntPtr.Zero Then
                ignoreCtrlC = add <> 0
            ElseIf add <> 0 Then
                CtrlHandlers.Add(handler)
            ElseIf Not CtrlHandlers.Remove(handler) Then
                Win32Host_SetLastError(87) ' ERROR_INVALID_PARAMETER
                Return 0
            End If
        End SyncLock
        Return Win32Host_WatchConsole(Marshal.GetFunctionPointerForDelegate(Dispatch))
    End Function

    ''' <summary>Called on a thread of its own for Ctrl+C (0) or Ctrl+Break (1); nonzero when a
    ''' handler took it.</summary>
    Private Shared Function DispatchCtrl(ByVal ctrlType As Integer) As Integer
        Dim handlers As IntPtr()
        SyncLock CtrlHandlers
            If ctrlType = 0 AndAlso ignoreCtrlC Then Return 1
            handlers = CtrlHandlers.ToArray()
        End SyncLock
        For i As Integer = handlers.Length - 1 To 0 Step -1
            If Win32Host_CallCtrl(handlers(i), ctrlType) <> 0 Then Return 1
        Next
        Return 0
    End Function

    Private Shared terminal As FileStream

    ''' <summary>The process's terminal (/dev/tty) while it has one, else zero.</summary>
    Private Shared Function GetConsoleWindow() As IntPtr
        Try
            Using New FileStream("/dev/tty", FileMode.Open, FileAccess.ReadWrite)
            End Using
            If terminal Is Nothing Then terminal = New FileStream("/dev/tty", FileMode.Open, FileAccess.ReadWrite)
            ' Answers the handle of an open /dev/tty file, not a window. Windows gives the console
            ' window's handle.
            Return terminal.SafeFileHandle.DangerousGetHandle()
        Catch ex As Exception
            Return IntPtr.Zero
        End Try
    End Function
#End Region

End Class
