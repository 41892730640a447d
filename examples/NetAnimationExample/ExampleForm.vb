''' <summary>
''' A NetAnimation with a file to play, Play and Stop, and the AnimationMode values to choose; the
''' list shows what it reports.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private ReadOnly _animation As New NetAnimation With {.Location = New Point(10, 10)}
    Private ReadOnly _file As New TextBox With {.Location = New Point(10, 80), .Width = 250}
    Private ReadOnly _modes As New ListBox With {.Location = New Point(210, 10), .Size = New Size(150, 64)}
    Private ReadOnly _log As New ListBox With {.Dock = DockStyle.Bottom, .Height = 150}

    Public Sub New()
        Text = "NetAnimation example"
        ClientSize = New Size(470, 290)
        ' Climbs five folders up from the base directory. GetFullPath resolves the ".." parts, so
        ' the box shows a plain absolute path.
        _file.Text = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../resources/placeholder.avi"))
        ' 0 to 9 are the AnimationType values; 10 is none of them, to see it refused.
        For mode As Integer = 0 To 10
            ' CType gives 10 too, though no name matches it, so the list shows the number 10 for
            ' that entry.
            _modes.Items.Add(CType(mode, NetAnimation.AnimationType))
        Next
        Dim browse As New Button With {.Text = "...", .Location = New Point(265, 79), .Width = 30}
        Dim play As New Button With {.Text = "&Play", .Location = New Point(10, 110)}
        Dim stopButton As New Button With {.Text = "&Stop", .Location = New Point(90, 110)}
        Dim playMode As New Button With {.Text = "Play &mode", .Location = New Point(170, 110)}
        AddHandler browse.Click, Sub()
                                     Using dialog As New OpenFileDialog With {.Filter = "AVI clips|*.avi|All files|*.*"}
                                         If dialog.ShowDialog(Me) = DialogResult.OK Then _file.Text = dialog.FileName
                                     End Using
                                 End Sub
        AddHandler play.Click, Sub() Run("Play " & _file.Text, Sub() _animation.Play(_file.Text))
        ' AddressOf turns the Stop method into the Action that Run calls.
        AddHandler stopButton.Click, Sub() Run("Stop", AddressOf _animation.Stop)
        AddHandler playMode.Click, Sub() Run("Play " & _modes.Text, Sub()
                                                                         ' With no item selected, SelectedItem is Nothing and
                                                                         ' CType turns it into the enum's value 0. The
                                                                         ' reported line then reads "Play " with an empty
                                                                         ' mode.
                                                                         _animation.AnimationMode = CType(_modes.SelectedItem, NetAnimation.AnimationType)
                                                                         _animation.Play()
                                                                     End Sub)
        AddHandler _animation.StateChanged, Sub() Report("StateChanged: Playing " & _animation.Playing)
        Controls.AddRange({_animation, _modes, _file, browse, play, stopButton, playMode, _log})
    End Sub

    ''' <summary>Runs what a button asks and reports the state it leaves, or the error.</summary>
    Private Sub Run(ByVal what As String, ByVal action As Action)
        ' Any exception from the action is caught and listed by type and message, so a refused
        ' mode or a bad file does not end the program.
        Try
            action()
            Report(what & ": IsOpen " & _animation.IsOpen & ", Playing " & _animation.Playing)
        Catch ex As Exception
            Report(what & ": " & ex.GetType().Name & " " & ex.Message)
        End Try
    End Sub

    Private Sub Report(ByVal line As String)
        _log.Items.Add(line)
        _log.TopIndex = _log.Items.Count - 1
        Console.WriteLine(line)
    End Sub

    Public Shared Sub Main()
        ' Runs first, on the thread that runs the form, so the exported Win32 functions are
        ' installed before the form and its controls are created.
        Win32Host.Host.Register()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm())
    End Sub

End Class
