' Drives an about dialog. On load it shows the file version read from the executing assembly's
' attributes and sizes the window around the OK button. Each link label closes the dialog and then
' passes a web address to OpenUrl.
Imports System
Imports System.Diagnostics
Imports System.Reflection
Namespace About
Friend Class AboutForm

    Private Sub LabWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabWeb.Click
        Me.Close()
        OpenUrl("http://www.toolvendor.example/VBE/Doc/3x")
    End Sub
#Region "声明"

#End Region


#Region "事件函数"
    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.LabVersion.Text = "软件版本：" & GetVersion()
        ' The form's size follows the OK button's right and bottom edges, so moving that button
        ' resizes the form. The height also adds the caption bar, because the form's Height counts
        ' it.
        Me.Width = Me.ButOK.Right + 20
        Me.Height = Me.ButOK.Bottom + SystemInformation.CaptionHeight + 20
    End Sub
#End Region

#Region "邮件前往"
    Private Sub LabMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabMail.Click
        Me.Close()
        OpenUrl("http://www.toolvendor.example")
    End Sub
    Private Sub OpenUrl(ByVal url As String)
        Dim proc As Process = Nothing
        Try
            proc = New Process
            ' The URL itself is the file to start. Any failure to start is swallowed, and Finally
            ' releases the Process object either way.
            proc.StartInfo.FileName = url
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            proc.Start()
        Catch
        Finally
            If proc IsNot Nothing Then
                proc.Close()
                proc.Dispose()
                proc = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "获取版本号"
    Private Function GetVersion() As String
        Dim asm As Reflection.Assembly = _
            Reflection.Assembly.GetExecutingAssembly()
        Dim attr As System.Attribute = Nothing
        Try
            ' This preset stays the result if no AssemblyFileVersionAttribute is found or reading
            ' the attributes throws. The loop stops at the first match.
            GetVersion = "V3.x.99999"
            For Each item As System.Attribute In asm.GetCustomAttributes(False)
                attr = item
                If TypeOf (attr) Is System.Reflection.AssemblyFileVersionAttribute Then
                    GetVersion = CType(attr, System.Reflection.AssemblyFileVersionAttribute).Version
                    Exit For

                End If
            Next
        Catch
            GetVersion = "V3.x.99999"
        Finally
            If attr IsNot Nothing Then
                attr = Nothing
            End If
        End Try
    End Function
#End Region
End Class
End Namespace
