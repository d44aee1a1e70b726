Public Class FrmSetTests

    Private Const Editor As String = """C:\Program Files\My Editor\editor.exe"" ""%1"""

    <Fact>
    Public Sub StartListsEveryExtensionWithItsIconAndRegistryState()
        Using run As New ProgramRun()
            run.Driver.SetValue(".txt", "", "txtfile")
            run.Driver.SetValue("txtfile\DefaultIcon", "", "C:\Windows\notepad.exe,0")
            run.Driver.SetValue("txtfile\shell\open\command", "", Editor)
            run.Driver.SetValue(".ini", "", "inifile")
            run.Driver.SetValue("inifile", "", "Configuration Settings")
            run.Driver.Start()

            Dim extensions() As String = run.Driver.Extensions()
            Assert.Equal(54, extensions.Length)
            Assert.Equal({"bat", "cmd", "cgi", "config"}, extensions.Take(4))
            Assert.Equal("xul", extensions.Last())
            For Each e As String In extensions
                Assert.Equal("True", run.Driver.Row(e)(4))
            Next
            Assert.Equal({"txtfile", "Editor", "Disabled", "False", "True"}, run.Driver.Row("txt"))
            Assert.Equal({"No Icon", "Disabled", "Disabled", "False", "True"}, run.Driver.Row("ini"))
            Assert.Equal({"Missing File Type", "Disabled", "Disabled", "False", "True"}, run.Driver.Row("log"))
        End Using
    End Sub
End Class
