' Watches an existing window's message stream and raises MessageBefore and MessageAfter around
' default processing for messages that pass the filter list while Enabled is set. A nonzero
' PostValue from a handler queues a WM_NULL back to the same window carrying the message number
' and that value, which later arrives as MessagePosted and skips default processing.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Brarevia.NetSubclass
Public Class SubclassWindow
    Inherits NativeWindow
    Implements IDisposable

    Public Event MessageBefore(ByRef m As Message, ByRef Discard As Boolean, ByRef PostValue As Integer)
    Public Event MessageAfter(ByRef m As Message, ByRef PostValue As Integer)
    Public Event MessagePosted(ByVal m As Integer, ByVal Value As Integer)

    Private _IsDisposed As Boolean = False
    Private _Enabled As Boolean = True
    Private _Filters As List(Of Integer) = Nothing
    Private _Tag As Object = Nothing

Public Sub New(ByVal Handle As IntPtr)
    License.EnsureLicensed()
    _Filters = New List(Of Integer)
    AssignHandle(Handle)
End Sub

Public Sub Dispose() _
    Implements IDisposable.Dispose

    If Not _IsDisposed Then
        _Tag = Nothing
        _IsDisposed = True
        ReleaseHandle()
        If Not _Filters Is Nothing Then
            _Filters.Clear()
            _Filters = Nothing
        End If
    End If
    GC.SuppressFinalize(Me)

End Sub

<System.Diagnostics.DebuggerStepThrough()> _
Protected Overrides Sub WndProc(ByRef m As Message)
    Dim Watched As Boolean = _Enabled
    Dim Discard As Boolean = False
    Dim PostValue As Integer = 0
    ' An empty filter list watches every message; otherwise a WM_NULL is matched by the message
    ' number it carries in WParam, so filtering message 15 also admits values posted for 15.
    If Watched AndAlso _Filters.Count > 0 Then
        Watched = If(m.Msg = Utils.WmNull, _Filters.Contains(m.WParam.ToInt32()), _Filters.Contains(m.Msg))
    End If
    If Watched Then
        If m.Msg = Utils.WmNull Then
            RaiseEvent MessagePosted(m.WParam.ToInt32(), m.LParam.ToInt32())
            Exit Sub
        End If

        RaiseEvent MessageBefore(m, Discard, PostValue)
        If Not Discard Then MyBase.WndProc(m)
        RaiseEvent MessageAfter(m, PostValue)
        ' Any nonzero PostValue counts as True; posting delivers the value after the current
        ' message has finished.
        If PostValue Then Utils.PostMessage(m.HWnd, Utils.WmNull, New IntPtr(m.Msg), New IntPtr(PostValue))
    Else
        MyBase.WndProc(m)
    End If

End Sub

Public Property Enabled As Boolean
    Get
        Return _Enabled
    End Get
    Set(value As Boolean)
        _Enabled = value
    End Set
End Property

Public ReadOnly Property Filters As List(Of Integer)
    Get
        Return _Filters
    End Get
End Property

End Class
End Namespace
