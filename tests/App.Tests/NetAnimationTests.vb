Imports System.ComponentModel
Imports System.IO
Imports Brarevia.NetAnimation

Public Class NetAnimationTests

    ' 002's About dialog (Friend in App), shown modeless; label is clicked as a user does.
    Private Shared Function ShowAbout() As Form
        Dim about = DirectCast(Activator.CreateInstance(GetType(NetAnimation).Assembly.GetType("App.AboutDialog"), True), Form)
        about.Show()
        Application.DoEvents()
        Return about
    End Function

    Private Shared Sub ClickLabel(ByVal about As Form, ByVal name As String)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about.Controls(name), {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub AboutOkCloses()
        Dim about = ShowAbout()
        DirectCast(about.Controls("ButOK"), Button).PerformClick()
        Assert.True(about.IsDisposed)
    End Sub

    <Theory>
    <InlineData("LabWeb", "http://www.sampleblog.example")>
    <InlineData("LabMail", "mailTo:author@sampleblog.example?Subject=AniCtrl 3 (GitHub)")>
    Public Sub AboutLinkClosesAndOpensItsTarget(ByVal label As String, ByVal target As String)
        Dim log = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
        Dim about = ShowAbout()
        ClickLabel(about, label)
        Assert.True(about.IsDisposed)
        Dim waited = Stopwatch.StartNew()
        Do While File.ReadAllText(log) = "" AndAlso waited.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal(target & vbLf, File.ReadAllText(log))
    End Sub

End Class
