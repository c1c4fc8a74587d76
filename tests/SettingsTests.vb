' landanor.ini beside the running program: Load fills the fields, closing writes them back.
Public Class SettingsTests
    <Fact>
    Public Sub LoadShowsTheIniAndClosingWritesTheFieldsBack()
        ' The ini is written before the form exists, so the Load that Show raises reads it.
        File.WriteAllText(IniPath, String.Join(vbLf, "[TORSANIX]", "savedir=/tmp/logs", "id=taro", "pass=pw1",
                                               "landanor=sen04", "url=http://127.0.0.1:1/cgi-bin/", "logname=thread"))
        Try
            Dim form As New MainForm
            form.Show()
            Assert.Equal({"/tmp/logs", "taro", "pw1", "sen04", "http://127.0.0.1:1/cgi-bin/"},
                         {form.savedir.Text, form.ID.Text, form.pass.Text, form.LANDANORNo.Text, form.BaseURL.Text})
            Assert.True(form.CheckName.Checked)
            Assert.Equal(appname, form.StatusLabel.Text)

            form.ID.Text = "hanako"
            form.savedir.Text = "/tmp/other"
            form.Close()
            Dim lines() As String = File.ReadAllLines(IniPath)
            Assert.Contains("id=hanako", lines)
            Assert.Contains("savedir=/tmp/other", lines)
            ' The pass and logname were not touched on the form, yet closing still writes them
            ' back unchanged.
            Assert.Contains("pass=pw1", lines)
            Assert.Contains("logname=thread", lines)
        Finally
            ' The ini is deleted even on failure, so later tests start without one.
            File.Delete(IniPath)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutIniTheFieldsShowTheDefaults()
        ' With no ini beside the program, Load falls back to the defaults listed below.
        File.Delete(IniPath)
        WithShownForm(
            Sub(form)
                Assert.Equal({"C:\LANDANOR\", "", "", "san17", "http://host.example/cgi-bin/"},
                             {form.savedir.Text, form.ID.Text, form.pass.Text, form.LANDANORNo.Text, form.BaseURL.Text})
                Assert.False(form.CheckName.Checked)
            End Sub)
    End Sub
End Class
