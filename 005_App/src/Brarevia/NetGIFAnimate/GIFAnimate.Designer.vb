Namespace Brarevia.NetGIFAnimate
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GIFAnimate
    Inherits System.Windows.Forms.UserControl

    'Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing) Then
                If (Not (Me.components) Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'GIFAnimate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.DoubleBuffered = True
        Me.Name = "GIFAnimate"
        Me.Size = New System.Drawing.Size(93, 91)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
