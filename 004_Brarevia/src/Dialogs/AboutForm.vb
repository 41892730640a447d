' Shows an about dialog whose version line joins a resource prefix to the executing assembly's
' file version, and which sizes itself around the OK button. Each label click closes the dialog,
' then hands a resource-defined target to the shell.
Imports System.Diagnostics

Namespace Dialogs
Partial Friend Class AboutForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' GetFileVersion falls back to resource string 628 when no file version attribute is found
        ' or reading attributes throws.
        Me.VersionLabel.Text = ResourceStrings.GetString(503) & GetFileVersion()
        Me.Width = (Me.OkButton.Right + 20)
        ' Height includes the title bar, so its height is added: a button bottom of 150 with a
        ' 23-pixel caption gives 193.
        Me.Height = (Me.OkButton.Bottom + System.Windows.Forms.SystemInformation.CaptionHeight + 20)

    End Sub

    Private Sub WebLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WebLabel.Click
        ' Closing first means the dialog is gone even when launching the target fails.
        Me.Close()
        OpenLink(ResourceStrings.GetString(520))
    End Sub
    Private Sub MailLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MailLabel.Click
        Me.Close()
        OpenLink(ResourceStrings.GetString(577))
    End Sub

    Private Sub OpenLink(ByVal target As String)
        Dim linkProcess As Process = Nothing
        ' Start errors are swallowed, and the Finally releases the Process object whether or not
        ' it started.
        Try
            linkProcess = New Process
            linkProcess.StartInfo.FileName = target
            linkProcess.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            linkProcess.Start()
        Catch
        Finally
            If Not linkProcess Is Nothing Then
                linkProcess.Close()
                linkProcess.Dispose()
                linkProcess = Nothing
            End If
        End Try
    End Sub
    'ver
    Private Function GetFileVersion() As String
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim attr As Attribute = Nothing
        Try
            Dim version As String = ResourceStrings.GetString(628)
            For Each attr In currentAssembly.GetCustomAttributes(False)
                If TypeOf (attr) Is System.Reflection.AssemblyFileVersionAttribute Then
                    version = CType(attr, System.Reflection.AssemblyFileVersionAttribute).Version
                    ' The first file version attribute found is the one used.
                    Exit For
                End If
            Next attr
            Return version
        Catch
            Return ResourceStrings.GetString(628)
        Finally
            If Not attr Is Nothing Then
                attr = Nothing
            End If
        End Try
    End Function
End Class
End Namespace
