Option Explicit On


Namespace Brarevia.NetSubclass

	''' <summary>
	''' Registers itself as a filter for the application's message loop as soon as it is built, and
	''' stays registered until Dispose is called.
	''' </summary>
	Public Class HookApplication
		Implements System.IDisposable
		Implements System.Windows.Forms.IMessageFilter

#Region "Declarations"
		Private _filter As List(Of System.Int32) = Nothing
		Private _fEnabled As Boolean = True
#End Region


#Region "Constructors"
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Default constructor
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Sub New()
			MyBase.New()
			Call License.EnsureLicensed()
			_filter = New List(Of System.Int32)
			Call System.Windows.Forms.Application.AddMessageFilter(Me)
		End Sub 'New
#End Region


#Region "Events"
		''' <summary>
		''' Message delegate
		''' </summary>
		''' <param name="m">Message</param>
		''' <param name="Discard">If value is setted then message will be discard</param>
		Public Delegate Sub MessageEventHandler(ByRef m As System.Windows.Forms.Message, ByRef Discard As Boolean)

		''' <summary>
		''' Fired when there is a window message
		''' </summary>
		Public Event Message As MessageEventHandler

#End Region


#Region "Methods"
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Prefilter messages
		''' </summary>
		''' -----------------------------------------------------------------------------
		<System.Diagnostics.DebuggerStepThrough()> _
		Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
			Dim discard As Boolean = False
			If Me._fEnabled Then
				' An empty Filters list means every message is raised; otherwise only message
				' numbers in the list are.
				If Me._filter.Count = 0 Then
					RaiseEvent Message(m, discard)
				ElseIf Me._filter.Contains(m.Msg) Then
					RaiseEvent Message(m, discard)
				End If
			End If
			' Returning True stops the message before it is dispatched, so a handler that sets
			' Discard swallows it.
			Return discard
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Dispose object
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Sub Dispose() Implements System.IDisposable.Dispose
			' A Nothing list marks the object as disposed, so a second call only suppresses
			' finalization again.
			If Not (Me._filter Is Nothing) Then
				Call System.Windows.Forms.Application.RemoveMessageFilter(Me)
				Call Me._filter.Clear()
				Me._filter = Nothing
			End If
			Call System.GC.SuppressFinalize(Me)
		End Sub 'Dispose

#End Region


#Region "Properties"
		''' <summary>
		''' Get the list of message filter
		''' </summary>
		Public ReadOnly Property Filters() As List(Of System.Int32)
			Get
				Return Me._filter
			End Get
		End Property 'Filters

		''' <summary>
		''' Get/set the state of monitoring
		''' </summary>
		Public Property Enabled() As Boolean
			Get
				Return Me._fEnabled
			End Get
			Set(ByVal value As Boolean)
				Me._fEnabled = value
			End Set
		End Property 'Enabled

#End Region

	End Class 'HookApplication


	''' <summary>
	''' Joins the clipboard viewer chain for the given window and subclasses it to receive chain
	''' messages; Dispose must run to leave the chain.
	''' </summary>
	Public Class HookClipboard
		Inherits System.Windows.Forms.NativeWindow
		Implements System.IDisposable

#Region "Declarations"
		Private _fInstalled As Boolean = False
		Private _hwndNext As System.IntPtr = IntPtr.Zero
#End Region


#Region "Constructors & Destructors"
		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="hHandle">Window handle to hook</param>
		Public Sub New(ByVal hHandle As System.IntPtr)
			Call License.EnsureLicensed()
			Me._hwndNext = Utils.SetClipboardViewer(hHandle)
			If Me._hwndNext.Equals(IntPtr.Zero) Then
				Dim err As System.Int32 = System.Runtime.InteropServices.Marshal.GetLastWin32Error
				If err <> 0 Then
					Throw New System.ComponentModel.Win32Exception(err)
				End If
			End If
			' The window is subclassed only after joining the chain succeeds, so a failed
			' constructor leaves it untouched.
			Call MyBase.AssignHandle(hHandle)
			Me._fInstalled = True
		End Sub 'New
#End Region


#Region "Events"

		''' <summary>
		''' Clipboard changed delegate
		''' </summary>
		Public Delegate Sub ClipboardChangedEventHandler(ByVal iHandle As System.IntPtr)

		''' <summary>
		''' Fired when clipboard change
		''' </summary>
		Public Event ClipboardChanged As ClipboardChangedEventHandler

#End Region


#Region "Methods"
		''' <summary>
		''' Dispose object
		''' </summary>
		Public Sub Dispose() Implements System.IDisposable.Dispose
			' Takes this window out of the chain and links its next viewer to its predecessor,
			' then restores the original window procedure.
			Call Utils.ChangeClipboardChain(MyBase.Handle, Me._hwndNext)
			Call MyBase.ReleaseHandle()
			Me._hwndNext = IntPtr.Zero
			Call System.GC.SuppressFinalize(Me)
		End Sub 'Dispose

#End Region


#Region "Properties"
		''' <summary>
		''' Get if component is installed
		''' </summary>
		Public ReadOnly Property Installed() As Boolean
			Get
				Return Me._fInstalled
			End Get
		End Property 'Installed
#End Region


#Region "Method Overrides"
		''' <summary>
		''' Window procedure
		''' </summary>
		''' <param name="m">Message</param>
		<System.Diagnostics.DebuggerHidden()> _
		Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
			If m.Msg = Win32.WM_DRAWCLIPBOARD Then
				RaiseEvent ClipboardChanged(m.HWnd)
				If Me._hwndNext <> IntPtr.Zero Then Utils.SendMessage(Me._hwndNext, m.Msg, m.WParam, m.LParam)
				MyBase.WndProc(m)
			ElseIf m.Msg = Win32.WM_CHANGECBCHAIN Then
				' When the window leaving the chain is the one after us, its successor in LParam
				' becomes our next viewer; otherwise the message is sent on to our next viewer and
				' continues to the window's own procedure.
				If m.WParam = Me._hwndNext Then
					Me._hwndNext = m.LParam
				Else
					If Me._hwndNext <> IntPtr.Zero Then Utils.SendMessage(Me._hwndNext, m.Msg, m.WParam, m.LParam)
					MyBase.WndProc(m)
				End If
			Else
				MyBase.WndProc(m)
			End If
		End Sub 'WndProc
#End Region

	End Class 'HookClipboard


	''' <summary>
	''' Installs a console control handler for the whole process while the instance lives.
	''' </summary>
	Public Class HookConsole
		Implements System.IDisposable

#Region "Declarations"
		Private _handler As HandlerRoutine
		Private _fInstalled As Boolean = False
#End Region


#Region "Constructors"
		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			MyBase.New()
			Call License.EnsureLicensed()
			' The delegate is held in a field so the garbage collector cannot reclaim it while
			' native code still calls it.
			Me._handler = New HandlerRoutine(AddressOf OnConsoleCtrlEvent)
			' Installed is False when the system refuses the handler.
			Me._fInstalled = SetConsoleCtrlHandler(Me._handler, True)
		End Sub 'New
#End Region


#Region "Events"

		Public Event ConsoleCltrEvent As ConsoleCtrlEventHandler

		''' <summary>
		''' Values are the Windows console control event codes; 3 and 4 are not listed.
		''' </summary>
		Public Enum ConsoleCtrlEnum As System.Int32
			CTRL_C = 0
			CTRL_BREAK = 1
			CTRL_CLOSE = 2
			CTRL_LOGOFF = 5
			CTRL_SHUTDOWN = 6
		End Enum 'ConsoleCtrlEnum


		''' <summary>
		''' Console Ctrl Handler Prototype
		''' </summary>
		Public Delegate Sub ConsoleCtrlEventHandler(ByVal e As ConsoleCtrlEnum)
		' The system's HandlerRoutine answers whether it handled the event.
		Private Delegate Function HandlerRoutine(ByVal e As ConsoleCtrlEnum) As Boolean
#End Region


#Region "API declarations"
		<System.Runtime.InteropServices.DllImport("kernel32.dll")> _
		Private Shared Function GetConsoleWindow() As System.IntPtr
		End Function 'GetConsoleWindow

		<System.Runtime.InteropServices.DllImport("kernel32.dll")> _
		Private Shared Function SetConsoleCtrlHandler(ByVal handler As HandlerRoutine, ByVal fAdd As System.Boolean) As System.Boolean
		End Function 'SetConsoleCtrlHandler
#End Region

#Region "Methods"
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Console Ctrl Event
		''' </summary>
		''' <param name="e">Console control event</param>
		''' -----------------------------------------------------------------------------
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Function OnConsoleCtrlEvent(ByVal e As ConsoleCtrlEnum) As Boolean
			' The system calls this on its own thread, not the UI thread, so handlers must marshal
			' any UI work.
			RaiseEvent ConsoleCltrEvent(e)
			' Handled, so the default handler does not end the process.
			Return True
		End Function 'OnConsoleCtrlEvent

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Dispose object
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Sub Dispose() Implements System.IDisposable.Dispose
			If (Not (Me._handler Is Nothing)) Then
				' Removal needs the same delegate instance that was added, which is why it is
				' cleared only afterwards.
				Call SetConsoleCtrlHandler(Me._handler, False)
				Me._handler = Nothing
				Me._fInstalled = False
			End If
			Call System.GC.SuppressFinalize(Me)
		End Sub 'Dispose

#End Region


#Region "Properties"
		''' <summary>
		''' Get the Console window Handle
		''' </summary>
		Public ReadOnly Property Handle() As System.IntPtr
			Get
				' Returns zero when the process has no console window.
				Return GetConsoleWindow
			End Get
		End Property 'Handle

		''' <summary>
		''' Get if the hook is installed
		''' </summary>
		Public ReadOnly Property Installed() As Boolean
			Get
				Return Me._fInstalled
			End Get
		End Property 'Installed
#End Region


	End Class 'HookConsole
End Namespace
