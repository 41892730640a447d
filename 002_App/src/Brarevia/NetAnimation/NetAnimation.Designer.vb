Namespace Brarevia.NetAnimation
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetAnimation
    Inherits CommonControlBase

    ' Disposes the control after closing the current animation.
    <Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ReleaseAnimation() ' Free all internal resources

            If disposing Then
                ' Release all managed resources

                If components IsNot Nothing Then
                    components.Dispose() ' Releases managed resources only
                End If
            End If
        Finally
            MyBase.Dispose(disposing) ' Dispose base class
        End Try
    End Sub

    ' The Component Designer requires this member.
    Private components As System.ComponentModel.IContainer

    ' The Component Designer requires this procedure.
    ' Do not modify it with the code editor.
    <Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.SuspendLayout()

        Me.Name = "AnimationTypeConverter"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
