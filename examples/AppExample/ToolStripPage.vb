''' <summary>
''' 007: a ToolStrip with named buttons and a separator, customized by a NetToolStripCustomize
''' (AutoSaveRestore keeps the layout between runs); the list shows what the component reports.
''' </summary>
Public Class ToolStripPage
    Inherits TabPage

    Private ReadOnly strip As New ToolStrip With {.Name = "ExampleStrip", .Dock = DockStyle.Top}
    Private ReadOnly customize As New Brarevia.NetToolStripCustomize.NetToolStripCustomize With {.AutoSaveRestore = True}
    Private ReadOnly cancelBox As New CheckBox With {.Text = "Cancel in ShowDialogBefore", .AutoSize = True, .Location = New Point(250, 40)}
    Private ReadOnly log As New ListBox With {.Location = New Point(8, 70), .Size = New Size(690, 380)}

    Public Sub New()
        Text = "ToolStrip"
        For Each name As String In {"New", "Open", "Save", "-", "Cut", "Copy", "Paste"}
            ' "-" becomes a separator. Every other entry becomes a button whose Name equals its
            ' text, and Report prints that Name.
            If name = "-" Then strip.Items.Add(New ToolStripSeparator()) Else strip.Items.Add(New ToolStripButton(name) With {.Name = name})
        Next
        ' The check box is read each time the event is raised, not when the handler is added.
        AddHandler customize.ShowDialogBefore, Sub(ByRef cancel As Boolean) cancel = cancelBox.Checked
        AddHandler customize.ShowDialogAfter, Sub(result As DialogResult) Report("ShowDialogAfter: " & result.ToString())
        Controls.AddRange({AddButton("Customize", 8, Sub() Report("ShowDialog: " & customize.ShowDialog().ToString())),
                           AddButton("Save", 88, Sub() customize.SaveSettings()),
                           AddButton("Restore", 168, Sub() customize.RestoreSettings()), cancelBox, log, strip})
        customize.ToolStrip = strip
        Report("Started")
    End Sub

    Private Function AddButton(text As String, x As Integer, action As Action) As Button
        Dim button As New Button With {.Text = text, .Location = New Point(x, 36)}
        ' The action runs before Report, so the logged strip reflects its result. For Customize,
        ' the "ShowDialog: ..." line appears before the "Customize" line.
        AddHandler button.Click, Sub()
                                     action()
                                     Report(text)
                                 End Sub
        Return button
    End Function

    Private Sub Report(what As String)
        ' Separators print as "|". Other items print their Name, with "(hidden)" when Available is
        ' False; with Save hidden this gives "New Open Save(hidden) | Cut Copy Paste".
        log.Items.Add(what & " | CurrentSettings=""" & customize.CurrentSettings & """ | strip: " & String.Join(" ",
            strip.Items.Cast(Of ToolStripItem)().Select(Function(i) If(TypeOf i Is ToolStripSeparator, "|", i.Name & If(i.Available, "", "(hidden)")))))
        log.TopIndex = log.Items.Count - 1
    End Sub

End Class
