Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.IconPicture = New System.Windows.Forms.PictureBox
        Me.ProductLabel = New System.Windows.Forms.Label
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.MailLabel = New System.Windows.Forms.Label
        Me.WebLabel = New System.Windows.Forms.Label
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IconPicture
        '
        Me.IconPicture.Image = CType(resources.GetObject("cb8b5bde5c9c1066e69fd9955435aaa61.Image"), System.Drawing.Image)
        Me.IconPicture.Location = New System.Drawing.Point(12, 9)
        Me.IconPicture.Name = "IconPicture"
        Me.IconPicture.Size = New System.Drawing.Size(32, 32)
        Me.IconPicture.TabIndex = 0
        Me.IconPicture.TabStop = False
        '
        'ProductLabel
        '
        Me.ProductLabel.AutoSize = True
        Me.ProductLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ProductLabel.Location = New System.Drawing.Point(53, 9)
        Me.ProductLabel.Name = "ProductLabel"
        Me.ProductLabel.Size = New System.Drawing.Size(192, 13)
        Me.ProductLabel.TabIndex = 1
        Me.ProductLabel.Text = "Brarevia.Net3Button"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.VersionLabel.Location = New System.Drawing.Point(53, 75)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(116, 13)
        Me.VersionLabel.TabIndex = 2
        Me.VersionLabel.Text = "Version:  1.0.0.0"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(156, 125)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(96, 24)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoSize = True
        Me.MessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.MessageLabel.Location = New System.Drawing.Point(53, 97)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(170, 13)
        Me.MessageLabel.TabIndex = 4
        Me.MessageLabel.Text = "(c) 2009 Example Vendor"
        '
        'MailLabel
        '
        Me.MailLabel.AutoSize = True
        Me.MailLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MailLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.MailLabel.ForeColor = System.Drawing.Color.Blue
        Me.MailLabel.Location = New System.Drawing.Point(54, 53)
        Me.MailLabel.Name = "MailLabel"
        Me.MailLabel.Size = New System.Drawing.Size(115, 13)
        Me.MailLabel.TabIndex = 9
        Me.MailLabel.Text = "sales@vendor.example"
        '
        'WebLabel
        '
        Me.WebLabel.AutoSize = True
        Me.WebLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WebLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.WebLabel.ForeColor = System.Drawing.Color.Blue
        Me.WebLabel.Location = New System.Drawing.Point(54, 31)
        Me.WebLabel.Name = "WebLabel"
        Me.WebLabel.Size = New System.Drawing.Size(169, 13)
        Me.WebLabel.TabIndex = 8
        Me.WebLabel.Text = "www.vendor.example"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(264, 159)
        Me.ControlBox = False
        Me.Controls.Add(Me.MailLabel)
        Me.Controls.Add(Me.WebLabel)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.ProductLabel)
        Me.Controls.Add(Me.IconPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Brarevia.Net3Button"
        Me.TopMost = True
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IconPicture As System.Windows.Forms.PictureBox
    Friend WithEvents ProductLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents MailLabel As System.Windows.Forms.Label
    Friend WithEvents WebLabel As System.Windows.Forms.Label

End Class
End Namespace
