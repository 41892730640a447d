' Shows an about box with the assembly's file version, sized around its OK button, whose web and
' mail labels open their targets. Each link handler closes the dialog first and then passes the
' target to OpenTarget, which ignores any launch error.
Imports System.Reflection
Namespace App
Partial Friend Class AboutDialog

    Private Sub ButOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LabVersion.Text = "版本 " & AssemblyVersion()
        ' The form size comes from where the OK button sits, so moving that button in the designer
        ' resizes the dialog. The height adds the caption bar so the button is not clipped.
        Me.Width = ButOK.Right + 20
        Me.Height = ButOK.Bottom + SystemInformation.CaptionHeight + 20
    End Sub

    Private Sub LabWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabWeb.Click
        Me.Close()
        OpenTarget("http://www.sampleblog.example")
    End Sub

    Private Sub LabMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabMail.Click
        Me.Close()
        OpenTarget("mailTo:author@sampleblog.example?Subject=AniCtrl 3 (GitHub)")
    End Sub

    Private Sub OpenTarget(ByVal Target As String)
        Dim Process As Process = Nothing
        ' Any error from Start is swallowed, and Finally still releases the Process object.
        Try
            Process = New Process
            Process.StartInfo.FileName = Target
            Process.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            Process.Start()
        Catch
        Finally
            If Not Process Is Nothing Then
                Process.Close()
                Process.Dispose()
                Process = Nothing
            End If
        End Try
    End Sub

    Private Function AssemblyVersion() As String
        Dim Assembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim Attribute As Attribute = Nothing
        Try
            ' This is the fallback result when the loop finds no AssemblyFileVersionAttribute.
            AssemblyVersion = "1.0.*"
            Dim Attributes() As Object = Assembly.GetCustomAttributes(False)
            For i As Integer = 0 To Attributes.Length - 1
                Attribute = CType(Attributes(i), Attribute)
                If TypeOf (Attribute) Is System.Reflection.AssemblyFileVersionAttribute Then
                    ' The first matching attribute wins, and the function returns at once.
                    Return CType(Attribute, AssemblyFileVersionAttribute).Version
                End If
            Next
        Catch
            AssemblyVersion = "1.0.*"
        Finally
            If Not Attribute Is Nothing Then
                Attribute = Nothing
            End If
        End Try
    End Function

End Class
End Namespace
