''' <summary>
''' Checks the animation control against a placeholder clip. Each test puts a NetAnimation on a
''' shown form and runs it under ModalCloser so the licence nag is answered. It then checks IsOpen,
''' Playing and the order of StateChanged reports. Pump runs the message loop for a fixed time where
''' a result arrives only through queued messages. Two tests cover the window being rebuilt after a
''' style or AutoPlay change while the clip plays.
''' </summary>
Public Class NetAnimationTests

    ''' <summary>
    ''' The clip is found by going five directories up from the test binaries' folder into a
    ''' resources folder.
    ''' </summary>
    Private Shared ReadOnly Clip As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../resources/placeholder.avi"))

    ''' <summary>
    ''' The static constructor registers the host once for the class, before any test uses it.
    ''' </summary>
    Shared Sub New()
        Win32Host.Host.Register()
    End Sub

    ''' <summary>Runs test with a NetAnimation on a shown form; every play goes past the nag with OK.</summary>
    Private Shared Sub WithAnimation(ByVal test As Action(Of NetAnimation))
        ' The control and then the form are disposed when the test ends, in reverse order of
        ' declaration.
        Using form As New Form(), animation As New NetAnimation()
            form.Controls.Add(animation)
            form.Show()
            ' test runs inside ModalCloser.Run, so a nag raised by the first Play cannot block it.
            ModalCloser.Run(Sub() test(animation))
        End Using
    End Sub

    Private Shared Sub Pump(ByVal milliseconds As Integer)
        ' Unlike a condition wait, this always pumps for the whole time given.
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub PlayOpensTheFileAndReportsPlayingUntilStop()
        WithAnimation(Sub(animation)
                          Dim states As New List(Of Boolean)
                          AddHandler animation.StateChanged, Sub() states.Add(animation.Playing)
                          animation.Play(Clip)
                          Assert.True(animation.IsOpen)
                          Assert.True(animation.Playing)
                          animation.Stop()
                          Assert.False(animation.Playing)
                          ' Exactly one report per change: True on Play and False on Stop.
                          Assert.Equal({True, False}, states)
                      End Sub)
    End Sub

    <Fact>
    Public Sub TheLicenceNagShowsOnceOnTheFirstPlay()
        WithAnimation(Sub(animation)
                          animation.Play(Clip)
                          animation.Play(Clip)
                      End Sub)
        ' Answered holds the caption of each modal form answered; after two plays only one
        ' NetAnimation caption may appear.
        Assert.Equal(1, ModalCloser.Answered.FindAll(Function(caption) caption = "NetAnimation").Count)
    End Sub

    <Fact>
    Public Sub AnimationModePlaysTheBuiltInClipFromTheTempFolder()
        WithAnimation(Sub(animation)
                          animation.AnimationMode = NetAnimation.AnimationType.FindFile
                          animation.Play()
                          Assert.True(animation.Playing)
                          ' Play with no file name uses the mode's own clip, which is written to
                          ' the temp folder as FindFile.avi.
                          Assert.True(IO.File.Exists(IO.Path.Combine(IO.Path.GetTempPath(), "FindFile.avi")))
                      End Sub)
    End Sub

    <Fact>
    Public Sub AMissingFileLeavesTheAnimationClosed()
        WithAnimation(Sub(animation)
                          ' A path that does not exist; Play must leave the control closed and not
                          ' playing.
                          animation.Play(Clip & ".missing")
                          Assert.False(animation.IsOpen)
                          Assert.False(animation.Playing)
                      End Sub)
    End Sub

    <Fact>
    Public Sub AnUndefinedAnimationModeIsRefused()
        Using animation As New NetAnimation()
            ' 99 is not a member of AnimationType, so the setter must throw; no form is needed for
            ' this check.
            Assert.Throws(Of System.ComponentModel.InvalidEnumArgumentException)(Sub() animation.AnimationMode = CType(99, NetAnimation.AnimationType))
        End Using
    End Sub

    <Fact>
    Public Sub CloseEndsPlayAndClosesTheClip()
        WithAnimation(Sub(animation)
                          animation.Play(Clip)
                          animation.Close()
                          Assert.False(animation.IsOpen)
                          Assert.False(animation.Playing)
                      End Sub)
    End Sub

    <Fact>
    Public Sub SeekPlaysOneFrameAndTheEndIsReported()
        WithAnimation(Sub(animation)
                          ' Open loads the clip without playing, so the handler starts with no
                          ' state change.
                          animation.Open(Clip)
                          Dim states As New List(Of Boolean)
                          AddHandler animation.StateChanged, Sub() states.Add(animation.Playing)
                          animation.Seek(2)
                          ' The end of the single frame arrives as a message, so the loop is
                          ' pumped for half a second before the False report is checked.
                          Pump(500)
                          Assert.Equal({True, False}, states)
                      End Sub)
    End Sub

    <Fact>
    Public Sub AStyleChangeRebuildsTheWindowAndKeepsPlaying()
        WithAnimation(Sub(animation)
                          animation.Play(Clip)
                          Dim before As IntPtr = animation.Handle
                          animation.AutoCenter = True
                          ' A new Handle shows the window was recreated for AutoCenter, and
                          ' Playing shows the clip is running on the new window.
                          Assert.NotEqual(before, animation.Handle)
                          Assert.True(animation.Playing)
                          animation.BorderStyle = BorderStyle.FixedSingle
                          Assert.True(animation.Playing)
                      End Sub)
    End Sub

    <Fact>
    Public Sub AutoPlayRebuildsTheWindowThatPlaysItsClip()
        WithAnimation(Sub(animation)
                          animation.FileName = Clip
                          ' FileName is set first, so turning on AutoPlay has a clip to open and
                          ' play on the rebuilt window.
                          animation.AutoPlay = True
                          Assert.True(animation.IsOpen)
                          Assert.True(animation.Playing)
                      End Sub)
    End Sub

End Class
