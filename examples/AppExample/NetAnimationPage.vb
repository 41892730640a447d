''' <summary>
''' 002's NetAnimation: pick an AVI file and play it, stop it, or choose an AnimationMode; the list
''' shows Playing and each StateChanged.
''' </summary>
Public Class NetAnimationPage
    Inherits TabPage

    Private ReadOnly _animation As New NetAnimation With {.Location = New Point(10, 10)}
    ''' <summary>
    ''' IntegralHeight is off, so the list keeps exactly 220 pixels instead of shrinking to whole
    ''' rows.
    ''' </summary>
    Private ReadOnly _log As New ListBox With {.Dock = DockStyle.Bottom, .Height = 220, .IntegralHeight = False}

    Public Sub New()
        Win32Host.Host.Register() ' the Win32 stand-in NetAnimation's animate control runs on
        Text = "NetAnimation"
        Dim pick As New Button With {.Text = "Play AVI file...", .Location = New Point(210, 10), .Width = 120}
        Dim [stop] As New Button With {.Text = "Stop", .Location = New Point(210, 45), .Width = 120}
        Dim modes As New ListBox With {.Location = New Point(350, 10), .Size = New Size(180, 150)}
        ' The list holds the enum's own names, so parsing the selected item back in the handler
        ' below always finds a member.
        modes.Items.AddRange([Enum].GetNames(GetType(NetAnimation.AnimationType)))
        AddHandler pick.Click,
            Sub()
                Using dialog As New OpenFileDialog With {.Filter = "AVI clips|*.avi|All files|*.*"}
                    ' FileName is read while the dialog is still alive inside Using; on Cancel
                    ' nothing runs and nothing is listed.
                    If dialog.ShowDialog() = DialogResult.OK Then Report("Play " & dialog.FileName, Sub() _animation.Play(dialog.FileName))
                End Using
            End Sub
        AddHandler [stop].Click, Sub() Report("Stop", AddressOf _animation.Stop)
        AddHandler modes.SelectedIndexChanged,
            Sub()
                Dim mode = CType([Enum].Parse(GetType(NetAnimation.AnimationType), CStr(modes.SelectedItem)), NetAnimation.AnimationType)
                ' Each selection sets the mode and then calls the parameterless Play, so picking a
                ' mode also plays.
                Report("AnimationMode " & mode.ToString(), Sub()
                                                              _animation.AnimationMode = mode
                                                              _animation.Play()
                                                          End Sub)
            End Sub
        ' With no action, Report only lists the control's state at the moment of the event.
        AddHandler _animation.StateChanged, Sub() Report("StateChanged", Nothing)
        Controls.AddRange({_animation, pick, [stop], modes, _log})
    End Sub

    ' Runs action, then lists what it was and what the control reports.
    Private Sub Report(ByVal what As String, ByVal action As Action)
        ' There is no Try here: an exception from the action leaves Report before its line is
        ' listed and reaches the handler that called it.
        If action IsNot Nothing Then action()
        ' A line reads, for example, "Stop: Playing False, IsOpen True".
        _log.Items.Add(String.Format("{0}: Playing {1}, IsOpen {2}", what, _animation.Playing, _animation.IsOpen))
        _log.TopIndex = _log.Items.Count - 1
        ' The same line goes to the console as well as the list.
        Console.WriteLine(_log.Items(_log.Items.Count - 1))
    End Sub

End Class
