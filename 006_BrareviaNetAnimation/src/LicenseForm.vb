Partial Public Class NetAnimation

    ''' <summary>The licence nag License.CheckLicence shows: its message in lblLicense and an OK button.</summary>
    Public Class LicenseForm
        Inherits Form

        ''' <summary>
        ''' The label starts empty, so the form shows only the message a caller writes into
        ''' lblLicense before showing it; the fixed 296 by 60 size lets a longer message wrap.
        ''' </summary>
        Friend WithEvents lblLicense As New Label With {.Location = New Point(12, 12), .Size = New Size(296, 60)}
        ''' <summary>
        ''' With DialogResult set to OK, a click closes the modal form and makes ShowDialog return
        ''' OK with no Click handler.
        ''' </summary>
        Friend WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(233, 80)}

        Public Sub New()
            Text = "NetAnimation"
            ClientSize = New Size(320, 115)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ' Enter also presses OK.
            AcceptButton = btnOK
            Controls.AddRange(New Control() {lblLicense, btnOK})
        End Sub

    End Class

End Class
