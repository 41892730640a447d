' Installs a Windows hook of a chosen type on the calling thread and turns each hook notification
' into a .NET event that handlers can inspect and, for every type except the shell hook, suppress.
' The constructor registers the private HookCallback through SetWindowsHookEx and keeps the
' delegate in a field; Dispose removes the hook. HookCallback uses the stored hook type to decide
' how to read lParam, which event to raise, and whether to return a blocking value or pass the
' call on with CallNextHookEx. The Enabled flag pauses event raising without removing the hook.
Option Explicit On 
Option Strict On

Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Brarevia.NetSubclass.Utils

Namespace Brarevia.NetSubclass
    ''' <summary>
    ''' One instance owns exactly one hook handle, installed in the constructor and released in
    ''' Dispose, so callers should dispose it when done.
    ''' </summary>
    Public Class HookWindows
        Implements IDisposable

        Public Enum PM_GETMESSAGEPROC
            PM_NOREMOVE = &H0
            PM_REMOVE = &H1
        End Enum

        ''' <summary>
        ''' Values are the Win32 hook identifiers and are passed unchanged to SetWindowsHookEx; the
        ''' same value later selects the branch in HookCallback.
        ''' </summary>
        Public Enum HookTypeEnum
            WH_KEYBOARD = 2
            WH_GETMESSAGE = 3
            WH_CALLWNDPROC = 4
            WH_CBT = 5
            WH_MOUSE = 7
            WH_DEBUG = 9
            WH_SHELL = 10
            WH_FOREGROUNDIDLE = 11
            WH_CALLWNDPROCRET = 12
        End Enum

        ''' <summary>
        ''' Derived in the keyboard branch from bit 31 of lParam, which is set while a key is being
        ''' released.
        ''' </summary>
        Public Enum KeyStateEnum
            KeyDown = 0
            KeyUp = 1
        End Enum

        ''' <summary>
        ''' These match the nCode values a CBT hook receives; HookCallback passes nCode unchanged to
        ''' WHCBT, so handlers compare it against these.
        ''' </summary>
        Public Enum HCBT_ENUM
            HCBT_MOVESIZE = 0
            HCBT_MINMAX = 1
            HCBT_QS = 2
            HCBT_CREATEWND = 3
            HCBT_DESTROYWND = 4
            HCBT_ACTIVATE = 5
            HCBT_CLICKSKIPPED = 6
            HCBT_KEYSKIPPED = 7
            HCBT_SYSCOMMAND = 8
            HCBT_SETFOCUS = 9
        End Enum

        ''' <summary>
        ''' Shell notification codes arrive as nCode in WHSHELL; the last two combine the 0x8000
        ''' flag with a base code, so HSHELL_FLASH is 0x8000 Or 6 = 0x8006.
        ''' </summary>
        Public Enum HSHELL
            HSHELL_WINDOWCREATED = 1
            HSHELL_WINDOWDESTROYED = 2
            HSHELL_ACTIVATESHELLWINDOW = 3
            HSHELL_WINDOWACTIVATED = 4
            HSHELL_GETMINRECT = 5
            HSHELL_REDRAW = 6
            HSHELL_TASKMAN = 7
            HSHELL_LANGUAGE = 8
            HSHELL_SYSMENU = 9
            HSHELL_ENDTASK = 10
            HSHELL_ACCESSIBILITYSTATE = 11
            HSHELL_APPCOMMAND = 12
            HSHELL_WINDOWREPLACED = 13
            HSHELL_WINDOWREPLACING = 14
            HSHELL_RUDEAPPACTIVATED = (&H8000 Or HSHELL_WINDOWACTIVATED)
            HSHELL_FLASH = (&H8000 Or HSHELL_REDRAW)
        End Enum

#Region "Private members"

        ''' <summary>
        ''' The delegate is held in a field so the garbage collector keeps it alive while Windows
        ''' still holds the function pointer made from it.
        ''' </summary>
        <MarshalAs(UnmanagedType.FunctionPtr)> Private delCallback As HookProc = Nothing
        ''' <summary>
        ''' Zero means no hook is installed; Installed and Dispose both test this.
        ''' </summary>
        Private lHHook As IntPtr = IntPtr.Zero

        Private htHookType As HookTypeEnum
        ''' <summary>
        ''' Starts True, so events are raised as soon as the constructor returns.
        ''' </summary>
        Private bEnabled As Boolean = True

#End Region

#Region "Constructor/dispose"

        Public Sub New(ByVal eHookType As HookTypeEnum)
            License.EnsureLicensed()

            htHookType = eHookType
            delCallback = AddressOf HookCallback

            ' A zero module handle together with the current thread id installs a thread-local
            ' hook, so the callback runs on this same thread.
            lHHook = SetWindowsHookEx(htHookType, delCallback, IntPtr.Zero, GetThreadID())

            If lHHook.Equals(IntPtr.Zero) Then
                Dim iErr As Integer = Marshal.GetLastWin32Error()

                ' When no Win32 error code is recorded, a plain Exception is thrown instead of a
                ' Win32Exception, so construction fails either way and no half-built object is
                ' returned.
                If iErr = 0 Then
                    Throw New Exception("Failed to install windows hook.")
                Else
                    Throw New Win32Exception(iErr)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Calling Dispose again is harmless, because the handle is zeroed after the first unhook
        ''' and the second call skips UnhookWindowsHookEx.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not delCallback Is Nothing Then
                delCallback = Nothing
            End If
            If lHHook <> IntPtr.Zero Then
                UnhookWindowsHookEx(lHHook)
                lHHook = IntPtr.Zero
            End If

            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Callback function"

        Private Function GetThreadID() As Integer
            Return GetCurrentThreadId()
        End Function

        <DebuggerStepThrough()> _
        Private Function HookCallback(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            ' The hook contract requires negative codes to go straight to the next hook; a
            ' disabled instance forwards every call the same way.
            If nCode < 0 OrElse Not bEnabled Then
                Return CallNextHookEx(lHHook, nCode, wParam, lParam)
            End If

            Dim bHandled As Boolean = False

            Select Case htHookType
                Case HookTypeEnum.WH_CALLWNDPROC
                    ' lParam is copied into a managed record; setting Discard returns 0 without
                    ' calling the next hook, so later hooks in the chain never see the call.
                    Dim oCWP As HookMessageRecord = DirectCast(Marshal.PtrToStructure(lParam, GetType(HookMessageRecord)), HookMessageRecord)
                    RaiseEvent WHCALLWNDPROC(oCWP.Hwnd, oCWP.Message, oCWP.WParam, oCWP.LParam, bHandled)
                    If bHandled Then
                        Return 0
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_CALLWNDPROCRET
                    Dim oCWPR As HookEventRecord = DirectCast(Marshal.PtrToStructure(lParam, GetType(HookEventRecord)), HookEventRecord)
                    RaiseEvent WHCALLWNDPROCRET(oCWPR.Hwnd, oCWPR.Message, oCWPR.WParam, oCWPR.LParam, oCWPR.Result, bHandled)
                    If bHandled Then
                        Return 0
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                ' For a CBT hook a nonzero return blocks the pending operation, for example
                ' returning 1 with HCBT_CREATEWND stops the window from being created.
                Case HookTypeEnum.WH_CBT
                    RaiseEvent WHCBT(nCode, wParam, lParam, bHandled)
                    If bHandled Then
                        Return 1
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_DEBUG
                    Dim oD As HookChainRecord = DirectCast(Marshal.PtrToStructure(lParam, GetType(HookChainRecord)), HookChainRecord)
                    RaiseEvent WHDEBUG(oD.ThreadId, oD.InstallerThreadId, oD.WParam, oD.LParam, oD.Code, bHandled)
                    If bHandled Then
                        Return 1
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_FOREGROUNDIDLE
                    RaiseEvent WHFOREGROUNDIDLE(bHandled)
                    If bHandled Then
                        Return 0
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_GETMESSAGE
                    ' The event takes the message fields ByRef, so handlers can change them in the
                    ' local copy oMSG.
                    Dim oMSG As ExtendedHookRecord = DirectCast(Marshal.PtrToStructure(lParam, GetType(ExtendedHookRecord)), ExtendedHookRecord)
                    RaiseEvent WHGETMESSAGE(oMSG.Hwnd, oMSG.Message, oMSG.WParam, oMSG.LParam, oMSG.Time, oMSG.Point.X, oMSG.Point.Y, bHandled)
                    If bHandled Then
                        Return 0
                    Else
                        ' Writing the copy back to lParam is what makes handler edits reach the
                        ' real message; it happens only on the non-discard path.
                        Marshal.StructureToPtr(oMSG, lParam, True)
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_SHELL
                    ' No Discard parameter here: shell notifications are always forwarded after
                    ' the event.
                    RaiseEvent WHSHELL(nCode, wParam, lParam)
                    Return CallNextHookEx(lHHook, nCode, wParam, lParam)

                Case HookTypeEnum.WH_KEYBOARD
                    ' Only code 0 (a key action) raises the event; any other non-negative code is
                    ' forwarded without one.
                    If nCode = 0 Then
                        Dim keyData As Keys = CType(wParam.ToInt32(), Keys)
                        ' The high bit 0x8000 of GetAsyncKeyState means the key is down now; for
                        ' example pressing S with Ctrl held gives Keys.S Or Keys.Control.
                        If (GetAsyncKeyState(Keys.Menu) And &H8000) <> 0 Then
                            keyData = keyData Or Keys.Alt
                        End If
                        If (GetAsyncKeyState(Keys.ControlKey) And &H8000) <> 0 Then
                            keyData = keyData Or Keys.Control
                        End If
                        If (GetAsyncKeyState(Keys.ShiftKey) And &H8000) <> 0 Then
                            keyData = keyData Or Keys.Shift
                        End If
                        Dim e As New KeyEventArgs(keyData)

                        Dim ksKeyState As KeyStateEnum
                        ' Bit 31 of lParam is the transition flag: an lParam of &HC01F0001 has it
                        ' set and yields KeyUp, while &H001F0001 yields KeyDown.
                        If (lParam.ToInt64() And &H80000000L) = &H80000000L Then
                            ksKeyState = KeyStateEnum.KeyUp
                        Else
                            ksKeyState = KeyStateEnum.KeyDown
                        End If

                        RaiseEvent WHKEYBOARD(ksKeyState, e)
                        ' Handlers suppress the keystroke through KeyEventArgs.Handled instead of
                        ' a Discard flag; returning 1 keeps it from the target window.
                        If e.Handled Then
                            Return 1
                        Else
                            Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                        End If
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                Case HookTypeEnum.WH_MOUSE
                    If nCode >= 0 Then
                        Dim oMSHOOK As HookMouseRecord = DirectCast(Marshal.PtrToStructure(lParam, GetType(HookMouseRecord)), HookMouseRecord)
                        ' For a mouse hook wParam is the mouse message id, which is passed on as
                        ' the Message argument.
                        RaiseEvent WHMOUSE(oMSHOOK.Hwnd, wParam.ToInt32(), oMSHOOK.Point.X, oMSHOOK.Point.Y, oMSHOOK.HitTestCode, oMSHOOK.ExtraInfo, bHandled)
                        If bHandled Then
                            Return 1
                        Else
                            Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                        End If
                    Else
                        Return CallNextHookEx(lHHook, nCode, wParam, lParam)
                    End If

                ' Hook types not handled above raise no event and are simply forwarded.
                Case Else
                    Return CallNextHookEx(lHHook, nCode, wParam, lParam)

            End Select

        End Function

#End Region

#Region "Callback events"

        Public Event WHCALLWNDPROC(ByVal hWnd As IntPtr, ByVal Message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef Discard As Boolean)

        Public Event WHCALLWNDPROCRET(ByVal hWnd As IntPtr, ByVal Message As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal lResult As Integer, ByRef Discard As Boolean)

        Public Event WHCBT(ByVal Code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef Discard As Boolean)

        Public Event WHDEBUG(ByVal idThread As IntPtr, ByVal idThreadInstaller As IntPtr, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal Code As Integer, ByRef Discard As Boolean)

        Public Event WHFOREGROUNDIDLE(ByRef Discard As Boolean)

        ''' <summary>
        ''' Every parameter except hWnd is ByRef; changes are copied back to the queued message
        ''' unless Discard is set.
        ''' </summary>
        Public Event WHGETMESSAGE(ByVal hWnd As IntPtr, ByRef Message As Integer, ByRef wParam As IntPtr, ByRef lParam As IntPtr, ByRef iTime As Integer, ByRef X As Integer, ByRef Y As Integer, ByRef Discard As Boolean)

        Public Event WHSHELL(ByVal Code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr)

        ''' <summary>
        ''' KeyEventArgs carries both the key with its modifier flags and the Handled flag read back
        ''' after the event.
        ''' </summary>
        Public Event WHKEYBOARD(ByVal KeyState As KeyStateEnum, ByVal e As KeyEventArgs)

        Public Event WHMOUSE(ByVal hWnd As IntPtr, ByVal Message As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal HitTestCode As Integer, ByVal ExtraInfo As Integer, ByRef Discard As Boolean)

#End Region

#Region "Properties"

        Public ReadOnly Property HookType() As HookTypeEnum
            Get
                Return htHookType
            End Get
        End Property

        ''' <summary>
        ''' The constructor throws when installation fails, so this is True from construction until
        ''' Dispose clears the handle.
        ''' </summary>
        Public ReadOnly Property Installed() As Boolean
            Get
                Return Not lHHook.Equals(IntPtr.Zero)
            End Get
        End Property

        ''' <summary>
        ''' Turning this off leaves the hook installed; Windows still calls HookCallback, which then
        ''' only forwards each call.
        ''' </summary>
        Public Property Enabled() As Boolean
            Get
                Return bEnabled
            End Get
            Set(ByVal Value As Boolean)
                bEnabled = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
