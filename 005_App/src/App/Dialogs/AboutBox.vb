' Shows an about dialog with the program's version and two clickable labels whose string-table
' targets are opened through Process. On load, the version label is filled from the assembly's
' file version attribute, and the form is sized to end 20 pixels past the OK button. Each link
' click closes the form before launching its target.
Imports System.Reflection

Namespace App.Dialogs
  Partial Friend Class AboutBox
    Inherits Form

    Public Sub New()

      MyBase.New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

    End Sub

    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
      Me.Close()
    End Sub

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' GetVersion returns string 673 when no AssemblyFileVersionAttribute is found or reading the
      ' attributes throws.
      Me.LabVersion.Text = StringTable.GetString(548) + Me.GetVersion()
      ' The form size follows the designer position of the OK button. The height adds the title
      ' bar because Bottom is measured in client coordinates.
      Me.Width = Me.ButOK.Right + 20
      Me.Height = Me.ButOK.Bottom + SystemInformation.CaptionHeight + 20
    End Sub

    Private Sub LabWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabWeb.Click
      Me.Close()
      Me.OpenLink(StringTable.GetString(565))
    End Sub

    Private Sub LabMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabMail.Click
      Me.Close()
      Me.OpenLink(StringTable.GetString(622))
    End Sub

    Private Sub OpenLink(ByVal target As String)
      Dim proc As System.Diagnostics.Process = Nothing
      Try
        proc = New System.Diagnostics.Process
        proc.StartInfo.FileName = target
        proc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
        proc.Start()
      Catch
      Finally
        ' Closing the Process object releases its handle but leaves any started program running.
        If Not proc Is Nothing Then
          proc.Close()
          proc.Dispose()
          proc = Nothing
        End If
      End Try

    End Sub

#Region "Version"
    'Return version.
    Private Function GetVersion() As String
      Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
      Dim attr As System.Attribute = Nothing
      Dim version As String
      Try
        version = StringTable.GetString(673)
        For Each attr In asm.GetCustomAttributes(False)
          If TypeOf attr Is System.Reflection.AssemblyFileVersionAttribute Then
            version = CType(attr, AssemblyFileVersionAttribute).Version
            Exit For
          End If
        Next
      Catch
        version = StringTable.GetString(673)
      Finally
        If Not attr Is Nothing Then
          attr = Nothing
        End If
      End Try
      Return version
    End Function
#End Region

  End Class
End Namespace
