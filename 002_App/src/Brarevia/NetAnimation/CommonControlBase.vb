Namespace Brarevia.NetAnimation
''' <summary>
''' Base of a control that is a Windows common control: registers the control's class
''' (InitCommonControlsEx) before its window is created, hands the reflected WM_COMMAND
''' notifications to ProcessCommandMessage, and applies the border style.
''' </summary>
Public MustInherit Class CommonControlBase
    Inherits Control

    ' The ICC_ flags of InitCommonControlsEx.
    Public Enum CommonControlClasses
        AnimateClass = &H80
    End Enum

    Private Const WM_REFLECT_COMMAND As Integer = &H2111
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_EX_CLIENTEDGE As Integer = &H200

    Protected MustOverride ReadOnly Property CommonControlType() As CommonControlClasses

    Protected Overrides Sub CreateHandle()
        Dim icc As New App.NativeMethods.ICCEX
        icc.dwSize = 8
        icc.dwICC = CommonControlType
        App.NativeMethods.InitCommonControlsEx(icc)
        MyBase.CreateHandle()
    End Sub

    ' Rebuilds the window with the current CreateParams; without a handle there is nothing to do.
    Protected Overridable Sub RecreateControl()
        If IsHandleCreated Then RecreateHandle()
    End Sub

    ' Called for each notification the control sends its parent (HIWORD of wParam is the code).
    Protected Overridable Sub ProcessCommandMessage(ByRef m As Message, ByVal notificationCode As Integer)
    End Sub

    Protected Sub AddBorderStyle(ByVal cp As CreateParams, ByVal style As BorderStyle)
        If style = BorderStyle.Fixed3D Then
            cp.ExStyle = cp.ExStyle Or WS_EX_CLIENTEDGE
        ElseIf style = BorderStyle.FixedSingle Then
            cp.Style = cp.Style Or WS_BORDER
        End If
    End Sub

    ' Applies the border style (read back from CreateParams) to the live window.
    Protected Sub UpdateBorderStyle(ByVal style As BorderStyle)
        If IsHandleCreated Then UpdateStyles()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_REFLECT_COMMAND Then
            ProcessCommandMessage(m, CInt((m.WParam.ToInt64() >> 16) And &HFFFF))
        Else
            MyBase.WndProc(m)
        End If
    End Sub

End Class
End Namespace
