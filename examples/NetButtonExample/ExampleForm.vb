''' <summary>
''' Two split buttons, a standard one and a Flat red one, sharing a menu; the list shows what
''' they report.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private ReadOnly _log As New ListBox With {.Dock = DockStyle.Bottom, .Height = 150}

    Public Sub New()
        Text = "NetSplitButton example"
        ClientSize = New Size(360, 260)
        ' One menu is shared by both buttons; a choice reports only the item's text, not which
        ' button opened the menu.
        Dim menu As New ContextMenuStrip()
        For Each item As String In {"Open", "Save", "Close"}
            menu.Items.Add(item, Nothing, Sub(s, e) Report("Chosen: " & DirectCast(s, ToolStripItem).Text))
        Next
        Dim standard As New NetSplitButton With {.Text = "&Standard", .Location = New Point(20, 20), .Size = New Size(140, 32), .ContextMenuStrip = menu}
        ' FromArgb(220, 20, 20) gives a strong red, with white text set for contrast.
        Dim flat As New NetSplitButton With {.Text = "&Flat", .Location = New Point(190, 20), .Size = New Size(140, 32), .ContextMenuStrip = menu,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(220, 20, 20), .ForeColor = Color.White}
        ' Both buttons get the same three handlers. The sender's Text tells them apart and keeps
        ' its ampersand, as in "Click: &Flat".
        For Each button As NetSplitButton In {standard, flat}
            AddHandler button.Click, Sub(s, e) Report("Click: " & DirectCast(s, Control).Text)
            AddHandler button.SplitClick, Sub(s, e) Report("SplitClick: " & DirectCast(s, Control).Text)
            AddHandler button.MenuShowing, Sub(s, e) Report("MenuShowing: " & DirectCast(s, Control).Text)
        Next
        Controls.AddRange({standard, flat, _log})
    End Sub

    Private Sub Report(ByVal line As String)
        _log.Items.Add(line)
        _log.TopIndex = _log.Items.Count - 1
        Console.WriteLine(line)
    End Sub

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm())
    End Sub

End Class
