Imports System.ComponentModel
Imports System
Imports System.IO

<DefaultEvent("StateChanged"), ToolboxBitmap(GetType(NetAnimation), "NetAnimation.bmp"), DefaultProperty("FileName")> _
Partial Public Class NetAnimation
    Inherits CommonControlBase

#Region "Animation Type"

    <Description("Enumerations of animation sources")> _
    Public Enum AnimationType
        ''' <summary>
        ''' Only AviFile reads FileName. Every other member writes a clip embedded in the resources
        ''' to the temporary folder and opens that copy.
        ''' </summary>
        <Description("The specified file is used (see FileName property)")> AviFile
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

    ''' <summary>
    ''' Constants used
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DefaultAnimationMode As AnimationType = AnimationType.AviFile
    Private Const DefaultAutoCenter As Boolean = False
    Private Const DefaultAutoPlay As Boolean = False
    Private Const DefaultBorderStyle As BorderStyle = Windows.Forms.BorderStyle.Fixed3D
    ''' <summary>
    ''' Passed as the repetition count for endless play.
    ''' </summary>
    Private Const DefaultRepetitions As Integer = -1
    ''' <summary>
    ''' Passed as the end frame to mean the last frame of the clip.
    ''' </summary>
    Private Const DefaultFrame As Integer = -1
    ''' <summary>
    ''' Upper bound for start and end frames, 65535, so each fits in 16 bits when combined.
    ''' </summary>
    Private Const MaxFrame As Integer = &HFFFF
    Private Const DefaultTransparent As Boolean = True
    Private Const DefaultUseTimer As Boolean = False

    ''' <summary>
    ''' Variables used
    ''' </summary>
    ''' <remarks></remarks>
    Private hAVIClip As IntPtr = IntPtr.Zero
    Private eAnimationMode As AnimationType = DefaultAnimationMode
    Private bAutoCenter As Boolean = False
    Private bAutoPlay As Boolean = False
    Private sBorderStyle As BorderStyle = DefaultBorderStyle
    Private sFileName As String = String.Empty
    Private bIsOpen As Boolean = False
    Private bPlaying As Boolean = False
    Private bTransparent As Boolean = True
    Private bUseTimer As Boolean = False

    ''' <summary>
    ''' Initialization of components 
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so styles and TabStop are set before the
        ' control joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If container IsNot Nothing Then
            ' Adding the control to the container means disposing the container also disposes this
            ' control.
            container.Add(Me)
        End If

    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        '-----------------------------------------------------------

        'Control state 
        SetStyle(ControlStyles.Selectable, False)
        TabStop = False

    End Sub

    Private Sub CleanUp()
        ' Dispose runs this before the base dispose, so the clip is closed while the window handle
        ' can still receive messages.
        Me.Close()

    End Sub

#Region "State Changed Event"


    ''' <summary>
    ''' Only the identity of this object matters. It is the key for this event's handler list in
    ''' Events.
    ''' </summary>
    Private Shared ReadOnly EventStateChanged As Object = New Object

    ''' <summary>
    ''' The RaiseEvent block is empty, so RaiseEvent StateChanged does nothing. OnStateChanged is
    ''' the only path that calls the handlers.
    ''' </summary>
    <Description("Invoked when the animation starts and ends playing.")> _
    Public Custom Event StateChanged As EventHandler
        AddHandler(ByVal value As EventHandler)
            Me.Events.AddHandler(EventStateChanged, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            Me.Events.RemoveHandler(EventStateChanged, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        End RaiseEvent
    End Event

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Closes the animation control.This will close any open animations 
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Closes the currently opened animation file")> _
    Public Sub [Close]()
        ' Playing is cleared through Stop before the clip is closed, so the control is never left
        ' closed while still flagged as playing.
        If Me.Playing Then
            Me.Stop()
        End If
        If bIsOpen Then
            ' Without a window handle the open flag stays set. OnHandleCreated resets it when the
            ' handle is next created.
            If Not Me.IsHandleCreated Then Return
            bIsOpen = False
            ' Sending the open message with no file name makes the animation control close its
            ' current clip.
            NativeMethods.SendMessage(Me.Handle, NativeMethods.ACM_OPEN, IntPtr.Zero, IntPtr.Zero)
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Recreates control if color was changed
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        ' The native window is rebuilt only while a clip is open. RecreateControl then closes the
        ' clip and restarts playback if it was playing.
        If Me.IsOpen Then RecreateControl()
    End Sub

    ''' <summary>
    ''' Open animation if AutoPlay property is set to true
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' A newly created native window has no clip loaded. The flags are reset so IsOpen and
        ' Playing match it before AutoPlay reopens.
        bIsOpen = False
        bPlaying = False
        MyBase.OnHandleCreated(e)
        If Me.AutoPlay Then Me.Open()

    End Sub

    ''' <summary>
    ''' Raise Control State Changed event 
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnStateChanged(ByVal e As System.EventArgs)
        ' Callers pass EventArgs.Empty rather than Nothing.
        If e Is Nothing Then Throw New ArgumentNullException("e")
        Dim handler As System.EventHandler = DirectCast(Me.Events(EventStateChanged), System.EventHandler)
        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens an animation file 
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <remarks></remarks>
    <Description("Opens the specified avi animation file")> _
    Public Sub Open(ByVal filename As String)
        SetAnimation(AnimationType.AviFile, filename)
    End Sub

    ''' <summary>
    ''' Open animation file specified by the FileName Property
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Opens the avi animation source specified by the AnimationSource property")> _
    Public Sub Open()
        SetAnimation(Me.AnimationMode, Me.FileName)
    End Sub

    ''' <summary>
    ''' Plays an animation from the animation source and set the play repetitions 
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="Repetitions"></param>
    ''' <param name="StartFrame"></param>
    ''' <param name="EndFrame"></param>
    ''' <remarks></remarks>
    <Description("Plays the specified file")> _
    Public Sub Play(ByVal sFileName As String, ByVal Repetitions As Integer, ByVal StartFrame As Integer, ByVal EndFrame As Integer)
        SetAndPlayAnimation(AnimationType.AviFile, sFileName, Repetitions, StartFrame, EndFrame)
    End Sub

    ''' <summary>
    ''' Plays an animation from the animation source and set the play repetitions.
    ''' Begins with first frame and ends with last frame
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="Repetitions"></param>
    ''' <remarks></remarks>
    <Description("Plays the specified file")> _
        Public Sub Play(ByVal sFileName As String, ByVal Repetitions As Integer)
        Play(sFileName, Repetitions, 0, DefaultFrame)
    End Sub

    ''' <summary>
    '''  Plays an animation from the animation source
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <remarks></remarks>
    <Description("Plays the specified file")> _
     Public Sub Play(ByVal sFileName As String)
        Play(sFileName, DefaultRepetitions)
    End Sub

    ''' <summary>
    ''' Plays the animation set by animationsource and the number of repetitions required.
    ''' Begins with the start frame and ends with the end frame.
    ''' </summary>
    ''' <param name="Repetitions"></param>
    ''' <param name="StartFrame"></param>
    ''' <param name="EndFrame"></param>
    ''' <remarks></remarks>
    <Description("Plays the AnimationSource a specified number of times starting with a particular frame and ending with a particular frame.")> _
    Public Sub Play(ByVal Repetitions As Integer, ByVal StartFrame As Integer, ByVal EndFrame As Integer)
        SetAndPlayAnimation(Me.AnimationMode, Me.FileName, Repetitions, StartFrame, EndFrame)
    End Sub

    ''' <summary>
    ''' Plays the animation set by animationsource and the number of repetitions required
    ''' </summary>
    ''' <param name="Repetitions"></param>
    ''' <remarks></remarks>
    <Description("Plays the AnimationSource a specified number of times")> _
    Public Sub Play(ByVal Repetitions As Integer)
        Play(Repetitions, 0, DefaultFrame)
    End Sub

    ''' <summary>
    ''' Plays the animation specified by the animation source, forever
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Plays the animation specified by the AnimationSource property")> _
    Public Sub Play()
        Play(DefaultRepetitions, 0, DefaultFrame)
    End Sub

    ''' <summary>
    ''' Indicates when the animation begins and ends playing
    ''' </summary>
    ''' <param name="m"></param>
    ''' <param name="notificationCode"></param>
    ''' <remarks></remarks>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, UnmanagedCode:=True)> _
    Protected Overrides Sub ProcessCommandMessage(ByRef m As System.Windows.Forms.Message, ByVal notificationCode As Integer)
        Select Case notificationCode
            Case 1
                bPlaying = True
                ' Playing is updated before the handlers run, so a handler reading Playing sees
                ' the new state.
                OnStateChanged(EventArgs.Empty)
            Case 2
                bPlaying = False
                OnStateChanged(EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Sets the animation type and file and opens the animation.
    ''' Closes the currently opened animation file
    ''' </summary>
    ''' <param name="targettype"></param>
    ''' <param name="targetFile"></param>
    ''' <remarks></remarks>
    Private Sub SetAnimation(ByVal targettype As AnimationType, ByVal targetFile As String)
        ' Before the handle exists this does nothing. With AutoPlay set, OnHandleCreated opens the
        ' source later.
        If Not Me.IsHandleCreated Then Return
        If Me.IsOpen Then
            If targettype = eAnimationMode Then
                ' A built-in clip that is already open is kept as is. Only a different file or a
                ' different type forces a reopen.
                If eAnimationMode <> AnimationType.AviFile Then Return
                If targetFile = sFileName Then Return
            End If
        End If
        Me.Close()

        ' The new source is recorded before the native open. A failed open still changes
        ' AnimationMode and FileName and leaves IsOpen False.
        eAnimationMode = targettype
        If targettype = AnimationType.AviFile Then
            sFileName = targetFile
        End If

        Dim ok As IntPtr = New IntPtr(0)
        ' targetFile is reused for the resolved path. For built-in types the caller's argument is
        ' ignored. For AviFile this is the sFileName stored above.
        targetFile = GetAnimationFileName()
        ' An empty path from a failed resolve, or a missing file, leaves ok at zero. IsOpen is
        ' then False and later Play calls return without playing.
        If targetFile.Length > 0 AndAlso File.Exists(targetFile) Then
            ok = NativeMethods.SendMessage(Me.Handle, NativeMethods.ACM_OPEN, IntPtr.Zero, targetFile)
        End If

        bIsOpen = ok <> IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Gets the path of the animation file; built-in animations are written to the temporary folder first
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAnimationFileName() As String
        Dim FileNamePath As String = ""
        Dim filepath As String = ""
        Try
            ' Built-in clips are written to the user's temporary folder under fixed names.
            Dim tempdir As String = My.Computer.FileSystem.SpecialDirectories.Temp
            ' Adds the separator so the concatenation forms a path, for example C:\Temp plus
            ' FileCopy.avi gives C:\Temp\FileCopy.avi.
            If Not tempdir.EndsWith("\") Then tempdir &= "\"

            Select Case eAnimationMode

                Case AnimationType.EmptyRecycleBin
                    filepath = tempdir & "EmpryRecycleBin.avi"
                    ' Every open deletes and rewrites the file from resources, so each open reads
                    ' a fresh copy of the embedded bytes, unless another control holds it open.
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.EmpryRecycleBin)

                Case AnimationType.FileCopy
                    filepath = tempdir & "FileCopy.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FileCopy)

                Case AnimationType.FileDelete
                    filepath = tempdir & "FileDelete.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FileDelete)

                Case AnimationType.FileDeleteToRecycle
                    filepath = tempdir & "FileDeleteToRecycle.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FileDeleteToRecycle)

                Case AnimationType.FileMove
                    filepath = tempdir & "FileMove.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FileMove)

                Case AnimationType.FindComputer
                    filepath = tempdir & "FindComputer.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FindComputer)

                Case AnimationType.FindFile
                    filepath = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "FindFile.avi")
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FindFile)

                Case AnimationType.FindFolder
                    filepath = tempdir & "FindFolder.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FindFolder)

                Case AnimationType.FindInternet
                    filepath = tempdir & "FindInternet.avi"
                    If File.Exists(filepath) Then File.Delete(filepath)
                    File.WriteAllBytes(filepath, My.Resources.FindInternet)

                ' Relies on SetAnimation having stored the requested file name before this call.
                Case AnimationType.AviFile
                    filepath = sFileName

            End Select
            FileNamePath = filepath
        Catch
            ' A copy that another control holds open cannot be replaced, so it is used as it is.
            FileNamePath = If(File.Exists(filepath), filepath, "")

        End Try
        Return FileNamePath
    End Function

    ''' <summary>
    ''' Set down and formats the animation
    ''' </summary>
    ''' <param name="targettype"></param>
    ''' <param name="targetFile"></param>
    ''' <param name="Repetitions"></param>
    ''' <param name="StartFrame"></param>
    ''' <param name="EndFrame"></param>
    ''' <remarks></remarks>
    Private Sub SetAndPlayAnimation(ByVal targettype As NetAnimation.AnimationType, ByVal targetFile As String, ByVal Repetitions As Integer, ByVal StartFrame As Integer, ByVal EndFrame As Integer)
        License.CheckLicence()
        SetAnimation(targettype, targetFile)
        If Not IsOpen Then Return
        If Not Me.IsHandleCreated Then Return

        ' Each frame index is capped at 65535 before the two are packed together. -1 is unaffected
        ' by Math.Min, so the "last frame" value passes through.
        StartFrame = Math.Min(StartFrame, MaxFrame)
        EndFrame = Math.Min(EndFrame, MaxFrame)

        'Combine start and end frame
        Dim prmFrames As Integer = NativeMethods.MakeLong(StartFrame, EndFrame)

        ' wParam carries the repetition count and lParam the packed start and end frames. For
        ' example, Seek(5) sends 1 repetition with both frames at 5.
        NativeMethods.SendMessage(Me.Handle, 1125, New IntPtr(Repetitions), New IntPtr(prmFrames))
    End Sub

    ''' <summary>
    ''' Sets animated mode and recreates custom control
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RecreateControl()
        ' Captured first because Close stops playback and clears Playing.
        Dim oldPlaying As Boolean = Me.Playing
        If Me.IsHandleCreated Then
            If Me.IsOpen Then
                Me.Close()
                ' Stop does not raise StateChanged, so the event is raised here after the forced
                ' close.
                OnStateChanged(EventArgs.Empty)
            End If
        End If

        MyBase.RecreateControl()

        ' OnHandleCreated may already have started playback under AutoPlay. Play is called only if
        ' it did not. The restart loops forever from the first frame, so an earlier repetition
        ' count or frame range is not restored.
        If oldPlaying AndAlso Not Playing Then
            Play()
        End If
    End Sub

    ''' <summary>
    ''' Positions the animation at the specified frame 
    ''' </summary>
    ''' <param name="Frame"></param>
    ''' <remarks></remarks>
    <Description("Positions the animation at the specified frame")> _
    Public Sub Seek(ByVal Frame As Integer)
        ' Playing once with equal start and end frames leaves that frame displayed. Frames above
        ' 65535 are capped.
        Me.Play(1, Frame, Frame)
    End Sub

    ''' <summary>
    ''' Stops playing the current animation 
    ''' </summary>
    ''' <remarks>Sends the stop message to the animation control</remarks>
    <Description("Stops playing the current animation")> _
    Public Sub [Stop]()
        If Not Me.IsOpen Then Return
        If Not Me.IsHandleCreated Then Return

        NativeMethods.SendMessage(Me.Handle, 1126, IntPtr.Zero, IntPtr.Zero)
        ' Playing is cleared here without raising StateChanged.
        bPlaying = False
    End Sub

    ''' <summary>
    ''' Windows control functions
    ''' </summary>
    ''' <param name="m"></param>
    ''' <remarks>To support transarency it is necessary to draw and set parent background </remarks>
    <System.Diagnostics.DebuggerStepThrough(), System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, UnmanagedCode:=True)> _
     Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The code treats lParam as a screen point, with x in the low 16 bits and y in the high 16
        ' bits. For example, &H320064 gives x = 100 and y = 50, which PointToClient converts
        ' before the bounds test.
        If m.Msg = &H84 Then
            Dim lParam As IntPtr = m.LParam
            Dim lp As Int32 = CInt((lParam.ToInt64() << 32) >> 32) ' the low 32 bits: a 64-bit lParam holds them unsigned
            Dim x As Integer = (lp << 16) >> 16 ' sign-extended, as x is negative left of the primary monitor
            Dim y As Integer = lp >> 16
            Dim pos As Point = PointToClient(New Point(x, y))
            If ClientRectangle.Contains(pos) Then
                m.Result = New IntPtr(&H1)
            Else
                m.Result = New IntPtr(18)
            End If
            ' The base handler is skipped for this message.
            Exit Sub
        End If

        ' Only while a clip is open is wParam used as a device context and the background painted
        ' here. Otherwise the base handler runs.
        If m.Msg = &H14 AndAlso m.WParam <> IntPtr.Zero AndAlso Me.IsOpen Then
            Dim hgraph As Graphics = Nothing
            Dim eventargs As PaintEventArgs = Nothing
            Try
                hgraph = Graphics.FromHdc(m.WParam)
                Dim rc As New NativeMethods.RECT
                NativeMethods.GetWindowRect(New Runtime.InteropServices.HandleRef(Me, Me.Handle), rc)
                eventargs = New PaintEventArgs(hgraph, Me.RectangleToClient(rc.ToRectangle()))
                OnPaintBackground(eventargs)
                ' A nonzero result is returned and the base handler is not called, so the default
                ' painting is suppressed.
                m.Result = New IntPtr(&H1)
            Finally
                If Not eventargs Is Nothing Then eventargs.Dispose()
                If Not hgraph Is Nothing Then hgraph.Dispose()
            End Try
        Else
            MyBase.WndProc(m)
        End If

    End Sub

#End Region

#Region "Control Properties"

    ''' <summary>
    ''' Gets/sets the source of the animation
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Gets/sets the source of the animation"), Category("NetAnimation"), DefaultValue(DefaultAnimationMode)> _
    Public Property AnimationMode() As AnimationType
        Get
            Return eAnimationMode
        End Get
        Set(ByVal value As AnimationType)
            ' Setting the current value returns before validation, so it never throws and never
            ' restarts playback.
            If eAnimationMode = value Then Return
            If Not System.Enum.IsDefined(GetType(AnimationType), value) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException("value", CInt(value), GetType(AnimationType))
            End If
            ' Captured before Close clears Playing, so playback resumes with the new source after
            ' the switch.
            Dim oldPlaying As Boolean = Me.Playing
            Me.Close()

            eAnimationMode = value
            If Me.AutoPlay OrElse oldPlaying Then
                ' Play opens the new source. Without a handle, it does nothing.
                Play()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets whether the animation is centered in the control
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Gets/sets whether the animation is centered in the control"), Category("NetAnimation"), DefaultValue(DefaultAutoCenter)> _
    Public Property AutoCenter() As Boolean
        Get
            Return bAutoCenter
        End Get
        Set(ByVal value As Boolean)
            If bAutoCenter = value Then Return
            bAutoCenter = value
            ' These flags become window styles in CreateParams, so they take effect only when the
            ' native window is recreated.
            RecreateControl()
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets whether the animation should automatically play
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Gets/sets whether the animation should automatically play"), Category("NetAnimation"), DefaultValue(DefaultAutoPlay)> _
    Public Property AutoPlay() As Boolean
        Get
            Return bAutoPlay
        End Get
        Set(ByVal value As Boolean)
            If bAutoPlay = value Then Return
            bAutoPlay = value
            RecreateControl()
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the border style rendered around the control
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Border style rendered around the control."), Category("NetAnimation"), DefaultValue(DefaultBorderStyle)> _
    Public Overloads Property BorderStyle() As BorderStyle
        Get
            Return sBorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            If sBorderStyle = value Then Return
            If Not System.Enum.IsDefined(GetType(BorderStyle), value) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException("value", CInt(value), GetType(BorderStyle))
            End If
            sBorderStyle = value
            ' Without a handle only the field changes. AddBorderStyle applies it from CreateParams
            ' when the window is created.
            If Me.IsHandleCreated Then
                UpdateBorderStyle(value)
                RecreateControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the animation control type 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CommonControlType() As CommonControlBase.CommonControlClasses
        Get
            Return CommonControlClasses.AnimateClass
        End Get
    End Property

    ''' <summary>
    ''' Gets the creation parameters of the control 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.InheritanceDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode), _
         System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams

            ' Creates the native animation window class. The style bits below come from the
            ' AutoCenter, AutoPlay, Transparent and UseTimer properties.
            cp.ClassName = "SysAnimate32"
            cp.Caption = String.Empty

            Me.AddBorderStyle(cp, sBorderStyle)

            If Me.AutoCenter Then
                cp.Style = cp.Style Or &H1                      'ACS_CENTER
            End If

            If Me.AutoPlay Then
                cp.Style = cp.Style Or &H4                      'ACS_AUTOPLAY
            End If

            If Me.Transparent Then
                cp.Style = cp.Style Or &H2                      'ACS_TRANSPARENT
            End If

            If Me.UseTimer Then
                cp.Style = cp.Style Or &H8                      'ACS_TIMER
            End If

            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Default IME 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property DefaultImeMode() As System.Windows.Forms.ImeMode
        Get
            Return Windows.Forms.ImeMode.Disable
        End Get
    End Property

    ''' <summary>
    ''' Default control size 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(184, 60)
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the filename for the animation source 
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(""), Category("NetAnimation"), Description("Gets/sets the filename of the animation to play")> _
    Public Property FileName() As String
        Get
            Return sFileName
        End Get
        Set(ByVal value As String)
            If sFileName = value Then Return

            ' Computed before Stop, which clears Playing, so an AviFile clip that was playing is
            ' restarted with the new name.
            Dim resetAnimation As Boolean = Me.Playing AndAlso eAnimationMode = AnimationType.AviFile
            If eAnimationMode = AnimationType.AviFile AndAlso Me.Playing Then
                Me.Stop()
            End If

            ' A built-in clip stays open when only the file name changes.
            If eAnimationMode = AnimationType.AviFile AndAlso Me.IsOpen Then
                Me.Close()
            End If

            sFileName = value
            If AutoPlay OrElse resetAnimation Then
                ' Play with a file name switches AnimationMode to AviFile. With AutoPlay set,
                ' assigning FileName while a built-in clip is shown changes the mode.
                Play(value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns true if an animation is currently opened 
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Indicates if an animation is currently opened"), Browsable(False)> _
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return bIsOpen
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the animation is currently playing
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False), Description("Indicates if the animation is currently playing")> _
    Public ReadOnly Property Playing() As Boolean
        Get
            Return bPlaying
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets whether the animation is displayed transparently
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(DefaultTransparent), Category("NetAnimation"), Description("Gets/sets whether the animation is displayed transparently")> _
    Public Property Transparent() As Boolean
        Get
            Return bTransparent
        End Get
        Set(ByVal value As Boolean)
            If bTransparent = value Then Return
            bTransparent = value
            RecreateControl()
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets wether the animation is played using a timer or a separate thread
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(DefaultUseTimer), Category("NetAnimation"), Description("Gets/sets whether the animation is played using a timer instead of a separate thread.")> _
    Public Property UseTimer() As Boolean
        Get
            Return bUseTimer
        End Get
        Set(ByVal value As Boolean)
            If bUseTimer = value Then Return
            bUseTimer = value
            RecreateControl()
        End Set
    End Property

#Region " Hide Inherited Properties For Designer "

    ''' <summary>
    ''' The hidden members below only forward to the base control. They are kept out of the designer
    ''' and the editor list.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property [Text]() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Matches the TabStop = False set in the constructor, so the designer does not serialize it.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DefaultValue(False)> _
    Public Shadows Property [TabStop]() As Boolean
        Get
            Return MyBase.TabStop
        End Get
        Set(ByVal Value As Boolean)
            MyBase.TabStop = Value
        End Set
    End Property
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property [Font]() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property [ForeColor]() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property [ImeMode]() As System.Windows.Forms.ImeMode
        Get
            Return MyBase.ImeMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ImeMode)
            MyBase.ImeMode = Value
        End Set
    End Property

#End Region

#End Region

End Class
