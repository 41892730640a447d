Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ButtonListDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("gfffgfggfgfh", "gfffgfggfgfh")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ButtonListDialog))
        Me.CancelDialogButton = New System.Windows.Forms.Button()
        Me.DisplayedButtonsLabel = New System.Windows.Forms.Label()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.AvailableColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.AvailableButtonsLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.AvailableListView = New System.Windows.Forms.ListView()
        Me.IconImages = New System.Windows.Forms.ImageList(Me.components)
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DisplayedListView = New System.Windows.Forms.ListView()
        Me.DisplayedColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Location = New System.Drawing.Point(484, 58)
        Me.CancelDialogButton.Name = "butCancel"
        Me.CancelDialogButton.Size = New System.Drawing.Size(83, 23)
        Me.CancelDialogButton.TabIndex = 5
        Me.CancelDialogButton.Text = "Cancel"
        Me.CancelDialogButton.UseVisualStyleBackColor = True
        '
        'DisplayedButtonsLabel
        '
        Me.DisplayedButtonsLabel.AutoSize = True
        Me.DisplayedButtonsLabel.Location = New System.Drawing.Point(290, 9)
        Me.DisplayedButtonsLabel.Name = "lblDisplayedButtons"
        Me.DisplayedButtonsLabel.Size = New System.Drawing.Size(95, 13)
        Me.DisplayedButtonsLabel.TabIndex = 1
        Me.DisplayedButtonsLabel.Text = "Displayed Buttons:"
        '
        'RemoveButton
        '
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(203, 107)
        Me.RemoveButton.Name = "butRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(84, 23)
        Me.RemoveButton.TabIndex = 8
        Me.RemoveButton.Text = "Remove <="
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(203, 69)
        Me.AddButton.Name = "butAdd"
        Me.AddButton.Size = New System.Drawing.Size(84, 23)
        Me.AddButton.TabIndex = 6
        Me.AddButton.Text = "Add =>"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'AvailableColumnHeader
        '
        Me.AvailableColumnHeader.Width = 163
        '
        'AvailableButtonsLabel
        '
        Me.AvailableButtonsLabel.AutoSize = True
        Me.AvailableButtonsLabel.Location = New System.Drawing.Point(9, 9)
        Me.AvailableButtonsLabel.Name = "lblAvailableButtons"
        Me.AvailableButtonsLabel.Size = New System.Drawing.Size(92, 13)
        Me.AvailableButtonsLabel.TabIndex = 0
        Me.AvailableButtonsLabel.Text = "Available Buttons:"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(484, 87)
        Me.ResetButton.Name = "butReset"
        Me.ResetButton.Size = New System.Drawing.Size(83, 23)
        Me.ResetButton.TabIndex = 7
        Me.ResetButton.Text = "Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'AvailableListView
        '
        Me.AvailableListView.AllowDrop = True
        Me.AvailableListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.AvailableColumnHeader})
        Me.AvailableListView.FullRowSelect = True
        Me.AvailableListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.AvailableListView.HideSelection = False
        ListViewItem1.Tag = "gfffgfggfgfh"
        Me.AvailableListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.AvailableListView.Location = New System.Drawing.Point(12, 29)
        Me.AvailableListView.MultiSelect = False
        Me.AvailableListView.Name = "lsvAvailable"
        Me.AvailableListView.Size = New System.Drawing.Size(185, 158)
        Me.AvailableListView.SmallImageList = Me.IconImages
        Me.AvailableListView.TabIndex = 2
        Me.AvailableListView.UseCompatibleStateImageBehavior = False
        Me.AvailableListView.View = System.Windows.Forms.View.Details
        '
        'IconImages
        '
        Me.IconImages.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImages.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImages.Images.SetKeyName(0, "gfffgfggfgfh")
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Enabled = True
        Me.RefreshTimer.Interval = 10
        '
        'DisplayedListView
        '
        Me.DisplayedListView.AllowDrop = True
        Me.DisplayedListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DisplayedColumnHeader})
        Me.DisplayedListView.FullRowSelect = True
        Me.DisplayedListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.DisplayedListView.HideSelection = False
        Me.DisplayedListView.Location = New System.Drawing.Point(293, 29)
        Me.DisplayedListView.MultiSelect = False
        Me.DisplayedListView.Name = "lsvDisplayed"
        Me.DisplayedListView.Size = New System.Drawing.Size(185, 158)
        Me.DisplayedListView.SmallImageList = Me.IconImages
        Me.DisplayedListView.TabIndex = 3
        Me.DisplayedListView.UseCompatibleStateImageBehavior = False
        Me.DisplayedListView.View = System.Windows.Forms.View.Details
        '
        'DisplayedColumnHeader
        '
        Me.DisplayedColumnHeader.Width = 163
        '
        'ApplyButton
        '
        Me.ApplyButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplyButton.Location = New System.Drawing.Point(484, 29)
        Me.ApplyButton.Name = "butApply"
        Me.ApplyButton.Size = New System.Drawing.Size(83, 23)
        Me.ApplyButton.TabIndex = 4
        Me.ApplyButton.Text = "Apply"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Enabled = False
        Me.MoveDownButton.Location = New System.Drawing.Point(484, 163)
        Me.MoveDownButton.Name = "butMoveDown"
        Me.MoveDownButton.Size = New System.Drawing.Size(83, 24)
        Me.MoveDownButton.TabIndex = 10
        Me.MoveDownButton.Text = "Move Down"
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Enabled = False
        Me.MoveUpButton.Location = New System.Drawing.Point(484, 135)
        Me.MoveUpButton.Name = "butMoveUp"
        Me.MoveUpButton.Size = New System.Drawing.Size(83, 24)
        Me.MoveUpButton.TabIndex = 9
        Me.MoveUpButton.Text = "Move Up"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'ButtonListDialog
        '
        Me.AcceptButton = Me.ApplyButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(577, 206)
        Me.Controls.Add(Me.CancelDialogButton)
        Me.Controls.Add(Me.DisplayedButtonsLabel)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.AvailableButtonsLabel)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.AvailableListView)
        Me.Controls.Add(Me.DisplayedListView)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DisplayAndOrder"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Display && order available buttons"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents DisplayedButtonsLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AvailableColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents AvailableButtonsLabel As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents AvailableListView As System.Windows.Forms.ListView
    Friend WithEvents IconImages As System.Windows.Forms.ImageList
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents DisplayedListView As System.Windows.Forms.ListView
    Friend WithEvents DisplayedColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
End Class
End Namespace
