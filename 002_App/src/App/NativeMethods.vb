Namespace App
''' <summary>
''' The Win32 calls and constants of App's NetAnimation (user32 SendMessage, gdi32 GetClipBox,
''' comctl32 InitCommonControlsEx). The path string of ACM_OPEN goes as Unicode, so ACM_OPEN is
''' ACM_OPENW.
''' </summary>
Friend NotInheritable Class NativeMethods

    Private Sub New()
    End Sub

    Friend Const ACM_OPEN As Integer = &H467 ' WM_USER + 103, ACM_OPENW
    Friend Const ANIMATE_CLASS As String = "SysAnimate32"

    <StructLayout(LayoutKind.Sequential)> Friend Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Function ToRectangle() As Rectangle
            Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)> Friend Structure ICCEX
        Public dwSize As Integer
        Public dwICC As Integer
    End Structure

    <DllImport("user32", EntryPoint:="SendMessageW")> _
    Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32", EntryPoint:="SendMessageW", CharSet:=CharSet.Unicode)> _
    Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    End Function

    <DllImport("gdi32")> _
    Friend Shared Function GetClipBox(ByVal hdc As HandleRef, ByRef rc As RECT) As Integer
    End Function

    <DllImport("comctl32")> _
    Friend Shared Function InitCommonControlsEx(ByRef icc As ICCEX) As Boolean
    End Function

    ' The low word in the lower 16 bits, the high word in the upper 16, as a signed Integer.
    Friend Shared Function MAKELONG(ByVal low As Integer, ByVal high As Integer) As Integer
        Return (high << 16) Or (low And &HFFFF)
    End Function

End Class
End Namespace
