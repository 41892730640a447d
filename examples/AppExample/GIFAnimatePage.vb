''' <summary>
''' 005: a GIFAnimate that loads a GIF file, starts, stops and shows frame N, with its AutoAnimate,
''' AutoFit and AutoCenter switches; the list shows its events, its frame count and its errors.
''' </summary>
Public Class GIFAnimatePage
    Inherits TabPage

    ''' <summary>
    ''' The list sits to the right of the 160 by 160 animation, and both start 40 pixels down to
    ''' leave the path row above them.
    ''' </summary>
    Private ReadOnly gif As New GIFAnimate With {.Location = New Point(8, 40), .Size = New Size(160, 160)}
    Private ReadOnly eventList As New ListBox With {.Location = New Point(180, 40), .Size = New Size(420, 360)}

    Public Sub New()
        Text = "GIFAnimate"
        Dim path As New TextBox With {.Location = New Point(8, 8), .Width = 420}
        Dim frame As New TextBox With {.Text = "0", .Location = New Point(8, 240), .Width = 60}
        ' Load goes through Report, so a missing or unreadable file shows up as an error line in
        ' the list instead of leaving the click handler.
        Add(New Button With {.Text = "Load", .Location = New Point(436, 6)}, Sub() Report(Sub() gif.LoadFromFile(path.Text)))
        Add(New Button With {.Text = "Start", .Location = New Point(8, 208)}, Sub() Report(Sub() gif.Animated = True))
        Add(New Button With {.Text = "Stop", .Location = New Point(90, 208)}, Sub() Report(Sub() gif.Animated = False))
        ' Val reads the leading number of the text and gives 0 when there is none, so "abc" asks
        ' for frame 0; CInt then rounds, so "2.7" asks for frame 3.
        Add(New Button With {.Text = "Show frame", .Location = New Point(76, 238)}, Sub() Report(Sub() gif.ShowFrame(CInt(Val(frame.Text)))))
        ' Each box starts checked before Add attaches its handler, so no CheckedChanged runs at
        ' start-up and the control keeps its own defaults until the first toggle; only AutoAnimate
        ' goes through Report, so an exception from AutoFit or AutoCenter is not caught here.
        Add(New CheckBox With {.Text = "AutoAnimate", .Checked = True, .Location = New Point(8, 270)}, Sub(c) Report(Sub() gif.AutoAnimate = c.Checked))
        Add(New CheckBox With {.Text = "AutoFit", .Checked = True, .Location = New Point(8, 295)}, Sub(c) gif.AutoFit = c.Checked)
        Add(New CheckBox With {.Text = "AutoCenter", .Checked = True, .Location = New Point(8, 320)}, Sub(c) gif.AutoCenter = c.Checked)
        ' FramesCount is read when the event runs, so each OnChange line shows the count after
        ' that change.
        AddHandler gif.OnChange, Sub() Log("OnChange, FramesCount = " & gif.FramesCount())
        AddHandler gif.OnStartAnimate, Sub() Log("OnStartAnimate")
        AddHandler gif.OnStopAnimate, Sub() Log("OnStopAnimate")
        ' Buttons and check boxes were added by Add; only the two text boxes, the animation and
        ' the list are added here.
        Controls.AddRange({path, frame, gif, eventList})
    End Sub

    Private Sub Add(ByVal button As Button, ByVal click As Action)
        AddHandler button.Click, Sub() click()
        Controls.Add(button)
    End Sub

    ''' <summary>A switch; the control shows a new AutoFit or AutoCenter on its next paint.</summary>
    Private Sub Add(ByVal box As CheckBox, ByVal changed As Action(Of CheckBox))
        AddHandler box.CheckedChanged, Sub()
                                           changed(box)
                                           gif.Invalidate()
                                       End Sub
        Controls.Add(box)
    End Sub

    ''' <summary>
    ''' Any exception from the action is caught and listed with its message, so the page keeps
    ''' running.
    ''' </summary>
    Private Sub Report(ByVal action As Action)
        Try
            action()
        Catch ex As Exception
            Log("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub Log(ByVal line As String)
        eventList.Items.Add(line)
        ' Setting TopIndex to the last index scrolls the newest line into view.
        eventList.TopIndex = eventList.Items.Count - 1
    End Sub

End Class
