''' <summary>
''' The Windows functions and messages the animate control is driven with. Strings go to the
''' control as UTF-16, so the open message is the Unicode ACM_OPENW and SendMessage is SendMessageW.
''' </summary>
Friend NotInheritable Class NativeMethods

    Private Sub New()
    End Sub

    ''' <summary>ACM_OPENW (WM_USER + 103): opens the AVI clip named by lParam; a null lParam closes it.</summary>
    Friend Const ACM_OPEN As Integer = &H467

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure RECT
        Friend Left As Integer
        Friend Top As Integer
        Friend Right As Integer
        Friend Bottom As Integer

        Friend Function ToRectangle() As Rectangle
            Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure ICCEX
        Friend dwSize As Integer
        Friend dwICC As Integer
    End Structure

    <DllImport("user32.dll", EntryPoint:="SendMessageW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessageW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function GetWindowRect(ByVal hWnd As HandleRef, ByRef rect As RECT) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("comctl32.dll")>
    Friend Shared Function InitCommonControlsEx(ByRef icc As ICCEX) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>Packs low into the low and high into the high 16 bits of a signed Integer.</summary>
    Friend Shared Function MakeLong(ByVal low As Integer, ByVal high As Integer) As Integer
        Return (high << 16) Or (low And &HFFFF)
    End Function

End Class
