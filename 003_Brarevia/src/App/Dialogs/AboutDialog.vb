' Shows the about or message dialog. On load it fills the version label from the executing
' assembly's file-version attribute and sizes the form to end just past the OK button. The OK
' button closes the dialog. Each link label closes it and then passes a target to OpenLink, which
' launches it through a Process and ignores any failure.
Namespace App.Dialogs
	Friend Class AboutDialog

		Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
			Me.Close()
		End Sub

		Private Sub AboutDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
			' GetFileVersion yields an empty string when the attribute is absent or reading fails,
			' so the label is then blank.
			Me.LabVersion.Text = "" & GetFileVersion()
			' The 20-pixel right and bottom margins are measured from the OK button, so moving
			' that button resizes the form. The height also adds the title bar's caption height.
			Me.Width = Me.ButOK.Right + 20
			Me.Height = Me.ButOK.Bottom + System.Windows.Forms.SystemInformation.CaptionHeight + 20
		End Sub

		Private Sub LabWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabWeb.Click
			Me.Close()
			' Close runs before OpenLink, so the dialog is dismissed even when launching fails.
			Me.OpenLink("")
		End Sub

		Private Sub LabMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabMail.Click
			Me.Close()
			Me.OpenLink("")
		End Sub

		''' <summary>
		''' Open a link with the associated application
		''' </summary>
		''' <param name="link">Link to open</param>
		Private Sub OpenLink(ByVal link As String)
			Dim proc As System.Diagnostics.Process = Nothing
			Try
				proc = New System.Diagnostics.Process()
				proc.StartInfo.FileName = link
				proc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
				' Any exception from Start is swallowed. The Finally block then releases this
				' Process component, which does not end a program it launched.
				proc.Start()
			Catch ex As System.Exception
			Finally
				If proc IsNot Nothing Then
					proc.Close()
					proc.Dispose()
					proc = Nothing
				End If
			End Try
		End Sub

		''' <summary>
		''' Get the file version of the executing assembly
		''' </summary>
		Private Function GetFileVersion() As String
			Dim version As String
			Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
			Dim attr As System.Attribute = Nothing
			Try
				version = ""
				For Each attr In asm.GetCustomAttributes(False)
					' Only the first AssemblyFileVersionAttribute found is used. Without one the
					' loop ends and version stays empty.
					If TypeOf attr Is System.Reflection.AssemblyFileVersionAttribute Then
						version = CType(attr, System.Reflection.AssemblyFileVersionAttribute).Version
						Exit For
					End If
				Next
			Catch ex As System.Exception
				version = ""
			Finally
				If attr IsNot Nothing Then
					attr = Nothing
				End If
			End Try
			Return version
		End Function
	End Class
End Namespace
