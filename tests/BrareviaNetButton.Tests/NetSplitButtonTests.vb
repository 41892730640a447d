Public Class NetSplitButtonTests

    <Fact>
    Public Sub ClickOnMainPartRaisesClickAndSetsTheFormsDialogResult()
        Using form As New Form(), button As New NetSplitButton With {.DialogResult = DialogResult.Yes}
            form.Controls.Add(button)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            ModalCloser.Run(AddressOf button.PerformClick)
            Assert.Equal(1, clicks)
            Assert.Equal(DialogResult.Yes, form.DialogResult)
        End Using
    End Sub

End Class
