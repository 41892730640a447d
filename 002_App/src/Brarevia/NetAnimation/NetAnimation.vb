' A Windows Forms control hosts the native common animation window and plays either an AVI file
' named by FileName or one of nine built-in clips that are written out of the resources into the
' temp folder. Every Play overload funnels into PlayAnimation, which opens the source through
' OpenAnimation (closing any previous one first) and then sends the play message with a repeat
' count and a frame range. The fields _isOpen and _playing mirror the native state: _isOpen is set
' from the result of the open message, and _playing follows the start and stop notifications.
' Style options are read only in CreateParams, so changing them goes through RecreateControl,
' which closes the clip, rebuilds the window and resumes playback if it was running.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Permissions

Namespace Brarevia.NetAnimation
''' <summary>
''' The class is hidden from tab focus and paints its own background only while no animation is
''' open.
''' </summary>
<ToolboxBitmap(GetType(NetAnimation), "NetAnimation.bmp")> _
<DefaultProperty("FileName")> <DefaultEvent("StateChanged")> Public Class NetAnimation

#Region " Enumerations "

    ''' <summary>
    ''' AviFile is the only source that reads FileName; every other member selects a clip that
    ''' GetAnimationFileName writes out of the resources.
    ''' </summary>
    <Description("Enumerations of animation sources")> Public Enum AnimationType
        <Description("The specified file is used (see FileName property)")> AviFile = 0
        <Description("The find folder animation")> FindFolder
        <Description("The find file animation")> FindFile
        <Description("The find computer animation")> FindComputer
        <Description("The find internet animation")> FindInternet
        <Description("The animation displayed when a file is copied")> FileCopy
        <Description("The animation displayed when a file is moved")> FileMove
        <Description("The animation displayed when a file is moved to the recycle bin")> FileDeleteToRecycle
        <Description("The animation displayed when emptying the recycle bin")> EmptyRecycleBin
        <Description("The animation displayed when a file is deleted")> FileDelete
    End Enum

#End Region
#Region " Private constants "

    ''' <summary>
    ''' These defaults feed the designer's DefaultValue attributes, so each must match the matching
    ''' field initializer for the reset and serialize behaviour to stay consistent.
    ''' </summary>
    Private Const DEF_ANIMATIONTYPE As AnimationType = AnimationType.AviFile
    Private Const DEF_AUTOCENTER As Boolean = False
    Private Const DEF_AUTOPLAY As Boolean = False
    Private Const DEF_BORDERSTYLE As BorderStyle = BorderStyle.Fixed3D
    ''' <summary>
    ''' The -1 defaults for end frame and repetitions pass through PlayAnimation's clamp unchanged,
    ''' because Math.Min only caps values upward.
    ''' </summary>
    Private Const DEF_END_FRAME As Integer = -1
    Private Const DEF_REPET As Integer = -1
    ''' <summary>
    ''' The upper cap for frame numbers, which ACM_PLAY takes in 16 bits.
    ''' </summary>
    Private Const MAX_FRAME As Integer = 65535
    Private Const DEF_START_FRAME As Integer = 0
    Private Const DEF_TRANSPARENT As Boolean = True
    Private Const DEF_USE_TIMER As Boolean = False

#End Region
#Region " Private variables "
    ''' <summary>
    ''' Nothing in the shown code reads or writes this field.
    ''' </summary>
    Private animationID As IntPtr = IntPtr.Zero
    Private _animationMode As AnimationType = DEF_ANIMATIONTYPE
    Private _autoCenter As Boolean = False
    Private _autoPlay As Boolean = False
    Private _borderStyle As BorderStyle = DEF_BORDERSTYLE
    Private _filename As String = String.Empty
    ''' <summary>
    ''' This is set only from the open message's result in OpenAnimation and cleared by Close and
    ''' OnHandleCreated, so it stays false while there is no window handle.
    ''' </summary>
    Private _isOpen As Boolean = False
    ''' <summary>
    ''' This is driven by the native start and stop notifications in ProcessCommandMessage, and Stop
    ''' and OnHandleCreated also clear it.
    ''' </summary>
    Private _playing As Boolean = False
    Private _transparent As Boolean = True
    Private _useTimer As Boolean = False

#End Region

#Region " Constructor "

    ' Creates a new control instance
    <Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chaining to the parameterless constructor first lets the container only ever receive a
        ' fully initialized instance, and the container then disposes the control along with
        ' itself.
        MyClass.New()
        If container IsNot Nothing Then 'Checks the container argument given
            container.Add(Me) ' Adds the current instance to the given container
        End If
    End Sub

    <Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New() ' Construct base class

        'This call is required by the Component Designer.
        InitializeComponent()

        ' Disables all the unwanted control styles so as to speed up the
        ' control.
        SetStyle(ControlStyles.Selectable, False)
        ' Together with the cleared Selectable style, this keeps the control from ever taking
        ' keyboard focus. The shadowed TabStop property declares False as its default to match.
        Me.TabStop = False
    End Sub

#End Region
#Region " Public events "

    ''' <summary>
    ''' The shared key stores handlers in the component's Events list, so an instance with no
    ''' subscribers carries no delegate field. OnStateChanged looks the handler up with the same
    ''' key.
    ''' </summary>
    Private Shared ReadOnly EventStateChanged As Object = New Object()

    ' Event invoked when a animation state changes
    <Description("Invoked when the animation starts and ends playing.")> Public Custom Event StateChanged As EventHandler
        AddHandler(ByVal value As EventHandler)
            Me.Events.AddHandler(EventStateChanged, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            Me.Events.RemoveHandler(EventStateChanged, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

#End Region
#Region " Public methods "

    ''' <summary>
    ''' Stopping comes first so playback ends before the clip is unloaded. Without a handle, _isOpen
    ''' is left unchanged, because the close message cannot be sent.
    ''' </summary>
    <Description("Closes the currently opened animation file")> Public Sub Close()
        If Playing Then ' Do we stop the animation ?
            Me.Stop()
        End If

        If _isOpen Then ' If an animation is opened
            If Not IsHandleCreated Then
                Return
            Else
                _isOpen = False
                ' The flag is cleared before the message is sent, so the Invalidate that follows
                ' repaints through the WM_ERASEBKGND path, which only draws while nothing is open.
                App.NativeMethods.SendMessage(Handle, App.NativeMethods.ACM_OPEN, IntPtr.Zero, IntPtr.Zero) ' Close the current animation
                Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passing a file name always switches the control to AviFile mode. AnimationMode therefore
    ''' changes as a side effect.
    ''' </summary>
    <Description("Opens the specified avi animation file")> Public Sub Open(ByVal filename As String)
        ' Opens the animation
        OpenAnimation(AnimationType.AviFile, filename)
    End Sub
    <Description("Opens the avi animation source specified by the AnimationSource property")> Public Sub Open()
        ' Opens the animation
        OpenAnimation(AnimationMode, FileName)
    End Sub
    ''' <summary>
    ''' Each Play overload that takes a file name forces AviFile mode. The overloads without one
    ''' play whatever AnimationMode and FileName currently select.
    ''' </summary>
    <Description("Plays the specified file")> Public Sub Play(ByVal sFileName As String)
        Play(sFileName, DEF_REPET)
    End Sub
    <Description("Plays the specified file")> Public Sub Play(ByVal sFileName As String, ByVal Repetitions As Integer)
        Play(sFileName, Repetitions, DEF_START_FRAME, DEF_END_FRAME)
    End Sub
    <Description("Plays the specified file")> Public Sub Play(ByVal sFileName As String, ByVal Repetitions As Integer, ByVal StartFrame As Integer, _
                    ByVal EndFrame As Integer)
        PlayAnimation(AnimationType.AviFile, sFileName, Repetitions, StartFrame, EndFrame)
    End Sub

    <Description("Plays the animation specified by the AnimationSource property")> Public Sub Play()
        Play(DEF_REPET, DEF_START_FRAME, DEF_END_FRAME)
    End Sub
    <Description("Plays the AnimationSource a specified number of times")> Public Sub Play(ByVal Repetitions As Integer)
        Play(Repetitions, DEF_START_FRAME, DEF_END_FRAME)
    End Sub

    ''' <summary>
    ''' Opening is repeated on every call, but OpenAnimation returns early when the same source is
    ''' already open, so replaying does not reload the clip.
    ''' </summary>
    <Description("Plays the AnimationSource a specified number of times starting with a particular frame and ending with a particular frame.")> Public Sub Play(ByVal Repetitions As Integer, _
                        ByVal StartFrame As Integer, ByVal EndFrame As Integer)
        PlayAnimation(AnimationMode, FileName, Repetitions, StartFrame, EndFrame)
    End Sub

    ''' <summary>
    ''' A single repetition whose start and end are the same frame shows just that frame. For
    ''' example, Seek(10) becomes Play(1, 10, 10). It also opens the current source if it is not
    ''' open yet.
    ''' </summary>
    <Description("Positions the animation at the specified frame")> Public Sub [Seek](ByVal Frame As Integer)
        Play(1, Frame, Frame)
    End Sub

    ''' <summary>
    ''' _playing is cleared here directly, as well as by the stop notification, so Playing reads
    ''' false as soon as Stop returns.
    ''' </summary>
    <Description("Stops playing the current animation")> Public Sub [Stop]()
        If Not IsOpen Then ' The animation is not opened, so no animation can be stopped
            Return
        End If

        If Not IsHandleCreated Then
            Return
        End If

        App.NativeMethods.SendMessage(Handle, 1126, IntPtr.Zero, IntPtr.Zero) ' ACM_STOP
        _playing = False ' The animation is no more played
    End Sub

#End Region
#Region " Protected overriden methods "

    ' Tracks the start and stop notifications of the animation
    <SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode:=True)> Protected Overrides Sub ProcessCommandMessage(ByRef m As System.Windows.Forms.Message, ByVal notificationCode As Integer)
        ' Only the start and stop notification codes are handled; any other code is ignored. Each
        ' one updates _playing before raising StateChanged, so handlers see the new state.
        Select Case notificationCode
            Case 1 ' ACN_START
                _playing = True
                OnStateChanged(EventArgs.Empty)
            Case 2 ' ACN_STOP
                _playing = False
                OnStateChanged(EventArgs.Empty)
        End Select
    End Sub

    ' Wndproc of the control
    <Diagnostics.DebuggerStepThrough()> <SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode:=True)> Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Client-area points report 1 and all other points report HTBORDER, which keeps the mouse
        ' from falling through to the parent.
        If m.Msg = 132 Then ' WM_NCHITTEST
            ' Reports the border if not on the client area
            Dim lParam As IntPtr = m.LParam
            ' Shifting left and then right by 32 on the 64-bit value keeps just the low 32 bits,
            ' sign-extended, so CInt cannot overflow on 64-bit processes.
            Dim lp As Integer = CInt((lParam.ToInt64() << 32) >> 32) ' the low 32 bits: a 64-bit lParam holds them unsigned
            ' This is a worked example of the unpacking. If lp is &H0064FFF6, the shift left then
            ' right by 16 gives xPos = -10, and lp >> 16 gives yPos = 100.
            Dim xPos As Integer = (lp << 16) >> 16 ' sign-extended, as x is negative left of the primary monitor
            Dim yPos As Integer = (lp >> 16)
            Dim loc As Point = PointToClient(New Point(xPos, yPos))
            If (ClientRectangle.Contains(loc)) Then
                m.Result = New IntPtr(1)
            Else
                m.Result = New IntPtr(18) ' HTBORDER
            End If
        ElseIf m.Msg = 20 AndAlso (m.WParam <> IntPtr.Zero) AndAlso Not IsOpen Then ' WM_ERASEBKGND with a device context and no animation opened, let's paint...
            Dim dc As Graphics = Nothing
            Dim e As PaintEventArgs = Nothing
            Try
                dc = Graphics.FromHdc(m.WParam) ' Creates a GDI+ object from the DC
                ' Constructs a paint event
                Dim rc As App.NativeMethods.RECT = Nothing
                ' The clip box of the supplied DC becomes the paint rectangle, so
                ' OnPaintBackground only paints the area Windows asked to erase.
                App.NativeMethods.GetClipBox(New HandleRef(Me, m.WParam), rc)

                e = New PaintEventArgs(dc, rc.ToRectangle()) ' Get the paint event arguments
                OnPaintBackground(e)

                ' Let the system know something was painted
                m.Result = New IntPtr(1)
            Finally
                ' Both objects are disposed in Finally, so the Graphics wrapper around the
                ' borrowed DC is released even if the background painting throws.
                If e IsNot Nothing Then
                    e.Dispose()
                End If

                If dc IsNot Nothing Then
                    dc.Dispose()
                End If
            End Try
        Else ' Let the base class do all the job
            MyBase.WndProc(m)
        End If
    End Sub

#End Region
#Region " Protected methods "
    ' Handles the BackColor change event
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        ' The window is rebuilt only while an animation is open. Otherwise the WM_ERASEBKGND
        ' branch already paints with the current BackColor.
        If IsOpen Then ' We need to recreate the control
            RecreateControl()
        End If
    End Sub

    ' Opens the animation when creating the control
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        ' A new native window has no clip loaded, so both flags are reset before the base class
        ' runs. This matters after RecreateControl, which would otherwise leave them stale.
        _isOpen = False
        _playing = False
        MyBase.OnHandleCreated(e)
        ' With AutoPlay set, only Open is called. The ACS_AUTOPLAY style added in CreateParams is
        ' then relied on to start playback.
        If AutoPlay Then
            Open()
        End If
    End Sub

    ' Invoked when the animation state changes
    Protected Overridable Sub OnStateChanged(ByVal e As System.EventArgs)
        ' A null argument throws instead of being passed on to subscribers. Callers in this class
        ' always pass EventArgs.Empty.
        If e Is Nothing Then
            Throw New ArgumentNullException("e")
        End If

        Dim handler As EventHandler = CType(Me.Events(EventStateChanged), EventHandler)
        If handler IsNot Nothing Then
            handler.Invoke(Me, e)
        End If
    End Sub

#End Region
#Region " Private methods "

    Private Sub OpenAnimation(ByVal AniType As AnimationType, ByVal fileToOpen As String)
        ' Without a handle the call does nothing, and _isOpen stays false. OnHandleCreated opens
        ' the clip later only when AutoPlay is set.
        If Not IsHandleCreated Then
            Return
        End If

        ' The clip is not reopened when the same source is already open. A built-in mode matches
        ' on the mode alone, and AviFile also needs the same file name, so changing the path
        ' reloads the clip.
        If IsOpen AndAlso AniType = _animationMode Then

            Select Case _animationMode
                Case NetAnimation.AnimationType.AviFile
                    If fileToOpen = _filename Then
                        Return
                    End If
                Case Else
                    Return
            End Select
        End If

        ' Close stops and unloads the previous clip before the mode and file name are changed, so
        ' state never describes a source that is still loaded.
        Close()

        _animationMode = AniType
        If AniType = NetAnimation.AnimationType.AviFile Then
            ' For the built-in modes the stored file name is kept, so switching back to AviFile
            ' later reopens the same file.
            _filename = fileToOpen 'change file name
        End If
        Dim res As IntPtr = IntPtr.Zero
        ' From here on the parameter holds the resolved path. For built-in modes, that is the temp
        ' copy just written.
        fileToOpen = GetAnimationFileName()


        If fileToOpen.Length > 0 Then
            ' The open message is sent only for a path that exists. A missing file leaves res at
            ' zero, so _isOpen becomes false without any exception.
            If System.IO.File.Exists(fileToOpen) Then
                res = App.NativeMethods.SendMessage(Handle, App.NativeMethods.ACM_OPEN, IntPtr.Zero, fileToOpen)
            End If
        End If

        _isOpen = (res <> IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Each built-in animation is written from the resources into the temp folder on every open,
    ''' and any existing copy is deleted first. A copy that cannot be replaced, as another control
    ''' holds it open, is used as it is; any other I/O failure returns an empty string, so the open
    ''' fails quietly.
    ''' </summary>
    Private Function GetAnimationFileName() As String
        Dim res As String = ""
        Try
            Dim tempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp
            ' A trailing backslash is added so that concatenating the clip name below forms a path
            ' inside the temp folder.
            If Not tempDir.EndsWith("\") Then tempDir &= "\"
            Select Case _animationMode
                Case NetAnimation.AnimationType.EmptyRecycleBin
                    res = tempDir & "EmptyRecycleBin.avi"
                    ' Deleting first and then writing means the copy always matches the embedded
                    ' resource. If the delete fails because the file is locked, control jumps to
                    ' the Catch block, which reuses the existing copy.
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.EmpryRecycleBin)
                Case NetAnimation.AnimationType.FileCopy
                    res = tempDir & "FileCopy.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FileCopy)
                Case NetAnimation.AnimationType.FileDelete
                    res = tempDir & "FileDelete.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FileDelete)
                Case NetAnimation.AnimationType.FileDeleteToRecycle
                    res = tempDir & "FileDeleteToRecycle.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FileDeleteToRecycle)
                Case NetAnimation.AnimationType.FileMove
                    res = tempDir & "FileMove.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FileMove)
                Case NetAnimation.AnimationType.FindComputer
                    res = tempDir & "FindComputer.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FindComputer)
                Case NetAnimation.AnimationType.FindFile
                    ' Path.Combine inserts the separator itself, so this case gets the same folder
                    ' as the concatenated paths in the other cases.
                    res = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "FindFile.avi")
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FindFile)
                Case NetAnimation.AnimationType.FindFolder
                    res = tempDir & "FindFolder.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FindFolder)
                Case NetAnimation.AnimationType.FindInternet
                    res = tempDir & "FindInternet.avi"
                    If System.IO.File.Exists(res) Then System.IO.File.Delete(res)
                    System.IO.File.WriteAllBytes(res, My.Resources.FindInternet)
                Case NetAnimation.AnimationType.AviFile
                    ' The user's path is returned as is, with no copy. OpenAnimation checks that
                    ' it exists.
                    res = _filename
            End Select
            Return res
        Catch
            ' res already holds the target path when a delete or write throws. So an older copy
            ' that is still on disk is returned, and a missing one gives an empty string.
            Return If(System.IO.File.Exists(res), res, "")
        End Try
    End Function

    Private Sub PlayAnimation(ByVal Animation As AnimationType, ByVal fileToPlay As String, ByVal Repetitions As Integer, _
                                    ByVal StartFrame As Integer, ByVal EndFrame As Integer)
        License.CheckLicense()

        ' Opening comes before the checks because it may load a new source. If it fails, IsOpen is
        ' false and nothing is sent.
        OpenAnimation(Animation, fileToPlay)

        If Not IsOpen Then
            Return
        End If

        If Not IsHandleCreated Then
            Return
        End If

        ' Only values above 65535 are capped. For example, EndFrame 70000 becomes 65535, while -1
        ' passes through unchanged.
        EndFrame = Math.Min(EndFrame, MAX_FRAME)
        StartFrame = Math.Min(StartFrame, MAX_FRAME)

        ' The start and end frames are packed into one value for lParam, and the repeat count goes
        ' in wParam.
        Dim frames As IntPtr = New IntPtr(App.NativeMethods.MAKELONG(StartFrame, EndFrame))

        App.NativeMethods.SendMessage(Handle, 1125, New IntPtr(Repetitions), frames)
    End Sub

    Protected Overrides Sub RecreateControl()
        ' The state is captured before Close, because Close stops playback and clears _playing.
        Dim wasPlaying As Boolean = Playing

        If IsHandleCreated AndAlso IsOpen Then ' We need to close the animation
            Close()
            ' StateChanged is raised here because closing during a recreate does not get a stop
            ' notification to report the change.
            OnStateChanged(EventArgs.Empty)
        End If

        ' Recreates the control
        MyBase.RecreateControl()

        ' Plays the animation again (if needed)
        If wasPlaying AndAlso Not Playing Then
            ' Playback resumes only if the rebuilt window did not already start on its own, for
            ' example through ACS_AUTOPLAY after OnHandleCreated opened the clip. This replays the
            ' current AnimationMode source from the default range.
            Play()
        End If
    End Sub

    ' Frees all internal resources
    Private Sub ReleaseAnimation()
        ' All cleanup is delegated to Close, so stopping and unloading the clip follow the same
        ' handle checks.
        Close()
    End Sub

#End Region
#Region " Public properties "

    <Category("NetAnimation")> <Description("Gets/sets the source of the animation")> <DefaultValue(DEF_ANIMATIONTYPE)> Public Property AnimationMode As AnimationType
        Get
            Return _animationMode
        End Get
        Set(ByVal value As AnimationType)
            If _animationMode = value Then
                Return
            Else
                ' The value is checked before any state changes, so an undefined enum value throws
                ' while the current animation stays untouched.
                If Not [Enum].IsDefined(GetType(AnimationType), value) Then
                    Throw New InvalidEnumArgumentException("value", CInt(value), GetType(AnimationType))
                End If

                ' Set the new animation source and marks the last Playing status so as to play
                ' the animation if needed.
                Dim wasPlaying As Boolean = Playing

                ' Closes the animation file
                Close()

                _animationMode = value

                ' Playing the new source through Play() also reopens it, because Close cleared
                ' _isOpen. Without AutoPlay or earlier playback, the new mode is only opened on
                ' the next Open or Play.
                If AutoPlay OrElse wasPlaying Then
                    ' Plays the new animation
                    Play()
                End If
            End If
        End Set
    End Property

    <Category("NetAnimation")> <Description("Gets/sets whether the animation is centered in the control")> <DefaultValue(DEF_AUTOCENTER)> Public Property AutoCenter As Boolean
        Get
            Return _autoCenter
        End Get
        Set(ByVal value As Boolean)
            If _autoCenter = value Then
                Return
            End If
            _autoCenter = value
            ' Centering is a window style read only in CreateParams, so the window has to be
            ' rebuilt for the change to take effect.
            RecreateControl()
        End Set
    End Property

    <Category("NetAnimation")> <Description("Gets/sets whether the animation should automatically play")> <DefaultValue(DEF_AUTOPLAY)> Public Property AutoPlay As Boolean
        Get
            Return _autoPlay
        End Get
        Set(ByVal value As Boolean)
            If _autoPlay = value Then
                Return
            End If
            _autoPlay = value
            ' The rebuild re-reads the ACS_AUTOPLAY style, and OnHandleCreated then opens the
            ' source when AutoPlay is true.
            RecreateControl()
        End Set
    End Property

    <Category("NetAnimation")> <Description("Border style rendered around the control.")> <DefaultValue(DEF_BORDERSTYLE)> Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As System.Windows.Forms.BorderStyle)
            If _borderStyle = value Then
                Return
            End If
            ' Checks if the given value is a defined value
            If Not [Enum].IsDefined(GetType(System.Windows.Forms.BorderStyle), value) Then
                Throw New InvalidEnumArgumentException("value", CInt(value), GetType(System.Windows.Forms.BorderStyle))
            End If

            ' Applies the style to the control
            _borderStyle = value

            ' Before a handle exists, only the field changes, and CreateParams applies it through
            ' AddBorderStyle when the window is first created.
            If IsHandleCreated Then
                ' Applies the new border style
                UpdateBorderStyle(value)
                ' Recreates the control
                RecreateControl()
            End If

        End Set
    End Property

    Protected Overrides ReadOnly Property CommonControlType() As CommonControlBase.CommonControlClasses
        Get
            Return CommonControlBase.CommonControlClasses.AnimateClass
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <SecurityPermission(SecurityAction.InheritanceDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
        <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
        Get
            ' Every flag below is read only here, at window creation. That is why each setter that
            ' changes one calls RecreateControl.
            Dim cp As CreateParams = MyBase.CreateParams

            ' Plug all the styles into the class name field of the create parameters structure
            ' to create the animation control.
            With cp
                ' The native animation window class replaces the default class name, and the
                ' caption is emptied because this window shows no text.
                .ClassName = App.NativeMethods.ANIMATE_CLASS
                .Caption = String.Empty

                ' Plugs the current border style
                AddBorderStyle(cp, _borderStyle)

                ' Plugs the current center flag
                If AutoCenter Then
                    .Style = .Style Or 1 ' ACS_CENTER
                End If

                ' Plugs the current autoplay flag
                If AutoPlay Then
                    .Style = .Style Or 4 ' ACS_AUTOPLAY
                End If

                ' Plugs the current transparent flag
                If Me.Transparent Then
                    .Style = .Style Or 2 ' ACS_TRANSPARENT
                End If

                ' Plugs the current usetimer flag
                If Me.UseTimer Then
                    .Style = .Style Or 8 ' ACS_TIMER
                End If

            End With

            Return cp
        End Get
    End Property


    Protected Overrides ReadOnly Property DefaultImeMode() As System.Windows.Forms.ImeMode
        Get
            Return System.Windows.Forms.ImeMode.Disable
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            ' This is the size the designer gives a newly dropped control.
            Return New Size(184, 60)
        End Get
    End Property

    <Category("NetAnimation")> <Description("Gets/sets the filename of the animation to play")> <DefaultValue("")> Public Property FileName As String
        Get
            Return _filename
        End Get
        Set(ByVal value As String)
            If _filename = value Then
                Return
            End If

            'mark player state to use on after AnimationType as avi file is selected
            Dim wasPlaying As Boolean = (Playing AndAlso _animationMode = AnimationType.AviFile)

            ' In a built-in mode the loaded clip is left alone, since FileName does not feed it.
            If _animationMode = AnimationType.AviFile Then
                If Playing Then
                    Me.Stop()
                End If

                If IsOpen Then
                    Close()
                End If
            End If
            _filename = value
            If _autoPlay OrElse wasPlaying Then
                ' Play with a file name switches to AviFile mode, so with AutoPlay set, assigning
                ' FileName in a built-in mode also changes AnimationMode.
                Play(value)
            End If
        End Set
    End Property

    <Browsable(False), Description("Indicates if an animation is currently opened")> Public ReadOnly Property IsOpen As Boolean
        Get
            Return _isOpen
        End Get
    End Property

    <Browsable(False), Description("Indicates if the animation is currently playing")> Public ReadOnly Property Playing As Boolean
        Get
            Return _playing
        End Get
    End Property

    <Category("NetAnimation")> <Description("Gets/sets whether the animation is displayed transparently")> <DefaultValue(DEF_TRANSPARENT)> Public Property Transparent As Boolean
        Get
            Return _transparent
        End Get
        Set(ByVal value As Boolean)
            If _transparent = value Then
                Return
            End If
            _transparent = value
            ' Transparency is a creation-time style bit, and it defaults to true through both the
            ' field and DEF_TRANSPARENT.
            RecreateControl()
        End Set
    End Property

    <Category("NetAnimation")> <Description("Gets/sets whether the animation is played using a timer instead of a separate thread.")> <DefaultValue(DEF_USE_TIMER)> Public Property UseTimer As Boolean
        Get
            Return _useTimer
        End Get
        Set(ByVal value As Boolean)
            If _useTimer = value Then
                Return
            End If
            _useTimer = value
            ' Switching between timer and thread playback needs a new window, because the style is
            ' fixed at creation.
            RecreateControl()
        End Set
    End Property

#End Region
#Region "NotUsed Overridable items"

    ''' <summary>
    ''' These shadows keep the base behaviour but hide the members from the property grid and
    ''' IntelliSense, since this control has no text, font or input.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DefaultValue(False)> Public Shadows Property TabStop() As Boolean
        Get
            Return MyBase.TabStop
        End Get
        Set(ByVal Value As Boolean)
            MyBase.TabStop = Value
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Color)
            MyBase.ForeColor = Value
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Property ImeMode() As System.Windows.Forms.ImeMode
        Get
            Return MyBase.ImeMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ImeMode)
            MyBase.ImeMode = Value
        End Set
    End Property
#End Region
End Class
End Namespace
