''' <summary>
''' 004's panel: a glass NetButton, a NetSplitButton with a menu, and a button that opens a small
''' modal dialog whose AcceptButton is a NetButton with a DialogResult; the list shows what they report.
''' </summary>
Public Class NetButtonPage
    Inherits TabPage

    Private ReadOnly _log As New ListBox With {.Location = New Point(10, 70), .Size = New Size(690, 400)}

    Public Sub New()
        Text = "NetButton"
        Dim glass As New Brarevia.NetButton.NetButton With {.TextButton = "&Glass", .Location = New Point(10, 12), .Size = New Size(120, 36),
            .ColorBottom = Color.SteelBlue, .ColorText = Color.White}
        AddHandler glass.Click, Sub() Report("NetButton Click")
        Dim menu As New ContextMenuStrip()
        For Each item As String In {"Open", "Save", "Close"}
            menu.Items.Add(item, Nothing, Sub(s, e) Report("Chosen: " & DirectCast(s, ToolStripItem).Text))
        Next
        Dim split As New Brarevia.NetButton.NetSplitButton With {.Text = "&Split", .Location = New Point(150, 18), .ContextMenuStrip = menu}
        AddHandler split.Click, Sub() Report("NetSplitButton Click")
        AddHandler split.SplitClick, Sub() Report("SplitClick")
        AddHandler split.MenuShowing, Sub() Report("MenuShowing")
        Dim dialogButton As New Button With {.Text = "&Dialog...", .Location = New Point(300, 18), .Size = New Size(90, 23)}
        AddHandler dialogButton.Click, Sub() Report("Dialog closed: " & ShowSmallDialog().ToString())
        Controls.AddRange({glass, split, dialogButton, _log})
    End Sub

    ''' <summary>A small modal dialog: Enter or a click on its NetButton closes it with OK.</summary>
    Private Function ShowSmallDialog() As DialogResult
        Using dialog As New Form With {.Text = "Small dialog", .ClientSize = New Size(220, 80), .StartPosition = FormStartPosition.CenterScreen}
            Dim ok As New Brarevia.NetButton.NetButton With {.TextButton = "OK", .DialogResult = DialogResult.OK, .Location = New Point(60, 24), .ColorBottom = Color.SteelBlue}
            dialog.Controls.Add(ok)
            dialog.AcceptButton = ok
            Return dialog.ShowDialog(Me)
        End Using
    End Function

    Private Sub Report(ByVal line As String)
        _log.Items.Add(line)
        _log.TopIndex = _log.Items.Count - 1
        Console.WriteLine(line)
    End Sub

End Class
