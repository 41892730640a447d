' Shows one image in a control and plays its frames using the framework's ImageAnimator. Each
' Paint draws the current frame, either stretched to the client area or at its own size, and
' either centered or at the top-left. The Animated setter registers FrameChanged with
' ImageAnimator; each frame tick invalidates the control, and Paint calls UpdateFrames to move to
' the next frame. LoadFromFile and the Image setter stop animation, dispose the old image, raise
' OnChange and restart if AutoAnimate is on; any failure there releases the image. Many inherited
' members are shadowed with empty bodies and hidden from the editor, so assignments to them are
' discarded.
Imports System.Drawing.Imaging
Imports System.ComponentModel

Namespace Brarevia.NetGIFAnimate
''' <summary>
''' Defaults to the Image property and Click event in the designer; the class members below share
''' the single FImage field as their only image state.
''' </summary>
<DefaultProperty("Image"), DefaultEvent("Click"), ToolboxBitmap(GetType(GIFAnimate), "GIFAnimate.bmp")> _
Public Class GIFAnimate

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so InitializeComponent has
        ' already run before the control is added to the container, which disposes it with the
        ' container.
        MyClass.New()
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised after FImage has been replaced, by both LoadFromFile and the Image setter, before any
    ''' automatic restart of the animation.
    ''' </summary>
    Public Event OnChange()
    Public Event OnStartAnimate()
    ''' <summary>
    ''' Raised whenever Animated is set to False with an image present outside design mode, even if
    ''' the animation was not running.
    ''' </summary>
    Public Event OnStopAnimate()

    ''' <summary>
    ''' Becomes True only after ImageAnimator.Animate has registered FImage; in design mode it stays
    ''' False because no animation is started there.
    ''' </summary>
    Private FAnimated As Boolean = False
    ''' <summary>
    ''' When True, loading or assigning an image immediately sets Animated to True, which throws for
    ''' an image that cannot be animated.
    ''' </summary>
    Private FAutoAnimate As Boolean = True
    Private FAutoCenter As Boolean = True
    Private FAutoFit As Boolean = True
    Private FBorderStyle As BorderStyle = BorderStyle.FixedSingle
    ''' <summary>
    ''' Owned by the control: it is disposed when replaced, by ReleaseImage and when the control is
    ''' disposed, so callers must not dispose an image they passed in.
    ''' </summary>
    Private FImage As Image = Nothing

    ''' <summary>
    ''' Returns 0 when there is no image, when the image has no time dimension, or when
    ''' GetFrameCount throws; a GIF with 12 animation frames returns 12.
    ''' </summary>
    <Description("Gets total number of frames in the anumation file")> _
    Public Function FramesCount() As Integer
        Dim FrameDimension As FrameDimension = Me.GetFrameDimension()
        Try
            FramesCount = 0
            If (FImage IsNot Nothing) Then
                If (FrameDimension IsNot Nothing) Then
                    FramesCount = FImage.GetFrameCount(FrameDimension)
                End If
            End If
        Catch ex As Exception
            FramesCount = 0
        Finally
            If (FrameDimension IsNot Nothing) Then
                FrameDimension = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Scans the image's dimension list for the Time GUID and wraps the first match in a new
    ''' FrameDimension; returns Nothing when there is no image or no time dimension, which callers
    ''' treat as "no frames to select".
    ''' </summary>
    Private Function GetFrameDimension() As FrameDimension
        Dim Guid As Guid = System.Drawing.Imaging.FrameDimension.Time.Guid
        Dim FrameDimension As FrameDimension = Nothing
        If (FImage IsNot Nothing) Then
            Dim IndexGuid As Integer = 0
            For IndexGuid = 0 To (FImage.FrameDimensionsList.Length - 1)
                If (FImage.FrameDimensionsList(IndexGuid).Equals(Guid)) Then
                    FrameDimension = New System.Drawing.Imaging.FrameDimension _
                                    (FImage.FrameDimensionsList(IndexGuid))
                    ' Stops at the first match, since the list holds each dimension GUID once.
                    Return FrameDimension
                End If
            Next IndexGuid
        End If
        Return FrameDimension
    End Function

    ''' <summary>
    ''' Stops animation and disposes the owned image so ImageAnimator no longer holds a registration
    ''' for this control's handler.
    ''' </summary>
    Private Sub GIFAnimate_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Call ReleaseImage()
    End Sub

    Private Sub GIFAnimate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'start animation automatically (auto animate == true)
        If (Me.FAutoAnimate = True) Then
            ' Has an effect only if an image was already assigned before Load; with FImage still
            ' Nothing the Animated setter does nothing.
            Me.Animated = True
        End If
    End Sub

    Private Sub GIFAnimate_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Try
            If (Me.FImage IsNot Nothing) Then
                If (Not Me.DesignMode) Then
                    ' Moves every registered animated image to the frame due now; FrameChanged
                    ' only invalidates, so this call is what actually advances the frame. In
                    ' design mode nothing is registered, so it is skipped.
                    ImageAnimator.UpdateFrames()
                End If

                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

                Dim IW As Integer
                Dim IH As Integer
                ' AutoFit stretches the image to the whole client area without keeping its aspect
                ' ratio; otherwise the image's own pixel size is used.
                If (Me.FAutoFit = True) Then
                    IW = Me.ClientRectangle.Width
                    IH = Me.ClientRectangle.Height
                Else
                    IW = Me.FImage.Width
                    IH = Me.FImage.Height
                End If

                Dim IX As Integer
                Dim IY As Integer
                If Me.FAutoCenter = True Then
                    ' Integer division centers the image: a 200x100 client with a 50x40 image
                    ' gives IX=100-25=75 and IY=50-20=30. With AutoFit on, both halves are equal,
                    ' so the offset is always 0. An image wider than the client gives a negative
                    ' offset and is cropped on both sides.
                    IX = Me.ClientRectangle.Width \ 2 - IW \ 2
                    IY = Me.ClientRectangle.Height \ 2 - IH \ 2
                Else
                    IX = 0
                    IY = 0
                End If

                ' Any exception while drawing is caught by the empty handler below, so a failed
                ' frame simply leaves the background as painted.
                e.Graphics.DrawImage(Me.FImage, IX, IY, IW, IH)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stops the animation, replaces the image with one read from disk, raises OnChange, then
    ''' restarts the animation or just repaints. A missing file or any load error is rethrown
    ''' wrapped, and the current image is released as well.
    ''' </summary>
    <Description("Load an image to animate form file name")> _
    Public Sub LoadFromFile(ByVal FileName As String)
        Dim ErrorOnTry As Boolean = False
        Try
            If (System.IO.File.Exists(FileName)) Then

                'Don't animate
                Me.Animated = False
                ' Animation is stopped first so the old image is unregistered from ImageAnimator
                ' before it is disposed.
                If (Me.FImage IsNot Nothing) Then Me.FImage.Dispose()

                'load from file
                Me.FImage = Image.FromFile(FileName, True)

                'raise change
                RaiseEvent OnChange()

                'animate
                If (Me.FAutoAnimate) Then
                    Me.Animated = True
                Else
                    ' Without auto-animation the new image's first frame is drawn by a normal
                    ' repaint.
                    Me.Invalidate()
                End If
            Else
                ' Thrown inside the Try, so a missing file also releases the image currently
                ' shown.
                Throw New System.Exception("File not found")
            End If
        Catch ex As Exception
            ErrorOnTry = True
            ' Keeps the original message and nests the original exception as InnerException;
            ' ErrorOnTry makes the Finally block clean up only on failure.
            Throw New System.Exception(ex.Message, ex)
        Finally
            If (ErrorOnTry = True) Then
                ' Also covers the case where the file loaded but Animated threw because the image
                ' cannot be animated: the new image is disposed, and Refresh repaints right away
                ' with no image.
                Call ReleaseImage()
                Me.Refresh()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' ImageAnimator calls this when a frame's delay has passed; it only marks the control for
    ''' repainting, and the Paint handler does the frame change.
    ''' </summary>
    Private Sub FrameChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Sets Animated to False before disposing, so StopAnimate runs while the image is still valid;
    ''' calling it with no image only resets the flag.
    ''' </summary>
    Private Sub ReleaseImage()
        Me.Animated = False
        If Me.FImage IsNot Nothing Then
            Me.FImage.Dispose()
            Me.FImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Stops any running animation and selects frame Index of the time dimension, so the control
    ''' stays on that frame; ShowFrame(0) shows the first frame. With no image or no time dimension
    ''' it does nothing.
    ''' </summary>
    <Description("Diaplay specified frame index")> _
    Public Sub ShowFrame(ByVal Index As Integer)
        Dim FrameDimension As FrameDimension = Me.GetFrameDimension()
        Try
            If (Me.FImage IsNot Nothing) Then
                If (FrameDimension IsNot Nothing) Then
                    If (Me.Animated) Then
                        Me.Animated = False
                    End If
                    Me.FImage.SelectActiveFrame(FrameDimension, Index)
                    ' Invalidate, not UpdateFrames, is enough here because SelectActiveFrame
                    ' already changed the frame that Paint will draw.
                    Me.Invalidate()
                End If
            End If
        Finally
            If (Not (FrameDimension Is Nothing)) Then
                FrameDimension = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Setting True registers FrameChanged with ImageAnimator and raises OnStartAnimate; it throws
    ''' when the image cannot be animated. Setting False unregisters it and raises OnStopAnimate.
    ''' With no image or in design mode, only the flag is updated on the False path and nothing
    ''' happens on the True path.
    ''' </summary>
    <Category("GIFAnimate"), Description("Gets/Sets animation Play (True) or Stop (False)")> _
    <DefaultValue(False)> _
    Public Property Animated() As Boolean
        Get
            Return FAnimated
        End Get
        Set(ByVal value As Boolean)
            ' Runs first on every set, in both directions, so this check also runs on every path
            ' that stops animation, including ReleaseImage.
            License.Validate()
            If (value = True) Then
                If (Not (Me.FImage Is Nothing)) Then
                    If (Me.DesignMode = False) Then
                        If (ImageAnimator.CanAnimate(Me.FImage)) Then
                            Me.FAnimated = True
                            ' The same delegate target must be passed to StopAnimate later, which
                            ' is why both calls use AddressOf Me.FrameChanged.
                            ImageAnimator.Animate(Me.FImage, AddressOf Me.FrameChanged)
                            RaiseEvent OnStartAnimate()
                        Else
                            Throw New System.Exception("Image cannot be animated")
                        End If
                    End If
                End If
            Else
                If (Not (Me.FImage Is Nothing)) Then
                    If (Me.DesignMode = False) Then
                        ImageAnimator.StopAnimate(Me.FImage, AddressOf Me.FrameChanged)
                        RaiseEvent OnStopAnimate()
                    End If
                End If
                ' Cleared even when there is no image or the control is in design mode, so the
                ' flag is False after any False assignment.
                Me.FAnimated = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter also sets Animated to the same value, so turning it on with a still image throws,
    ''' and turning it off stops the current animation.
    ''' </summary>
    <Category("GIFAnimate"), DefaultValue(True)> _
    <Description("Gets/Sets image file name to animate")> _
    Public Property AutoAnimate() As Boolean
        Get
            Return Me.FAutoAnimate
        End Get
        Set(ByVal Value As Boolean)
            Me.FAutoAnimate = Value
            Me.Animated = Value
        End Set
    End Property

    ''' <summary>
    ''' Read on each Paint; the setter repaints immediately only in design mode, and at run time the
    ''' change shows on the next frame or invalidation.
    ''' </summary>
    <Category("GIFAnimate"), DefaultValue(True)> _
    <Description("Gets/Sets whether image frames should be centered on client area control")> _
    Public Property AutoCenter() As Boolean
        Get
            Return Me.FAutoCenter
        End Get
        Set(ByVal Value As Boolean)
            Me.FAutoCenter = Value
            ' Has a visible effect only when AutoFit is False, because a fitted image always gets
            ' offset 0.
            If (Me.FImage IsNot Nothing) Then
                If Me.DesignMode Then
                    Invalidate()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read on each Paint; as with AutoCenter, an immediate repaint happens only in design mode.
    ''' </summary>
    <Category("GIFAnimate"), DefaultValue(True)> _
    <Description("Gets/Sets whether image frames should be painted on entire client area control.")> _
    Public Property AutoFit() As Boolean
        Get
            Return Me.FAutoFit
        End Get
        Set(ByVal Value As Boolean)
            Me.FAutoFit = Value
            If (Me.FImage IsNot Nothing) Then
                If (Me.DesignMode) Then
                    Invalidate()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Takes ownership of the assigned image: the previous one is stopped and disposed unless it is
    ''' the same instance. Assigning Nothing clears the control and raises OnChange.
    ''' </summary>
    <Category("GIFAnimate"), DefaultValue(CStr(Nothing))> _
    <Description("Gets/Sets image object to animate (must be GIF format)")> _
    Public Property Image() As Image
        Get
            Return Me.FImage
        End Get
        Set(ByVal value As Image)
            Dim ErrorOnTry As Boolean = False
            Try
                If (Me.FImage IsNot Nothing) Then
                    Me.Animated = False
                    ' Reassigning the current instance skips Dispose, so the same image can be set
                    ' again and restarted.
                    If (Me.FImage IsNot value) Then Me.FImage.Dispose()
                    Me.FImage = Nothing
                End If

                Me.FImage = value

                RaiseEvent OnChange()

                If (Me.FImage IsNot Nothing) Then
                    If (Me.FAutoAnimate) Then
                        ' An image that cannot be animated throws here when AutoAnimate is on; the
                        ' Finally block then disposes the value just assigned.
                        Me.Animated = True
                    End If
                End If
                Me.Invalidate()
            Catch ex As Exception
                ErrorOnTry = True
                Throw New System.Exception(ex.Message, ex)
            Finally
                If (ErrorOnTry = True) Then
                    ' On any failure the image, including the caller's value, is disposed and
                    ' cleared, and the control repaints at once.
                    Call ReleaseImage()
                    Me.Refresh()
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The members from here on shadow inherited ones and hide them from IntelliSense. The events
    ''' declared here are never raised in this class, and the empty On... methods hide the base
    ''' versions when called through a GIFAnimate reference.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnAutoSizeChanged(ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Has no body, so it returns the default enumeration value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetAutoSizeMode() As AutoSizeMode
    End Function
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetAutoSizeMode(ByVal mode As AutoSizeMode)

    End Sub
    ''' <summary>
    ''' The getter still reports the base value; the setter discards assignments, and the hidden
    ''' serialization keeps the designer from writing the property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoSizeMode() As AutoSizeMode
        Get
            Return MyBase.AutoSizeMode
        End Get
        Set(ByVal value As AutoSizeMode)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event BackgroundImageChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnBackgroundImageChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event BackgroundImageLayoutChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnBackgroundImageLayoutChanged(ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Assignments are ignored, so the base background image keeps whatever value it already has.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackgroundImage() As System.Drawing.Image
        Get
            Return MyBase.BackgroundImage
        End Get
        Set(ByVal value As System.Drawing.Image)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackgroundImageLayout() As ImageLayout
        Get
            Return MyBase.BackgroundImageLayout
        End Get
        Set(ByVal value As ImageLayout)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event BindingContextChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnBindingContextChanged(ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Reading still returns the base binding context; assigning has no effect.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BindingContext() As BindingContext
        Get
            Return MyBase.BindingContext
        End Get
        Set(ByVal value As BindingContext)

        End Set
    End Property
    ''' <summary>
    ''' Returns the base collection unchanged; the empty setter ignores any assignment.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property DataBindings() As ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
        Set(ByVal value As ControlBindingsCollection)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ResetBindings()

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event FontChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnFontChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ResetFont()

    End Sub
    ''' <summary>
    ''' Shared pass-through to Control.DefaultFont, hidden from the editor and property grid.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Shadows ReadOnly Property DefaultFont() As System.Drawing.Font
        Get
            Return Control.DefaultFont
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the inherited font; the setter ignores the value, so the font cannot be
    ''' changed through a GIFAnimate reference.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows Property FontHeight() As Integer
        Get
            Return MyBase.FontHeight
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event ForeColorChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnForeColorChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ResetForeColor()

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Shadows ReadOnly Property DefaultForeColor() As System.Drawing.Color
        Get
            Return Control.DefaultForeColor
        End Get
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event PaddingChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnPaddingChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows ReadOnly Property DefaultPadding() As Padding
        Get
            Return MyBase.DefaultPadding
        End Get
    End Property
    ''' <summary>
    ''' Padding is not used by Paint, which places the image by ClientRectangle only; assignments
    ''' here are discarded.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Padding() As Padding
        Get
            Return MyBase.Padding
        End Get
        Set(ByVal value As Padding)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnScroll(ByVal se As ScrollEventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub
    ''' <summary>
    ''' Each of these scroll state constants is a single bit, so they can be combined in one integer
    ''' mask.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateAutoScrolling As Integer = &H1
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateFullDrag As Integer = &H10
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateHScrollVisible As Integer = &H2
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateUserHasScrolled As Integer = &H8
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateVScrollVisible As Integer = &H4
    ''' <summary>
    ''' Has no body, so it returns False for every bit.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetScrollState(ByVal bit As Integer) As Boolean
    End Function
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ScrollControlIntoView(ByVal activeControl As Control)

    End Sub
    ''' <summary>
    ''' Has no body, so it returns the default Point, which is (0, 0).
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function ScrollToControl(ByVal activeControl As Control) As Point
    End Function
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub SetAutoScrollMargin(ByVal x As Integer, ByVal y As Integer)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetScrollState(ByVal bit As Integer, ByVal value As Boolean)

    End Sub
    ''' <summary>
    ''' The AutoScroll properties below return base values and ignore assignments, so the control
    ''' never takes on scroll settings through them.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoScroll() As Boolean
        Get
            Return MyBase.AutoScroll
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoScrollMargin() As System.Drawing.Size
        Get
            Return MyBase.AutoScrollMargin
        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoScrollMinSize() As System.Drawing.Size
        Get
            Return MyBase.AutoScrollMinSize
        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoScrollOffset() As System.Drawing.Point
        Get
            Return MyBase.AutoScrollOffset
        End Get
        Set(ByVal value As System.Drawing.Point)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoScrollPosition() As Point
        Get
            Return MyBase.AutoScrollPosition
        End Get
        Set(ByVal value As Point)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property HorizontalScroll() As HScrollProperties
        Get
            Return MyBase.HorizontalScroll
        End Get
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows Property HScroll() As Boolean
        Get
            Return MyBase.HScroll
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property VerticalScroll() As VScrollProperties
        Get
            Return MyBase.VerticalScroll
        End Get
    End Property
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows Property VScroll() As Boolean
        Get
            Return MyBase.VScroll
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoValidateChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnAutoValidateChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event CausesValidationChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnCausesValidationChanged(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Validated(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnValidated(ByVal e As EventArgs)

    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnValidating(ByVal e As CancelEventArgs)

    End Sub
    ''' <summary>
    ''' Has no body, so it returns False.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function Validate() As Boolean
    End Function
    ''' <summary>
    ''' Has no body, so it returns False whatever checkAutoValidate is.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function Validate(ByVal checkAutoValidate As Boolean) As Boolean
    End Function
    ''' <summary>
    ''' Both ValidateChildren overloads here have no body and return False.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function ValidateChildren() As Boolean
    End Function
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function ValidateChildren(ByVal validationConstraints As ValidationConstraints) As Boolean
    End Function
    ''' <summary>
    ''' The getter returns the base setting; the empty setter discards the value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoValidate() As AutoValidate
        Get
            Return MyBase.AutoValidate
        End Get
        Set(ByVal value As AutoValidate)

        End Set
    End Property
    ''' <summary>
    ''' The getter returns the base value; assignments are discarded like the other hidden
    ''' properties.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
End Namespace
