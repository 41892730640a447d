Namespace Brarevia.NetButton
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetButton
    Inherits System.Windows.Forms.Control

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
        If disposing Then
            If Not (components Is Nothing) Then
            components.Dispose()
            End If
        End If
    Finally
    MyBase.Dispose(disposing)
    End Try
End Sub

    'Required by the Windows.Forms Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows.Forms Form Designer
    'It can be modified using the Windows.Forms Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.FadeIn = New System.Windows.Forms.Timer(Me.components)
        Me.FadeOut = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'FadeIn
        '
        Me.FadeIn.Interval = 30
        '
        'FadeOut
        '
        Me.FadeOut.Interval = 30
        '
        'NetButton
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.ForeColor = System.Drawing.Color.White
        Me.Name = "TextButton"
        Me.Size = New System.Drawing.Size(100, 32)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents FadeIn As System.Windows.Forms.Timer
    Private WithEvents FadeOut As System.Windows.Forms.Timer

End Class
End Namespace
