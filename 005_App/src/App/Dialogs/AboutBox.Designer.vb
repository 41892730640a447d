Namespace App.Dialogs
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Friend Class AboutBox
    Inherits Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing Then If components IsNot Nothing Then components.Dispose()
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PicIco As System.Windows.Forms.PictureBox
    Friend WithEvents LabProduct As System.Windows.Forms.Label
    Friend WithEvents LabVersion As System.Windows.Forms.Label
    Friend WithEvents ButOK As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox))
      Me.PicIco = New System.Windows.Forms.PictureBox()
      Me.LabProduct = New System.Windows.Forms.Label()
      Me.LabVersion = New System.Windows.Forms.Label()
      Me.ButOK = New System.Windows.Forms.Button()
      Me.LabMessage = New System.Windows.Forms.Label()
      Me.LabMail = New System.Windows.Forms.Label()
      Me.LabWeb = New System.Windows.Forms.Label()
      CType(Me.PicIco, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'PicIco
      '
      Me.PicIco.Image = CType(resources.GetObject(StringTable.GetString(1)), System.Drawing.Image)
      Me.PicIco.Location = New System.Drawing.Point(12, 9)
      Me.PicIco.Name = StringTable.GetString(26)
      Me.PicIco.Size = New System.Drawing.Size(32, 32)
      Me.PicIco.TabIndex = 0
      Me.PicIco.TabStop = False
      '
      'LabProduct
      '
      Me.LabProduct.AutoSize = True
      Me.LabProduct.Font = New System.Drawing.Font(StringTable.GetString(39), 8.25!, System.Drawing.FontStyle.Bold)
      Me.LabProduct.Location = New System.Drawing.Point(53, 9)
      Me.LabProduct.Name = StringTable.GetString(80)
      Me.LabProduct.Size = New System.Drawing.Size(163, 13)
      Me.LabProduct.TabIndex = 1
      Me.LabProduct.Text = StringTable.GetString(101)
      '
      'LabVersion
      '
      Me.LabVersion.AutoSize = True
      Me.LabVersion.Font = New System.Drawing.Font(StringTable.GetString(39), 8.25!)
      Me.LabVersion.Location = New System.Drawing.Point(53, 81)
      Me.LabVersion.Name = StringTable.GetString(154)
      Me.LabVersion.Size = New System.Drawing.Size(116, 13)
      Me.LabVersion.TabIndex = 2
      Me.LabVersion.Text = StringTable.GetString(175)
      '
      'ButOK
      '
      Me.ButOK.Location = New System.Drawing.Point(160, 138)
      Me.ButOK.Name = StringTable.GetString(224)
      Me.ButOK.Size = New System.Drawing.Size(96, 24)
      Me.ButOK.TabIndex = 0
      Me.ButOK.Text = StringTable.GetString(235)
      Me.ButOK.UseVisualStyleBackColor = True
      '
      'LabMessage
      '
      Me.LabMessage.AutoSize = True
      Me.LabMessage.Font = New System.Drawing.Font(StringTable.GetString(39), 8.25!)
      Me.LabMessage.Location = New System.Drawing.Point(53, 105)
      Me.LabMessage.Name = StringTable.GetString(240)
      Me.LabMessage.Size = New System.Drawing.Size(170, 13)
      Me.LabMessage.TabIndex = 4
      Me.LabMessage.Text = StringTable.GetString(261)
      '
      'LabMail
      '
      Me.LabMail.AutoSize = True
      Me.LabMail.Cursor = System.Windows.Forms.Cursors.Hand
      Me.LabMail.Font = New System.Drawing.Font(StringTable.GetString(39), 8.25!, System.Drawing.FontStyle.Underline)
      Me.LabMail.ForeColor = System.Drawing.Color.Blue
      Me.LabMail.Location = New System.Drawing.Point(53, 57)
      Me.LabMail.Name = StringTable.GetString(334)
      Me.LabMail.Size = New System.Drawing.Size(115, 13)
      Me.LabMail.TabIndex = 9
      Me.LabMail.Text = StringTable.GetString(349)
      '
      'LabWeb
      '
      Me.LabWeb.AutoSize = True
      Me.LabWeb.Cursor = System.Windows.Forms.Cursors.Hand
      Me.LabWeb.Font = New System.Drawing.Font(StringTable.GetString(39), 8.25!, System.Drawing.FontStyle.Underline)
      Me.LabWeb.ForeColor = System.Drawing.Color.Blue
      Me.LabWeb.Location = New System.Drawing.Point(53, 33)
      Me.LabWeb.Name = StringTable.GetString(398)
      Me.LabWeb.Size = New System.Drawing.Size(169, 13)
      Me.LabWeb.TabIndex = 8
      Me.LabWeb.Text = StringTable.GetString(411)
      '
      'AboutBox
      '
      Me.AcceptButton = Me.ButOK
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(264, 176)
      Me.ControlBox = False
      Me.Controls.Add(Me.LabMail)
      Me.Controls.Add(Me.LabWeb)
      Me.Controls.Add(Me.LabMessage)
      Me.Controls.Add(Me.ButOK)
      Me.Controls.Add(Me.LabVersion)
      Me.Controls.Add(Me.LabProduct)
      Me.Controls.Add(Me.PicIco)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = StringTable.GetString(478)
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = StringTable.GetString(495)
      Me.TopMost = True
      CType(Me.PicIco, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

    End Sub
    Friend WithEvents LabMessage As System.Windows.Forms.Label
    Friend WithEvents LabMail As System.Windows.Forms.Label
    Friend WithEvents LabWeb As System.Windows.Forms.Label

  End Class
End Namespace
