''' <summary>
''' 005 GIFAnimate and its nag App.Dialogs.AboutBox. The GIFs are written here: 4x4 frames, frame f
''' all of colour f (red, green, blue, yellow), 100 ms each (libgdiplus writes no multi-frame GIF).
''' </summary>
Public Class GIFAnimateTests

    Private Shared ReadOnly Colours As Color() = {Color.Red, Color.Lime, Color.Blue, Color.Yellow}
    ''' <summary>
    ''' Shared and never cleared, so it collects the type name of every form that Run answers across
    ''' all tests in this class; one entry here means the dialog appeared once over all of them, not
    ''' just within one test.
    ''' </summary>
    Private Shared ReadOnly Nags As New List(Of String)

    ''' <summary>
    ''' Builds a GIF with the given number of frames and writes it to a new temp file, returning its
    ''' path. With frames = 1 the picture is still, and GIFAnimate treats it differently from 4 (see
    ''' AStillPictureIsRefusedWhileAutoAnimateIsOn).
    ''' </summary>
    Private Shared Function WriteGif(ByVal frames As Integer) As String
        ' Header, 4x4 screen with a 4-colour table, and the loop extension.
        Dim b As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("GIF89a"))
        b.AddRange(New Byte() {4, 0, 4, 0, &HF1, 0, 0, 255, 0, 0, 0, 255, 0, 0, 0, 255, 255, 255, 0, &H21, &HFF, 11})
        b.AddRange(Text.Encoding.ASCII.GetBytes("NETSCAPE2.0")) : b.AddRange(New Byte() {3, 1, 0, 0, 0})
        ' Each pass appends one complete frame, and the loop counter f is written as every pixel
        ' value; that is what makes frame f appear as Colours(f).
        For f As Integer = 0 To frames - 1
            ' Graphic control (10/100 s), a 4x4 image, then 8-bit LZW codes: clear, 16 pixels, end.
            b.AddRange(New Byte() {&H21, &HF9, 4, 0, 10, 0, 0, 0, &H2C, 0, 0, 0, 0, 4, 0, 4, 0, 0, 7, 18, &H80})
            b.AddRange(Enumerable.Repeat(CByte(f), 16)) : b.AddRange(New Byte() {&H81, 0})
        Next
        b.Add(&H3B)
        ' A GUID name per call keeps files from different tests and calls from colliding.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".gif")
        IO.File.WriteAllBytes(path, b.ToArray())
        Return path
    End Function

    ''' <summary>Runs action, answering the nag (and any dialog) with a click on its OK button.</summary>
    Private Shared Sub Run(ByVal action As Action)
        ' The handler records the form's full type name in Nags before clicking its AcceptButton,
        ' so it assumes every form it meets has an AcceptButton that is a Button.
        ModalCloser.Run(action, Sub(f)
                                    Nags.Add(f.GetType().FullName)
                                    DirectCast(f.AcceptButton, Button).PerformClick()
                                End Sub)
    End Sub

    ''' <summary>
    ''' Subscribes to the three events and returns a list that grows in firing order, so a test can
    ''' assert a sequence such as Change then Start.
    ''' </summary>
    Private Shared Function Watch(ByVal gif As GIFAnimate) As List(Of String)
        Dim seen As New List(Of String)
        AddHandler gif.OnChange, Sub() seen.Add("Change")
        AddHandler gif.OnStartAnimate, Sub() seen.Add("Start")
        AddHandler gif.OnStopAnimate, Sub() seen.Add("Stop")
        Return seen
    End Function

    ''' <summary>
    ''' Renders the control off screen with DrawToBitmap and samples one pixel, so colour checks
    ''' need no shown window; the temporary bitmap is disposed before the colour is returned.
    ''' </summary>
    Private Shared Function Drawn(ByVal gif As GIFAnimate, ByVal x As Integer, ByVal y As Integer) As Color
        Using shot As New Bitmap(gif.Width, gif.Height)
            gif.DrawToBitmap(shot, New Rectangle(0, 0, gif.Width, gif.Height))
            Return shot.GetPixel(x, y)
        End Using
    End Function

    <Fact>
    Public Sub LoadFromFileAnimatesAndCountsTheFrames()
        Using gif As New GIFAnimate()
            Dim seen = Watch(gif)
            ' A 4-frame file is animated, so the load raises Change and then Start.
            Run(Sub() gif.LoadFromFile(WriteGif(4)))
            Assert.True(gif.Animated)
            Assert.Equal(4, gif.FramesCount())
            Assert.Equal({"Change", "Start"}, seen)
        End Using
    End Sub

    <Fact>
    Public Sub ImageTakesAnAnimatedPictureAndStopFreezesIt()
        Using gif As New GIFAnimate()
            Dim seen = Watch(gif)
            ' Assigning Image directly takes the same course as LoadFromFile and fires Change then
            ' Start.
            Run(Sub() gif.Image = Image.FromFile(WriteGif(4)))
            Assert.Equal({"Change", "Start"}, seen)
            Run(Sub() gif.Animated = False)
            Assert.False(gif.Animated)
            Assert.Equal("Stop", seen.Last())
        End Using
    End Sub

    <Fact>
    Public Sub ImageRepaintsAtOnceWhenNoAnimationStarts()
        Using form As New Form(), gif As New GIFAnimate()
            ' AutoAnimate is turned off first so that the one-frame picture below is accepted
            ' rather than refused.
            Run(Sub() gif.AutoAnimate = False)
            form.Controls.Add(gif)
            Dim painted As New List(Of Image)
            AddHandler gif.Paint, Sub() painted.Add(gif.Image)
            form.Show()
            ' The first paint comes once the window is mapped.
            For wait As Integer = 1 To 200
                If painted.Count > 0 Then Exit For
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Next
            painted.Clear()
            Dim still As Image = Image.FromFile(WriteGif(1))
            gif.Image = still
            ' Update paints any pending invalidation at once, so each assignment, Nothing
            ' included, must show up as its own repaint carrying the image current at that moment.
            gif.Update()
            gif.Image = Nothing
            gif.Update()
            Assert.Equal({still, Nothing}, painted)
        End Using
    End Sub

    <Fact>
    Public Sub ShowFrameStopsAndShowsThatFrame()
        Using gif As New GIFAnimate With {.Size = New Size(40, 40)}
            Run(Sub() gif.LoadFromFile(WriteGif(4)))
            gif.ShowFrame(2)
            Assert.False(gif.Animated)
            ' Frame 2 is the blue one, so the centre of the 40x40 control must be Colours(2) once
            ' ShowFrame has stopped the animation there.
            Assert.Equal(Colours(2).ToArgb(), Drawn(gif, 20, 20).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AutoFitStretchesThePictureOverTheControl()
        Using gif As New GIFAnimate With {.Size = New Size(40, 40)}
            Run(Sub() gif.AutoAnimate = False)
            gif.LoadFromFile(WriteGif(1))
            ' With AutoFit on, the 4x4 picture is stretched over the whole 40x40 control, so pixel
            ' (2,2) is inside it; with AutoFit off the picture stays 4x4 and centred, leaving
            ' (2,2) as background.
            Assert.Equal(Colours(0).ToArgb(), Drawn(gif, 2, 2).ToArgb())
            gif.AutoFit = False
            Assert.Equal(gif.BackColor.ToArgb(), Drawn(gif, 2, 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AutoCenterPlacesThePictureInTheMiddleOrTopLeft()
        Using gif As New GIFAnimate With {.Size = New Size(40, 40), .AutoFit = False}
            Run(Sub() gif.AutoAnimate = False)
            gif.LoadFromFile(WriteGif(1))
            ' With AutoFit off and AutoCenter on, the 4x4 picture sits at (40 - 4) / 2 = 18,
            ' covering 18 to 21 and so (20,20). Turning AutoCenter off moves it to 0 to 3, so
            ' (2,2) takes the colour and (20,20) shows BackColor.
            Assert.Equal(Colours(0).ToArgb(), Drawn(gif, 20, 20).ToArgb())
            gif.AutoCenter = False
            Assert.Equal(Colours(0).ToArgb(), Drawn(gif, 2, 2).ToArgb())
            Assert.Equal(gif.BackColor.ToArgb(), Drawn(gif, 20, 20).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AutoAnimateOffStopsAndLoadsAStillPictureWithoutAnimating()
        Using gif As New GIFAnimate()
            Dim seen = Watch(gif)
            Run(Sub() gif.LoadFromFile(WriteGif(4)))
            Run(Sub() gif.AutoAnimate = False)
            Assert.False(gif.Animated)
            Dim first As Image = gif.Image
            ' AutoAnimate is off, so this one-frame file loads without starting. Loading it
            ' disposes the previous image, which is why reading first.Width afterwards throws
            ' ArgumentException. Start is therefore counted only once, from the first load.
            gif.LoadFromFile(WriteGif(1))
            Assert.False(gif.Animated)
            Assert.NotNull(gif.Image)
            Assert.Throws(Of ArgumentException)(Function() first.Width)
            Assert.Equal(1, seen.Where(Function(e) e = "Start").Count())
        End Using
    End Sub

    <Fact>
    Public Sub AStillPictureIsRefusedWhileAutoAnimateIsOn()
        Using gif As New GIFAnimate()
            Dim path As String = WriteGif(1)
            Dim ex As Exception = Nothing
            ' Record.Exception runs inside Run so the nag is answered while the load fails. The
            ' message is compared exactly, and the control is left with no image.
            Run(Sub() ex = Record.Exception(Sub() gif.LoadFromFile(path)))
            Assert.Equal("Image cannot be animated", ex.Message)
            Assert.Null(gif.Image)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingFileIsRefused()
        Using gif As New GIFAnimate()
            Dim ex As Exception = Nothing
            Run(Sub() ex = Record.Exception(Sub() gif.LoadFromFile(IO.Path.Combine(IO.Path.GetTempPath(), "no-such.gif"))))
            Assert.Equal("File not found", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub TheNagShowsOnceAndOkDismissesIt()
        Using gif As New GIFAnimate()
            ' Setting Animated twice gives the nag two chances to appear, yet the shared Nags list
            ' must still hold a single AboutBox.
            Run(Sub() gif.Animated = False)
            Run(Sub() gif.Animated = False)
            Assert.Equal({"App.Dialogs.AboutBox"}, Nags)
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxOkAndItsLinksCloseIt()
        Dim aboutType As Type = GetType(GIFAnimate).Assembly.GetType("App.Dialogs.AboutBox")
        ' OnClick is protected on Control, so it is fetched by reflection; the loop checks that OK
        ' and the controls at index 0 and 1 each close the dialog.
        Dim onClick = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each click As Action(Of Form) In {
                Sub(f As Form) DirectCast(f.AcceptButton, Button).PerformClick(),
                Sub(f As Form) onClick.Invoke(f.Controls(0), {EventArgs.Empty}),
                Sub(f As Form) onClick.Invoke(f.Controls(1), {EventArgs.Empty})}
            ' CreateInstance with nonPublic True reaches a non-public constructor. A fresh dialog
            ' for each click keeps the three cases independent.
            Using about As Form = DirectCast(Activator.CreateInstance(aboutType, True), Form)
                ModalCloser.Run(Sub() about.ShowDialog(), click)
                Assert.False(about.Visible)
            End Using
        Next
    End Sub

End Class
