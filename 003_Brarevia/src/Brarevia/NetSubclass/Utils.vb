' Collects the Win32 message and hook constants, the user32 and kernel32 declarations and small
' helpers for the subclassing code, with WmNull also serving as the message SubclassWindow posts
' to carry deferred values. The window enumeration helpers pass a shared callback to
' EnumChildWindows and return results through shared fields, which each call resets before
' enumerating. The structures at the end mirror native layouts field by field for marshalling.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.InteropServices


Namespace Brarevia.NetSubclass
''' <summary>
''' Under Code Access Security this attribute removes the runtime permission check on each native
''' call declared in this class.
''' </summary>
<System.Security.SuppressUnmanagedCodeSecurity()> _
Public Class Utils

#Region "Windows Constants"
    ''' <summary>
    ''' WmNull is zero, and a default window procedure ignores WM_NULL, so SubclassWindow can post
    ''' it as a carrier without side effects on windows that do not intercept it.
    ''' </summary>
    Friend Const WhJournalRecord As Integer = 0
    Friend Const WmNull As Integer = 0
    Friend Const WmDrawClipboard As Integer = 776
    Friend Const WmChangeCbChain As Integer = 781
    Friend Const WhMouse As Integer = 7
    Friend Const WhMouseLl As Integer = 14
    Friend Const WmMouseMove As Integer = 512
    Friend Const WmLButtonDown As Integer = 513
    Friend Const WmLButtonUp As Integer = 514
    Friend Const WmLButtonDoubleClick As Integer = 515
    Friend Const WmRButtonDown As Integer = 516
    Friend Const WmRButtonUp As Integer = 517
    Friend Const WmRButtonDoubleClick As Integer = 518
    Friend Const WmMButtonDown As Integer = 519
    Friend Const WmMButtonUp As Integer = 520
    Friend Const WmMButtonDoubleClick As Integer = 521
    Friend Const WmMouseWheel As Integer = 522
    Friend Const WmMouseHWheel As Integer = 526
    Friend Const WmXButtonDown As Integer = 523
    Friend Const WmXButtonUp As Integer = 524
    Friend Const WmXButtonDoubleClick As Integer = 525
    Friend Const KeyStateFlag171 As Integer = 171
    Friend Const KeyStateFlag172 As Integer = 172
    Friend Const KeyStateFlag173 As Integer = 173
    Friend Const FlagHighBit As Integer = 32768
    Friend Const WhKeyboard As Integer = 2
    Friend Const WhCallWndProc As Integer = 4
    Friend Const FlagBit32 As Integer = 32
    Friend Const FlagBit64 As Integer = 64
    Friend Const FlagBit1 As Integer = 1
    Friend Const FlagBit8 As Integer = 8
    Friend Const FlagBit16 As Integer = 16
    Friend Const FlagBit16384 As Integer = 16384
    Friend Const FlagBit2048 As Integer = 2048
    Friend Const FlagBit128 As Integer = 128
    Friend Const FlagBit256 As Integer = 256
    Friend Const FlagLow As Integer = 1
    Friend Const FlagMid2 As Integer = 2
    Friend Const FlagBits120 As Integer = 120
    Friend Const FlagEnable As Integer = 1
    Friend Const FlagFour As Integer = 4
    Friend Const FlagZero As Integer = 0
    Friend Const FlagTwoB As Integer = 2
    Friend Const WhKeyboardLl As Integer = 13
    Friend Const WmKeyDown As Integer = 256
    Friend Const WmKeyUp As Integer = 257
    Friend Const WmSysKeyDown As Integer = 260
    Friend Const WmSysKeyUp As Integer = 261
    Friend Const FlagOneC As Integer = 1
#End Region

    Private Shared _WindowIsChild As Boolean = False
    Private Shared _EnumWindowsList As List(Of IntPtr) = Nothing

#Region "Windows API"

#Region "Windows Messaging"

    ''' <summary>
    ''' EnumChildWindows visits every descendant, not only direct children, calling the callback
    ''' synchronously until it returns 0, so the delegate only has to live for the duration of the
    ''' call.
    ''' </summary>
    <DllImport("user32", EntryPoint:="EnumChildWindows")> _
    Friend Shared Function EnumChildWindows(ByVal parentHandle As IntPtr, ByVal callback As EnumChildWindowsProc, _
        ByVal lParam As Integer) As Integer
    End Function
    <DllImport("user32", EntryPoint:="GetAsyncKeyState")> _
    Friend Shared Function GetAsyncKeyState(ByVal vKey As Integer) As Integer
    End Function

    <DllImport("user32", EntryPoint:="GetFocus", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function GetFocus() As IntPtr
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns at once, giving False if it could not be queued;
    ''' SetLastError:=True keeps the native error for Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="PostMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, _
        ByVal lParam As IntPtr) As Boolean
    End Function
    <DllImport("user32", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, _
        ByVal lParam As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' Native code keeps only a function pointer to hookCallback, so the caller must hold a
    ''' reference to the delegate until UnhookWindowsHookEx. A threadID of 0 hooks every thread on
    ''' the desktop; a thread ID limits the hook to that thread.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SetWindowsHookEx", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function SetWindowsHookEx(ByVal hookID As Integer, ByVal hookCallback As HookProc, _
        ByVal hMod As IntPtr, ByVal threadID As Integer) As IntPtr
    End Function


    <DllImport("user32", EntryPoint:="UnhookWindowsHookEx", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function UnhookWindowsHookEx(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("user32", EntryPoint:="CallNextHookEx", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function CallNextHookEx(ByVal handle As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, _
        ByVal lParam As IntPtr) As Integer
    End Function
    <DllImport("user32", EntryPoint:="WindowFromPoint", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function WindowFromPoint(ByVal p As Point) As IntPtr
    End Function

    <DllImport("user32", EntryPoint:="SendInput", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function SendInput(ByVal nInputs As Integer, ByRef pInputs As TrackPopupParams, ByVal cbSize As Integer) _
        As Integer
    End Function

#Region "WM_CLIPBOARD..."
    ''' <summary>
    ''' SetClipboardViewer returns the next viewer in the chain, which a viewer keeps for forwarding
    ''' WM_DRAWCLIPBOARD and for ChangeClipboardChain when it leaves.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SetClipboardViewer", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function SetClipboardViewer(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32", EntryPoint:="ChangeClipboardChain", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function ChangeClipboardChain(ByVal hWndRemove As IntPtr, ByVal hWndNext As IntPtr) As Boolean
    End Function
#End Region

    <DllImport("kernel32", EntryPoint:="GetCurrentThreadId", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function GetCurrentThreadId() As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetModuleHandle", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function GetModuleHandle(ByVal [module] As String) As IntPtr
    End Function
#End Region

#Region "Windows User"
    ''' <summary>
    ''' CharSet.Auto marshals the StringBuilder as a Unicode buffer, so nMaxCount counts characters,
    ''' not bytes.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="GetClassName", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer) _
        As Integer
    End Function
    <DllImport("User32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Friend Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Returns the upper 16 bits as an unsigned value from 0 to 65535. Integer division of a
    ''' negative value gives a negative result, so when the sign bit is set it is masked off and
    ''' 32768 put back: &amp;HFFFF0001 masks to &amp;H7FFF0000, divides to 32767, and Or 32768 makes
    ''' 65535. &amp;H00050003 takes the second branch and gives 5.
    ''' </summary>
    Public Shared Function HIWORD(ByVal value As Integer) As Integer
        If (value And &H80000000) = &H80000000 Then Return CInt(((value And &H7FFF0000) \ 65536) Or 32768L)
        Return (value And &HFFFF0000) \ 65536
    End Function

    ''' <summary>
    ''' ToInt32 throws OverflowException when a 64-bit value lies outside the Integer range, so both
    ''' IntPtr overloads expect values that fit in 32 bits.
    ''' </summary>
    Public Shared Function HIWORD(ByVal value As IntPtr) As Integer
        Return HIWORD(value.ToInt32())
    End Function

    ''' <summary>
    ''' The mask keeps the low 16 bits unsigned, so &amp;HFFFF0001 gives 1 and -1 gives 65535.
    ''' </summary>
    Public Shared Function LOWORD(ByVal value As Integer) As Integer
        Return value And &HFFFF
    End Function

    Public Shared Function LOWORD(ByVal value As IntPtr) As Integer
        Return LOWORD(value.ToInt32())
    End Function

    ''' <summary>
    ''' Each call replaces the shared list before enumerating, so a list returned earlier keeps its
    ''' contents; WindowEnumProc appends each handle in the order reported, and a window without
    ''' children yields an empty list.
    ''' </summary>
    Public Shared Function WindowEnum(ByVal hParent As IntPtr) As List(Of IntPtr)
        _EnumWindowsList = New List(Of IntPtr)
        Call EnumChildWindows(hParent, AddressOf WindowEnumProc, 0)

        Return _EnumWindowsList
    End Function

    ''' <summary>
    ''' Zero handles give False and equal handles True without enumerating; otherwise the child
    ''' handle travels as the callback's lParam, and the shared flag is cleared first so an earlier
    ''' result cannot carry over.
    ''' </summary>
    Public Shared Function WindowIsChild(ByVal hParent As IntPtr, ByVal hChild As IntPtr) As Boolean
        If hParent = IntPtr.Zero Or hChild = IntPtr.Zero Then Return False
        If hParent = hChild Then Return True
        _WindowIsChild = False
        Call EnumChildWindows(hParent, AddressOf WindowEnumChildProc, hChild.ToInt32)

        Return _WindowIsChild
    End Function

    ''' <summary>
    ''' Returning 0 stops the enumeration at the first match and 1 continues it; a zero lParam never
    ''' matches.
    ''' </summary>
    Private Shared Function WindowEnumChildProc( _
        ByVal hwnd As IntPtr, ByVal lParam As Integer) As Integer

        If lParam <> 0 AndAlso hwnd.ToInt32 = lParam Then
            _WindowIsChild = True
            Return 0
        End If
        Return 1

    End Function

    Private Shared Function WindowEnumProc( _
        ByVal hwnd As IntPtr, ByVal lParam As Integer) As Integer
        _EnumWindowsList.Add(hwnd)
        Return 1

    End Function


    ''' <summary>
    ''' GetClassName returns the number of characters copied, or 0 on failure, so the buffer is cut
    ''' to that length and a failed call yields an empty string.
    ''' </summary>
    Public Shared Function WindowClassName(ByVal hWnd As IntPtr) As String
        Dim LenClsNme As Integer
        Dim clsNme As System.Text.StringBuilder, MaxLength As Integer = 260
        clsNme = New System.Text.StringBuilder(MaxLength)
        LenClsNme = GetClassName(hWnd, clsNme, MaxLength)
        Return clsNme.ToString().Substring(0, LenClsNme)
    End Function

    ''' <summary>
    ''' Either argument may be Nothing to match any class or any title; IntPtr.Zero comes back when
    ''' no top-level window matches.
    ''' </summary>
    Public Shared Function WindowFind(ByVal ClassName As String, _
        ByVal WindowMame As String) As IntPtr
        Return FindWindow(ClassName, WindowMame)
    End Function

#Region "Windows API Structures"
    ''' <summary>
    ''' Sequential layout marshals fields in declaration order, so reordering or retyping a field in
    ''' these structures changes what native code reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure TrackPopupParams
        Public Size As Integer
        Public ExcludeRect As MenuItemInfo
        Public Function GetSize() As Integer
            ' The marshalled size, padding included: 40 with 8-byte pointers, 28 with 4-byte ones.
            Return Marshal.SizeOf(Me)
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure MenuItemInfo
        Public Size As Integer
        Public Mask As Integer
        Public ItemType As Integer
        Public ItemState As Integer
        Public ItemId As Integer
        Public SubMenu As IntPtr
        Public Function GetSize() As Integer
            ' Five Integer fields make 20 bytes, plus one pointer aligned to its size: 32 with
            ' 8-byte pointers, 24 with 4-byte ones.
            Return Marshal.SizeOf(Me)
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure ScreenRect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        ''' <summary>
        ''' Empty means width or height below 1, so a rectangle whose Right equals its Left counts
        ''' as empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            <System.Diagnostics.DebuggerHidden()> _
            Get
                Return Right - Left < 1 Or Bottom - Top < 1
            End Get
        End Property
        <System.Diagnostics.DebuggerHidden()> _
        Public Function ToRectangle() As Rectangle
            ' Converts edges to size: Left 10, Top 5, Right 20, Bottom 15 becomes a 10 by 10
            ' Rectangle at (10, 5).
            Return New Rectangle(Left, Top, Right - Left, Bottom - Top)
        End Function
        <System.Diagnostics.DebuggerHidden()> _
        Public Sub Inflate(ByVal h As Integer, ByVal v As Integer)
            If IsEmpty Then Exit Sub
            Left -= h
            Right += h
            Top -= v
            Bottom += v
        End Sub
        Public Sub CopyFrom(ByVal Value As ScreenRect)
            Left = Value.Left
            Right = Value.Right
            Top = Value.Top
            Bottom = Value.Bottom
        End Sub
    End Structure

    ''' <summary>
    ''' Returning nonzero continues the enumeration; zero stops it.
    ''' </summary>
    Friend Delegate Function EnumChildWindowsProc( _
        ByVal hwnd As IntPtr, ByVal lParam As Integer) As Integer

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure HookMessageRecord
        Public LParam As IntPtr
        Public WParam As IntPtr
        Public Message As Integer
        Public Hwnd As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure ExtendedHookRecord
        Public Hwnd As IntPtr
        Public Message As Integer
        Public WParam As IntPtr
        Public LParam As IntPtr
        Public Time As Integer
        Public Point As ScreenPoint
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure HookEventRecord
        Public Result As Integer
        Public LParam As IntPtr
        Public WParam As IntPtr
        Public Message As Integer
        Public Hwnd As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure HookTimeRecord
        Public Message As Integer
        Public X As Integer
        Public Y As Integer
        Public Time As Integer
        Public ExtraInfo As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure ScreenPoint
        Public X As Integer
        Public Y As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure HookChainRecord
        Public ThreadId As IntPtr
        Public InstallerThreadId As IntPtr
        Public LParam As IntPtr
        Public WParam As IntPtr
        Public Code As Integer
    End Structure

    ''' <summary>
    ''' A negative code means the callback must hand the event to CallNextHookEx without processing
    ''' it.
    ''' </summary>
    Friend Delegate Function HookProc( _
        ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure HookMouseRecord
        Public Point As ScreenPoint
        Public Hwnd As IntPtr
        Public HitTestCode As Integer
        Public ExtraInfo As Integer
    End Structure
#End Region

End Class

''' <summary>
''' The clipboard viewer messages under the names HookClipboard reads; the values are Utils'.
''' </summary>
Friend NotInheritable Class Win32
    Friend Const WM_DRAWCLIPBOARD As Integer = Utils.WmDrawClipboard
    Friend Const WM_CHANGECBCHAIN As Integer = Utils.WmChangeCbChain
End Class
End Namespace
