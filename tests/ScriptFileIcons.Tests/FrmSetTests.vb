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

    ''' <summary>The types of the Apply and restore tests: log has none, txt an icon and an icon handler, xul a shared one.</summary>
    Private Shared Sub SeedTypes(ByVal run As ProgramRun)
        run.Driver.SetValue(".txt", "", "txtfile")
        run.Driver.SetValue("txtfile\DefaultIcon", "", "C:\Old\text.ico,0")
        run.Driver.SetValue("txtfile\ShellEx\IconHandler", "", "{Handler}")
        run.Driver.SetValue(".xul", "", "xmlfile")
        run.Driver.SetValue(".xml", "", "xmlfile")
        run.Driver.SetValue("xmlfile", "", "XML Document")
        run.Driver.SetValue("xmlfile\DefaultIcon", "", "C:\Old\xml.ico,0")
        run.Driver.SetValue("xmlfile\shell\open\command", "", "notepad.exe %1")
        run.Driver.SetValue(".ini", "", "")
        run.Driver.SetValue(".css", "", "CSSfile")
        run.Driver.Start()
        For Each e As String In {"log", "txt", "xul", "ini", "css"}
            run.Driver.CheckRow(e, True)
        Next
        run.Driver.Click("cmdApply")
    End Sub

    <Fact>
    Public Sub ApplySetsTheIconOfCheckedRowsAndKeepsTheFirstBackup()
        Using run As New ProgramRun()
            SeedTypes(run)
            Dim d As ProgramDriver = run.Driver
            Assert.Equal("LOGfile", d.GetValue(".log"))
            Assert.Equal("Log File", d.GetValue("LOGfile"))
            Assert.Equal(ProgramRun.Exe & ",15", d.GetValue("LOGfile\DefaultIcon"))
            Assert.Equal("NONE", d.GetValue("LOGfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal(ProgramRun.Exe & ",31", d.GetValue("txtfile\DefaultIcon"))
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            Assert.Null(d.GetValue("txtfile\ShellEx\IconHandler"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler", "SFI_Backup"))
            ' The shared type keeps its icon; xul gets a copy of it of its own.
            Assert.Equal("XULfile", d.GetValue(".xul"))
            Assert.Equal("XML User Interface Language Document", d.GetValue("XULfile"))
            Assert.Equal(ProgramRun.Exe & ",35", d.GetValue("XULfile\DefaultIcon"))
            Assert.Equal("notepad.exe %1", d.GetValue("XULfile\shell\open\command"))
            Assert.Equal("C:\Old\xml.ico,0", d.GetValue("xmlfile\DefaultIcon"))
            Assert.Equal("xmlfile", d.GetValue(".xml"))
            ' No handler and a missing handler get a type with a description and the icon.
            Assert.Equal("INIfile", d.GetValue(".ini"))
            Assert.Equal(ProgramRun.Exe & ",12", d.GetValue("INIfile\DefaultIcon"))
            Assert.Equal("Cascading Style Sheet Document", d.GetValue("CSSfile"))
            Assert.Equal(ProgramRun.Exe & ",4", d.GetValue("CSSfile\DefaultIcon"))
            For Each e As String In {"log", "txt", "xul", "ini", "css"}
                Assert.Equal("True", d.Row(e)(3))
            Next
            Assert.Equal("False", d.Row("xml")(3))

            d.Click("cmdApply")
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler", "SFI_Backup"))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyRestoresUncheckedRowsFromTheirBackups()
        Using run As New ProgramRun()
            SeedTypes(run)
            Dim d As ProgramDriver = run.Driver
            For Each e As String In {"log", "txt", "xul"}
                d.CheckRow(e, False)
            Next
            d.Click("cmdApply")
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon"))
            Assert.Null(d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler"))
            Assert.Null(d.GetValue("txtfile\ShellEx\IconHandler", "SFI_Backup"))
            Assert.Equal("C:\Old\xml.ico,0", d.GetValue("XULfile\DefaultIcon"))
            ' The backup was NONE: the value goes, and the keys left empty with it.
            Assert.Null(d.GetValue("LOGfile\DefaultIcon"))
            Assert.Equal({"Missing File Type", "False"}, {d.Row("log")(0), d.Row("log")(3)})
            Assert.Equal({"txtfile", "False"}, {d.Row("txt")(0), d.Row("txt")(3)})
            Assert.Equal("True", d.Row("ini")(3))
        End Using
    End Sub
End Class
