''' <summary>
''' Base of a control that is a Windows common control: the control class is initialised before
''' the window is created, and the reflected WM_COMMAND notifications go to ProcessCommandMessage.
''' </summary>
Public MustInherit Class CommonControlBase
    Inherits Control

    ''' <summary>The ICC_ classes of InitCommonControlsEx.</summary>
    Public Enum CommonControlClasses
        AnimateClass = &H80
    End Enum

    Private Const WM_REFLECT_COMMAND As Integer = &H2111
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_EX_CLIENTEDGE As Integer = &H200

    ''' <summary>The common control class the window belongs to.</summary>
    Protected MustOverride ReadOnly Property CommonControlType() As CommonControlClasses

    Protected Overrides Sub CreateHandle()
        Dim icc As New NativeMethods.ICCEX
        icc.dwSize = 8
        icc.dwICC = CommonControlType
        NativeMethods.InitCommonControlsEx(icc)
        MyBase.CreateHandle()
    End Sub

    ''' <summary>Rebuilds the window with the current CreateParams; without a handle it does nothing.</summary>
    Protected Overridable Sub RecreateControl()
        If IsHandleCreated Then RecreateHandle()
    End Sub

    ''' <summary>Called with the notification code (HIWORD of wParam) of each reflected WM_COMMAND.</summary>
    Protected Overridable Sub ProcessCommandMessage(ByRef m As Message, ByVal notificationCode As Integer)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_REFLECT_COMMAND Then
            ProcessCommandMessage(m, CInt((m.WParam.ToInt64() >> 16) And &HFFFF))
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>Adds the window styles of a border style to the create parameters.</summary>
    Protected Sub AddBorderStyle(ByVal cp As CreateParams, ByVal style As BorderStyle)
        If style = BorderStyle.Fixed3D Then
            cp.ExStyle = cp.ExStyle Or WS_EX_CLIENTEDGE
        ElseIf style = BorderStyle.FixedSingle Then
            cp.Style = cp.Style Or WS_BORDER
        End If
    End Sub

    ''' <summary>Gives a live window the styles of a border style: the window takes its styles
    ''' again from CreateParams, where the derived class adds style with AddBorderStyle.</summary>
    Protected Sub UpdateBorderStyle(ByVal style As BorderStyle)
        If IsHandleCreated Then UpdateStyles()
    End Sub

End Class
