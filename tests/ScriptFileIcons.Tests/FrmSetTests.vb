''' <summary>
''' Tests that drive frmSet as a user would and check both its rows and the registry it leaves
''' behind. Each test opens a ProgramRun, which gives it a registry of its own in a separate domain,
''' and seeds values with SetValue before Start, since the rows are loaded when the window opens. It
''' then selects and checks rows, sets controls and clicks buttons through the driver. Row(e)
''' returns Registry, Open With, Edit With, the check and whether an icon shows, as indices 0 to 4.
''' Apply writes the program's icon or command and keeps the earlier value as an SFI_ backup, which
''' a later restore puts back.
''' </summary>
Public Class FrmSetTests

    ''' <summary>
    ''' A quoted program path followed by a quoted %1, so the Open With and Edit With columns must
    ''' pick the file name out of the first argument and show "Editor".
    ''' </summary>
    Private Const Editor As String = """C:\Program Files\My Editor\editor.exe"" ""%1"""

    <Fact>
    Public Sub StartListsEveryExtensionWithItsIconAndRegistryState()
        ' Dispose closes the window and unloads the domain, so every test ends without a program
        ' thread left running.
        Using run As New ProgramRun()
            ' These are written before Start because the rows only read the registry when the
            ' window loads.
            run.Driver.SetValue(".txt", "", "txtfile")
            run.Driver.SetValue("txtfile\DefaultIcon", "", "C:\Windows\notepad.exe,0")
            run.Driver.SetValue("txtfile\shell\open\command", "", Editor)
            run.Driver.Start()

            Dim extensions() As String = run.Driver.Extensions()
            ' The first four names and the last one pin the list's order, which is not
            ' alphabetical: cgi comes after cmd.
            Assert.Equal(54, extensions.Length)
            Assert.Equal({"bat", "cmd", "cgi", "config"}, extensions.Take(4))
            Assert.Equal("xul", extensions.Last())
            For Each e As String In extensions
                ' Every row shows an image, including rows with no registry entry at all.
                Assert.Equal("True", run.Driver.Row(e)(4))
            Next
            ' txt has no edit verb, so Edit With shows Disabled; it is unchecked because its icon
            ' is not the program's.
            Assert.Equal({"txtfile", "Editor", "Disabled", "False", "True"}, run.Driver.Row("txt"))
            ' No .log key exists in this registry, so the lookup stops at the extension.
            Assert.Equal({"Missing File Type", "Disabled", "Disabled", "False", "True"}, run.Driver.Row("log"))
        End Using
    End Sub

    ''' <summary>The types of the Apply and restore tests: log has none, txt an icon and an icon handler, xul a shared one.</summary>
    Private Shared Sub SeedTypes(ByVal run As ProgramRun, ByVal ParamArray more() As String)
        ' txt gets an icon and an icon handler, so the test can check that both are backed up.
        run.Driver.SetValue(".txt", "", "txtfile")
        run.Driver.SetValue("txtfile\DefaultIcon", "", "C:\Old\text.ico,0")
        run.Driver.SetValue("txtfile\ShellEx\IconHandler", "", "{Handler}")
        ' xul and xml share one type, which Apply must split rather than change for both.
        run.Driver.SetValue(".xul", "", "xmlfile")
        run.Driver.SetValue(".xml", "", "xmlfile")
        run.Driver.SetValue("xmlfile", "", "XML Document")
        run.Driver.SetValue("xmlfile\DefaultIcon", "", "C:\Old\xml.ico,0")
        run.Driver.SetValue("xmlfile\shell\open\command", "", "notepad.exe %1")
        ' An empty type name leads to "No Handler", and a type name with no key (CSSfile) leads to
        ' "Missing Handler".
        run.Driver.SetValue(".ini", "", "")
        run.Driver.SetValue(".css", "", "CSSfile")
        ' Start runs here, so callers must seed any extra values before calling this.
        run.Driver.Start()
        ' Extra extensions are checked along with the five fixed ones, and then one Apply writes
        ' them all.
        For Each e As String In {"log", "txt", "xul", "ini", "css"}.Concat(more)
            run.Driver.CheckRow(e, True)
        Next
        run.Driver.Click("cmdApply")
    End Sub

    <Fact>
    Public Sub ApplySetsTheIconOfCheckedRowsAndKeepsTheFirstBackup()
        Using run As New ProgramRun()
            ' This has to be seeded before SeedTypes, because SeedTypes starts the program.
            run.Driver.SetValue(".ps1", "", "Microsoft.PowerShellScript.1")
            SeedTypes(run, "ps1")
            Dim d As ProgramDriver = run.Driver
            Assert.Equal("LOGfile", d.GetValue(".log"))
            Assert.Equal("Log File", d.GetValue("LOGfile"))
            ' The icon index after the comma depends on the extension, for example 15 for log and
            ' 31 for txt.
            Assert.Equal(ProgramRun.Exe & ",15", d.GetValue("LOGfile\DefaultIcon"))
            ' NONE records that there was no icon to restore.
            Assert.Equal("NONE", d.GetValue("LOGfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal(ProgramRun.Exe & ",31", d.GetValue("txtfile\DefaultIcon"))
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            ' The handler value is removed from its key and kept only in the backup.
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
            ' A missing type of another name is not copied: the extension gets a new one.
            Assert.Equal(ProgramRun.Exe & ",23", d.GetValue("PS1file\DefaultIcon"))
            For Each e As String In {"log", "txt", "xul", "ini", "css"}
                Assert.Equal("True", d.Row(e)(3))
            Next
            ' xml keeps the shared type and was never checked.
            Assert.Equal("False", d.Row("xml")(3))

            ' A second Apply must not overwrite the backups with the program's own values; the
            ' first backup stays.
            d.Click("cmdApply")
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler", "SFI_Backup"))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyRestoresUncheckedRowsFromTheirBackups()
        Using run As New ProgramRun()
            ' xml is set before xul splits off from the type they share.
            SeedTypes(run, "xml")
            Dim d As ProgramDriver = run.Driver
            For Each e As String In {"log", "txt", "xul", "xml"}
                ' Unchecking a row and applying restores it from its backups.
                d.CheckRow(e, False)
            Next
            d.Click("cmdApply")
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon"))
            ' A backup is deleted once it has been restored.
            Assert.Null(d.GetValue("txtfile\DefaultIcon", "SFI_Backup"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler"))
            Assert.Null(d.GetValue("txtfile\ShellEx\IconHandler", "SFI_Backup"))
            ' XULfile stays a type of its own after the restore but gets its backed-up icon back,
            ' which is the old xml one.
            Assert.Equal("C:\Old\xml.ico,0", d.GetValue("XULfile\DefaultIcon"))
            Assert.Equal("C:\Old\xml.ico,0", d.GetValue("xmlfile\DefaultIcon"))
            ' The backup was NONE: the value goes, and the DefaultIcon key left empty with it.
            Assert.Null(d.GetValue("LOGfile\DefaultIcon"))
            ' LOGfile still exists, but now has no icon.
            Assert.Equal({"No Icon", "False"}, {d.Row("log")(0), d.Row("log")(3)})
            Assert.Equal({"txtfile", "False"}, {d.Row("txt")(0), d.Row("txt")(3)})
            ' Rows left checked are not touched by the restore.
            Assert.Equal("True", d.Row("ini")(3))
        End Using
    End Sub

    <Fact>
    Public Sub SelectAllChecksEveryRowAndIsClearedByOneRow()
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            d.Start()
            ' On a fresh registry no row has the program's icon, so Select All starts cleared.
            Assert.False(CBool(d.GetProperty("chkAll", "Checked")))
            d.SetProperty("chkAll", "Checked", True)
            ' Checking Select All checks every row, and clearing it unchecks every row.
            Assert.All(d.Extensions(), Sub(e) Assert.Equal("True", d.Row(e)(3)))
            d.SetProperty("chkAll", "Checked", False)
            Assert.All(d.Extensions(), Sub(e) Assert.Equal("False", d.Row(e)(3)))

            ' Once every icon is set, it is checked after loading.
            d.SetProperty("chkAll", "Checked", True)
            d.Click("cmdApply")
            Assert.True(CBool(d.GetProperty("chkAll", "Checked")))
            d.CheckRow("txt", False)
            ' Unchecking one row clears Select All but leaves the other rows checked.
            Assert.False(CBool(d.GetProperty("chkAll", "Checked")))
            Assert.Equal("True", d.Row("log")(3))
        End Using
    End Sub

    ''' <summary>Open With and Edit With: the column of the verb, its key and its backup value.</summary>
    <Theory>
    <InlineData("Open", "open", 1, "SFI_OpenBackup", "&Open")>
    <InlineData("Edit", "edit", 2, "SFI_EditBackup", "E&dit")>
    Public Sub WithSetsTheCommandOfCheckedRowsAndRestoresIt(ByVal verb As String, ByVal key As String, ByVal column As Integer, ByVal backup As String, ByVal menu As String)
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            For Each type As String In {"txt", "ini"}
                d.SetValue("." & type, "", type & "file")
                ' txt and ini share the same command, while log and css have no command.
                d.SetValue(type & "file\shell\" & key & "\command", "", "notepad.exe %1")
            Next
            d.Start()
            ' Several rows show a command only when all of them share it.
            d.SelectRows("txt", "ini")
            Assert.True(CBool(d.GetProperty("chk" & verb & "With", "Checked")))
            Assert.Equal("notepad.exe %1", d.GetProperty("txt" & verb & "With", "Text"))
            ' txt and log differ, so the check box is cleared and the text box is empty.
            d.SelectRows("txt", "log")
            Assert.False(CBool(d.GetProperty("chk" & verb & "With", "Checked")))
            Assert.Equal("", d.GetProperty("txt" & verb & "With", "Text"))
            d.SelectRows("log", "css")
            Assert.False(CBool(d.GetProperty("chk" & verb & "With", "Checked")))
            Assert.Equal("", d.GetProperty("txt" & verb & "With", "Text"))

            For Each e As String In {"txt", "log"}
                d.SelectRows(e)
                d.SetProperty("chk" & verb & "With", "Checked", True)
                ' The column shows the new program at once, before Apply.
                d.SetProperty("txt" & verb & "With", "Text", Editor)
                Assert.Equal("Editor", d.Row(e)(column))
                d.CheckRow(e, True)
            Next
            d.Click("cmdApply")
            Assert.Equal(Editor, d.GetValue("txtfile\shell\" & key & "\command"))
            ' The old command is backed up on the shell key, under the verb's own value name.
            Assert.Equal("notepad.exe %1", d.GetValue("txtfile\shell", backup))
            ' log had no verb, so Apply creates it with the verb's menu text.
            Assert.Equal(menu, d.GetValue("LOGfile\shell\" & key))
            Assert.Equal(Editor, d.GetValue("LOGfile\shell\" & key & "\command"))
            ' NONE marks that the verb did not exist before.
            Assert.Equal("NONE", d.GetValue("LOGfile\shell", backup))

            For Each e As String In {"log", "ini"}
                d.SelectRows(e)
                ' Clearing the verb's check box disables it for the selected row.
                d.SetProperty("chk" & verb & "With", "Checked", False)
                Assert.Equal("Disabled", d.Row(e)(column))
                d.CheckRow(e, True)
            Next
            d.Click("cmdApply")
            ' Applying a disabled verb removes the verb's key, both for log, whose verb Apply
            ' created, and for ini, whose verb was already there.
            Assert.Null(d.GetValue("LOGfile\shell\" & key))
            Assert.Null(d.GetValue("inifile\shell\" & key))

            ' A verb that Apply disabled comes back too.
            For Each e As String In {"txt", "log", "ini"}
                d.CheckRow(e, False)
            Next
            ' Unchecking the rows restores txt and ini from their backups and removes those
            ' backups.
            d.Click("cmdApply")
            For Each type As String In {"txt", "ini"}
                Assert.Equal("notepad.exe %1", d.GetValue(type & "file\shell\" & key & "\command"))
                Assert.Null(d.GetValue(type & "file\shell", backup))
            Next
            ' The NONE backup is used up, so a verb that another program adds later stays.
            d.SetValue("LOGfile\shell\" & key & "\command", "", "other.exe %1")
            d.Click("cmdApply")
            ' With no backup left, Apply leaves this command alone.
            Assert.Equal("other.exe %1", d.GetValue("LOGfile\shell\" & key & "\command"))
        End Using
    End Sub

    <Fact>
    Public Sub ResetShowsWhatChangedInTheRegistry()
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            d.Start()
            ' The registry changes while the window is open, so the row still shows the state it
            ' loaded.
            d.SetValue(".log", "", "logfile")
            d.SetValue("logfile\DefaultIcon", "", "C:\Old\log.ico,0")
            Assert.Equal("Missing File Type", d.Row("log")(0))
            ' Reset reads the registry again and updates the rows.
            d.Click("cmdReset")
            Assert.Equal("logfile", d.Row("log")(0))
        End Using
    End Sub

    <Fact>
    Public Sub UninstallRestoresEveryExtensionAndExits()
        ' The path is kept outside the first Using so that later runs can reopen the same registry
        ' once Dispose has written it out.
        Dim registryPath As String
        Using run As New ProgramRun()
            registryPath = run.RegistryPath
            ' This is seeded before SeedTypes, which starts the program.
            run.Driver.SetValue("txtfile\shell\open\command", "", "notepad.exe %1")
            SeedTypes(run)
            run.Driver.SelectRows("txt")
            run.Driver.SetProperty("txtOpenWith", "Text", Editor)
            run.Driver.Click("cmdApply")
            Assert.Equal(Editor, run.Driver.GetValue("txtfile\shell\open\command"))
        End Using
        Using run As New ProgramRun(registryPath)
            ' Uninstall runs as a separate process on the same registry, and 0 is its exit code.
            Assert.Equal(0, run.RunProcess("/uninstall"))
        End Using
        ' A third run reads what the uninstall process left behind.
        Using run As New ProgramRun(registryPath)
            Dim d As ProgramDriver = run.Driver
            Assert.Equal("C:\Old\text.ico,0", d.GetValue("txtfile\DefaultIcon"))
            Assert.Equal("{Handler}", d.GetValue("txtfile\ShellEx\IconHandler"))
            Assert.Equal("notepad.exe %1", d.GetValue("txtfile\shell\open\command"))
            Assert.Equal("C:\Old\xml.ico,0", d.GetValue("XULfile\DefaultIcon"))
            ' LOG and INI had NONE backups, so their icons are removed rather than restored.
            Assert.Null(d.GetValue("LOGfile\DefaultIcon"))
            Assert.Null(d.GetValue("INIfile\DefaultIcon"))
        End Using
    End Sub

    ''' <summary>A row is checked only when its type names the extension and its icon is this program's, with a backup.</summary>
    <Fact>
    Public Sub RowsAreCheckedOnlyWhereTheIconIsSet()
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            For Each e As String In {"bat", "css", "dtd", "err"}
                d.SetValue("." & e, "", e & "file")
            Next
            ' cmd maps to batfile, a type whose name is not cmd's own, so its row stays unchecked
            ' even though bat's row is checked.
            d.SetValue(".cmd", "", "batfile")
            d.SetValue("batfile\DefaultIcon", "", ProgramRun.Exe & ",1")
            d.SetValue("batfile\DefaultIcon", "SFI_Backup", "NONE")
            ' css has the program's icon but no backup.
            d.SetValue("cssfile\DefaultIcon", "", ProgramRun.Exe & ",4")
            d.SetValue("dtdfile\DefaultIcon", "", ProgramRun.Exe & ",5")
            d.SetValue("dtdfile\DefaultIcon", "SFI_Backup", "")
            ' err has a backup, but its icon is not the program's.
            d.SetValue("errfile\DefaultIcon", "", "C:\Old\err.ico,0")
            d.SetValue("errfile\DefaultIcon", "SFI_Backup", "NONE")
            d.Start()
            Assert.Equal("True", d.Row("bat")(3))
            For Each e As String In {"cmd", "css", "dtd", "err"}
                Assert.Equal("False", d.Row(e)(3))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RegistryColumnShowsWhereTheIconLookupStops()
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            ' Each extension stops the lookup at a different step: an empty type name, a type with
            ' no key, a type with no DefaultIcon key, and a DefaultIcon key whose default value is
            ' empty.
            d.SetValue(".ini", "", "")
            d.SetValue(".css", "", "cssfile")
            d.SetValue(".js", "", "jsfile")
            d.SetValue("jsfile", "", "JavaScript File")
            d.SetValue(".json", "", "jsonfile")
            d.SetValue("jsonfile\DefaultIcon", "", "")
            d.Start()
            Assert.Equal("No Handler", d.Row("ini")(0))
            Assert.Equal("Missing Handler", d.Row("css")(0))
            Assert.Equal("No Icon", d.Row("js")(0))
            Assert.Equal("Missing Icon", d.Row("json")(0))
        End Using
    End Sub

    ''' <summary>The program of a command is its first argument's file name, in proper case; no command is Disabled.</summary>
    <Fact>
    Public Sub OpenWithColumnShowsTheProgramOfTheCommand()
        Using run As New ProgramRun()
            Dim d As ProgramDriver = run.Driver
            For Each e As String In {"bat", "cgi", "css", "dtd"}
                d.SetValue("." & e, "", e & "file")
            Next
            ' The upper-case file name is shown in proper case, without its folder or its
            ' extension.
            d.SetValue("batfile\shell\open\command", "", "C:\Windows\NOTEPAD.EXE %1")
            ' An empty command, a verb key with no command, and a type with no shell key all show
            ' Disabled.
            d.SetValue("cgifile\shell\open\command", "", "")
            d.SetValue("cssfile\shell\open", "", "&Open")
            d.SetValue("dtdfile", "", "XML Document Type Definition File")
            d.Start()
            Assert.Equal("Notepad", d.Row("bat")(1))
            For Each e As String In {"cgi", "css", "dtd"}
                Assert.Equal("Disabled", d.Row(e)(1))
            Next
        End Using
    End Sub
End Class
