''' <summary>
''' Plays the user at the modal windows the code under test opens (the licence nags, the
''' dialogs): while an action runs, each modal form that appears is answered, by default with OK.
''' </summary>
Friend NotInheritable Class ModalCloser

    ''' <summary>The captions of all modal forms answered so far in this test run.</summary>
    Friend Shared ReadOnly Answered As New List(Of String)

    ''' <summary>Runs action; answer is called on each modal form that opens meanwhile.</summary>
    Friend Shared Sub Run(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If openForm.Modal AndAlso openForm.Visible Then
                        Answered.Add(openForm.Text)
                        If answer Is Nothing Then openForm.DialogResult = DialogResult.OK Else answer(openForm)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

End Class
