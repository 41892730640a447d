''' <summary>
''' The App assembly's example: one tab a part, each a TabPage class of this program that
''' creates that part's real controls.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Public Sub New()
        Text = "App example"
        ClientSize = New Size(720, 520)
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        For Each page As Type In GetType(ExampleForm).Assembly.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(TabPage))).OrderBy(Function(t) t.Name)
            tabs.TabPages.Add(DirectCast(Activator.CreateInstance(page), TabPage))
        Next
        Controls.Add(tabs)
    End Sub

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm())
    End Sub

End Class
