''' <summary>
''' Tests NetAnimation, a control that opens and plays an AVI clip, along with its nag and the
''' App.AboutDialog. Each test that needs a window goes through OnForm, which hosts the control on a
''' shown form and runs the body under ModalCloser so the nag is answered. The tests then check
''' IsOpen, Playing, StateChanged counts and the window handle. The clip is a placeholder file found
''' by climbing five folders above the test binaries, and the constructor, which xUnit runs for
''' every test, calls Win32Host.Host.Register first. The About tests create the dialog by reflection
''' and close it through its OK button or its labels.
''' </summary>
Public Class NetAnimationTests

    ''' <summary>
    ''' Climbs five levels from the test output folder, so this path depends on the build output
    ''' staying at that depth.
    ''' </summary>
    Private Shared ReadOnly Avi As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../resources/placeholder.avi"))

    Public Sub New()
        Win32Host.Host.Register()
    End Sub

    ' Runs test on a NetAnimation shown on a form (its window created), answering any nag with OK.
    Private Shared Sub OnForm(ByVal test As Action(Of NetAnimation), Optional ByVal animation As NetAnimation = Nothing)
        ' A preconfigured control can be passed in, as the AutoPlay test does, so its properties
        ' are set before form.Show creates its window; the form and the control are both disposed
        ' at the end.
        Using form As New Form(), anim As NetAnimation = If(animation, New NetAnimation())
            form.Controls.Add(anim)
            form.Show()
            ModalCloser.Run(Sub() test(anim))
        End Using
    End Sub

    ''' <summary>
    ''' Pumps messages every 10 ms until condition holds or 5 seconds pass. It returns quietly on
    ''' timeout and leaves the verdict to the caller's own assert.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim waited = Stopwatch.StartNew()
        Do Until condition() OrElse waited.ElapsedMilliseconds > 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub PlayFileNagsOnceThenPlaysAndStopEndsIt()
        OnForm(Sub(anim)
                   Dim changes As Integer = 0
                   AddHandler anim.StateChanged, Sub() changes += 1
                   anim.Play(Avi)
                   Assert.Contains("LueyKtrl", ModalCloser.Answered)
                   ' The first Play raised the nag. The count of answered forms is kept so the
                   ' second Play can be shown to add none.
                   Dim nags As Integer = ModalCloser.Answered.Count
                   Assert.True(anim.IsOpen And anim.Playing)
                   Assert.Equal(1, changes)
                   anim.Play(Avi)
                   Assert.Equal(nags, ModalCloser.Answered.Count)
                   anim.Stop()
                   Assert.False(anim.Playing)
                   ' Starting playback gave one StateChanged; the repeated Play and the Stop
                   ' together bring the total to 3.
                   Assert.Equal(3, changes)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenSeekAndClose()
        OnForm(Sub(anim)
                   anim.Open(Avi)
                   Assert.True(anim.IsOpen And Not anim.Playing)
                   ' Seek on an open clip starts it playing and the clip then ends by itself;
                   ' WaitFor allows it up to 5 seconds.
                   anim.Seek(2)
                   Assert.True(anim.Playing)
                   WaitFor(Function() Not anim.Playing)
                   Assert.False(anim.Playing)
                   anim.Close()
                   Assert.False(anim.IsOpen)
               End Sub)
    End Sub

    <Fact>
    Public Sub BuiltInAnimationModePlaysItsClip()
        OnForm(Sub(anim)
                   ' FileCopy picks a built-in clip, so Play needs no file name.
                   anim.AnimationMode = NetAnimation.AnimationType.FileCopy
                   anim.Play()
                   Assert.True(anim.IsOpen And anim.Playing)
               End Sub)
    End Sub

    <Fact>
    Public Sub AutoPlayStartsTheClipWhenTheWindowIsCreated()
        ' FileName and AutoPlay are set before the window exists, so Playing is already true when
        ' the body runs.
        OnForm(Sub(anim) Assert.True(anim.Playing), New NetAnimation With {.FileName = Avi, .AutoPlay = True})
    End Sub

    <Fact>
    Public Sub StyleChangeRebuildsTheWindowAndPlaysOn()
        OnForm(Sub(anim)
                   anim.Play(Avi)
                   Dim before As IntPtr = anim.Handle
                   ' AutoCenter changes the window style, which recreates the handle. The clip
                   ' must still be open and playing on the new window.
                   anim.AutoCenter = True
                   Assert.NotEqual(before, anim.Handle)
                   Assert.True(anim.IsOpen And anim.Playing)
               End Sub)
    End Sub

    <Fact>
    Public Sub UndefinedAnimationModeIsRefused()
        Using anim As New NetAnimation()
            ' 99 is not a defined AnimationType, and the setter rejects it.
            Assert.Throws(Of InvalidEnumArgumentException)(Sub() anim.AnimationMode = CType(99, NetAnimation.AnimationType))
        End Using
    End Sub

    <Fact>
    Public Sub MissingFileLeavesItClosed()
        OnForm(Sub(anim)
                   anim.Play(Path.Combine(Path.GetTempPath(), "no such clip.avi"))
                   ' A missing file raises nothing and leaves the control neither open nor
                   ' playing.
                   Assert.False(anim.IsOpen Or anim.Playing)
               End Sub)
    End Sub

    ' 002's About dialog (Friend in App), shown modeless; label is clicked as a user does.
    Private Shared Function ShowAbout() As Form
        Dim about = DirectCast(Activator.CreateInstance(GetType(NetAnimation).Assembly.GetType("App.AboutDialog"), True), Form)
        about.Show()
        ' One DoEvents lets the new window handle its first messages before a test clicks on it.
        Application.DoEvents()
        Return about
    End Function

    Private Shared Sub ClickLabel(ByVal about As Form, ByVal name As String)
        ' OnClick is protected on Control, so it is invoked by reflection on the child found by
        ' name.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about.Controls(name), {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub AboutOkCloses()
        Dim about = ShowAbout()
        DirectCast(about.Controls("ButOK"), Button).PerformClick()
        ' A modeless form is disposed when it closes, so IsDisposed shows that OK closed it.
        Assert.True(about.IsDisposed)
    End Sub

    ' The label closes the dialog and hands its link to Process.Start; Mono 6.8 does not pass a URL
    ' on to xdg-open (its shell-execute fails with "Cannot find the specified file"), so the
    ' hand-off itself cannot be seen here.
    <Theory>
    <InlineData("LabWeb")>
    <InlineData("LabMail")>
    Public Sub AboutLinkClosesIt(ByVal label As String)
        Dim about = ShowAbout()
        ClickLabel(about, label)
        Assert.True(about.IsDisposed)
    End Sub

End Class
