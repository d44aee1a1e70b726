' A Windows Forms dialog that points groups of file extensions at icons stored in this program's
' own executable by writing under HKEY_CLASSES_ROOT, and can replace or remove each file type's
' open and edit shell commands. LoadIconData builds the list from the registry when the form is
' shown. Checkbox and text edits only fill two pending dictionaries, and nothing is written until
' Apply, which sets checked rows and restores unchecked ones. Each write first saves the prior
' value into SFI_Backup, SFI_OpenBackup or SFI_EditBackup, with "NONE" marking that nothing
' existed, and the restore methods read those values back and delete them. Apply and the
' /uninstall path end with a shell association-change notice, and InitIconList must run on Load
' before anything looks up icon groups.
Option Infer Off

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Row state lives in lvIcons: Text is the extension, ImageKey is the first extension of its icon
''' group, and sub-items 1 to 3 hold the type name and the open and edit program names.
''' </summary>
Public Class frmSet

    ''' <summary>
    ''' True while code, not the user, is filling the open/edit controls; the CheckedChanged and
    ''' TextChanged handlers then skip recording pending commands.
    ''' </summary>
    Private IsSelecting As Boolean = False

    ''' <summary>
    ''' Event id telling the shell that file associations changed so it refreshes cached icons; with
    ''' SHCNF_IDLIST both item pointers are passed as zero.
    ''' </summary>
    Private Const SHCNE_ASSOCCHANGED As Integer = &H8000000
    Private Const SHCNF_IDLIST As Integer = 0

#Region "Icons & File Types"
    ''' <summary>
    ''' Extracts icons from a file by index into the given handle arrays and returns how many were
    ''' extracted; LoadIcon asks for one.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function ExtractIconEx(ByVal szFileName As String, ByVal nIconIndex As Integer,
                                          ByVal phiconLarge() As IntPtr, ByVal phiconSmall() As IntPtr, ByVal nIcons As UInteger) As UInteger
    End Function
    ''' <summary>
    ''' Splits a command line by the Windows quoting rules, returning a pointer to an array of
    ''' string pointers and the count in pNumArgs; CommandLineToArgs reads and frees it.
    ''' </summary>
    <DllImport("shell32.dll", SetLastError:=True)>
    Private Shared Function CommandLineToArgvW(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpCmdLine As String, ByRef pNumArgs As Integer) As IntPtr
    End Function
    ''' <summary>
    ''' Posts shell change notifications; called once after all registry edits in Apply and in the
    ''' uninstall path.
    ''' </summary>
    Private Declare Sub SHChangeNotify Lib "shell32.dll" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
    ''' <summary>
    ''' Called from the Load handler so IcoList is ready before Shown runs LoadIconData; IconNumber,
    ''' FileDescr, LoadIcon and IsIconSet all read it.
    ''' </summary>
    Private Sub InitIconList()
        ' Row i holds the extensions that share one icon. It must stay in the same order as
        ' DescrList and as the icon resources in this program's exe, which are read at index i + 1.
        ReDim IcoList(34)
        IcoList(0) = {"bat", "cmd"}
        IcoList(1) = {"cgi"}
        IcoList(2) = {"config", "cfg", "conf", "cnf", "cf"}
        IcoList(3) = {"css"}
        IcoList(4) = {"dtd"}
        IcoList(5) = {"err"}
        IcoList(6) = {"htaccess"}
        IcoList(7) = {"ht", "htm", "html", "xht", "xhtml"}
        IcoList(8) = {"idx"}
        IcoList(9) = {"inc"}
        IcoList(10) = {"inf"}
        IcoList(11) = {"ini"}
        IcoList(12) = {"js"}
        IcoList(13) = {"json"}
        IcoList(14) = {"log"}
        IcoList(15) = {"manifest"}
        IcoList(16) = {"mum"}
        IcoList(17) = {"nfo", "diz"}
        IcoList(18) = {"out"}
        IcoList(19) = {"patches"}
        IcoList(20) = {"php", "php3", "php4", "php5", "php6", "php7"}
        IcoList(21) = {"properties"}
        IcoList(22) = {"ps1", "ps1xml", "ps2", "ps2xml"}
        IcoList(23) = {"rdf"}
        IcoList(24) = {"reg"}
        IcoList(25) = {"rss"}
        IcoList(26) = {"ses"}
        IcoList(27) = {"sh"}
        IcoList(28) = {"srt"}
        IcoList(29) = {"svg"}
        IcoList(30) = {"txt"}
        IcoList(31) = {"vbs"}
        IcoList(32) = {"ws", "wsf"}
        IcoList(33) = {"xml"}
        IcoList(34) = {"xul"}
    End Sub
    ''' <summary>
    ''' Descriptions written as a new file type's default value, indexed by IconNumber - 1, so entry
    ''' i pairs with IcoList row i; both hold 35 entries.
    ''' </summary>
    Private ReadOnly DescrList() As String = {"Windows Shell Batch Processing Script", "Common Gateway Interface Script",
                                            "Configuration File", "Cascading Style Sheet Document",
                                            "XML Document Type Definition File", "Standard Error Stream File",
                                            "Apache Hypertext Access File", "Hypertext Markup Document",
                                            "VobSub Index File", "PHP Hypertext Preprocessor Include",
                                            "Setup Information", "Configuration Settings",
                                            "JavaScript File", "JavaScript Object Notation Data", "Log File",
                                            "Application Manifest", "Microsoft Update Manifest", "Information",
                                            "Standard Output Stream File", "Patch Data",
                                            "PHP Hypertext Preprocessor Script", "Properties",
                                            "Windows PowerShell Script", "Resource Descriptor Format File",
                                            "Windows Registration Entries", "Really Simple Syndication Document",
                                            "Microsoft Update Session Task Manifest", "Unix Bourne-Again Shell Script",
                                            "SubRip Text File", "Scalable Vector Graphics Image", "Text Document",
                                            "VBScript File", "Windows Script File",
                                            "eXtensible Markup Language Document", "XML User Interface Language Document"}
    ''' <summary>
    ''' Jagged array with one row per icon group, filled by InitIconList; the first extension of a
    ''' row is the group's tag and image key.
    ''' </summary>
    Private IcoList()() As String
    ''' <summary>
    ''' Returns the 1-based number of the row holding the extension, or -1 when no row lists it; the
    ''' search stops at the first match.
    ''' </summary>
    Private Function IconNumber(ByVal IcoID As String) As Integer
        Dim i As Integer
        For i = 0 To IcoList.Length - 1
            Dim s As String
            For Each s In IcoList(i)
                If s = IcoID Then
                    ' Adding 1 gives the icon's resource index; for example "htm" sits in row 7,
                    ' so 8 is returned and written as ",8" in DefaultIcon.
                    Return i + 1
                End If
            Next
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Maps an extension to its group's description; for example "php5" gives IconNumber 21 and
    ''' DescrList(20), the PHP script text. An unlisted extension makes the index -2, which throws;
    ''' callers pass a row's tag, which is always listed.
    ''' </summary>
    Private Function FileDescr(ByVal IcoID As String) As String
        Return DescrList(IconNumber(IcoID) - 1)
    End Function
#End Region

#Region "Registry Manipulation Subs"
    ''' <summary>
    ''' Saves the type's current DefaultIcon value into an SFI_Backup value beside it, once, before
    ''' SetIcon overwrites it; the value is read unexpanded and stored with its original kind so
    ''' RestoreIcon can write it back as it was.
    ''' </summary>
    Private Sub BackupIcon(ByVal Extension As String)
        ' An icon this program already set is not backed up, or the backup would hold this
        ' program's own icon path.
        If IsIconSet(Extension) Then Exit Sub

        ' Either a phrase naming the first missing level or a path of the form Type\DefaultIcon
        ' relative to HKEY_CLASSES_ROOT.
        Dim s As String = GetIconRegStr(Extension)
        ' Each phrase means there is no icon value to save; SetIcon records "NONE" itself after
        ' writing the icon.
        If String.IsNullOrEmpty(s) Then
        ElseIf s = "Missing File Type" Then

        ElseIf s = "No Handler" Then

        ElseIf s = "Missing Handler" Then

        ElseIf s = "No Icon" Then

        ElseIf s = "Missing Icon" Then

        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValueNames.Contains("SFI_Backup") Then
            ' A backup recorded earlier, such as on a type that several extensions share, is kept.
        Else
            ' We've got a proper icon to back up (whether set or not).
            My.Computer.Registry.ClassesRoot.OpenSubKey(s, True).SetValue("SFI_Backup", My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValue(Nothing, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValueKind(""))
        End If
    End Sub
    ''' <summary>
    ''' Undoes SetIcon for one extension and returns True once the backed-up icon is put back; False
    ''' means nothing was restored.
    ''' </summary>
    Private Function RestoreIcon(ByVal Extension As String) As Boolean
        ' Runs before the IsIconSet check, so a disabled icon handler is re-enabled even when
        ' DefaultIcon was not changed by this program.
        EnableIconHandler(Extension)
        If Not IsIconSet(Extension) Then
            ' The icon is not set. We do not need to restore.
            Return False
        End If
        ' Same classification IsIconSet used; only a real Type\DefaultIcon path reaches the
        ' restore branch.
        Dim s As String = GetIconRegStr(Extension)
        If String.IsNullOrEmpty(s) Then
            Return False
        ElseIf s = "Missing File Type" Then
            Return False
        ElseIf s = "No Handler" Then
            Return False
        ElseIf s = "Missing Handler" Then
            Return False
        ElseIf s = "No Icon" Then
            ' There's no icon to replace. It is unset or unsettable.
            Return False
        ElseIf s = "Missing Icon" Then
            ' The Icon path was not found. It is unset or unsettable.
            Return False
        Else
            If My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValueNames.Contains("SFI_Backup") = False Then
                ' The Icon Backup value could not be found. It cannot be reset.
                Return False
            End If
            ' Read unexpanded so a backup containing an environment variable is written back with
            ' the variable intact.
            Dim BackUp As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValue("SFI_Backup", Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames))
            ' An empty backup is treated as unusable and the current icon is left in place.
            If String.IsNullOrEmpty(BackUp) Then
                Return False
            ElseIf BackUp = "NONE" Then
                ' If the backup says it was nonexistant, then erase the icon subkey.
                My.Computer.Registry.ClassesRoot.OpenSubKey(s, True).DeleteValue("")
                ' Both values are gone now, so DefaultIcon may be empty; CleanupIcon below removes
                ' it and any other key left empty.
                My.Computer.Registry.ClassesRoot.OpenSubKey(s, True).DeleteValue("SFI_Backup")
                ' Cleanup empty keys on the icon path.
                CleanupIcon(Extension)
                ' Return whether the restoration was sucessful.
                Return (Not IsIconSet(Extension))
            Else
                ' Set the key to the backed up value.
                My.Computer.Registry.ClassesRoot.OpenSubKey(s, True).SetValue(Nothing, BackUp, My.Computer.Registry.ClassesRoot.OpenSubKey(s).GetValueKind("SFI_Backup"))
                ' Deleted only after the line above, which still reads the backup's kind to write
                ' the restored value with it.
                My.Computer.Registry.ClassesRoot.OpenSubKey(s, True).DeleteValue("SFI_Backup")
                ' Return whether the restoration was successful.
                Return (Not IsIconSet(Extension))
            End If
        End If
    End Function
    ''' <summary>
    ''' Classifies an extension's icon registration by walking .ext, then its type, then
    ''' DefaultIcon, and returns the first missing level as a phrase or else the icon key path;
    ''' IsIconSet, BackupIcon, RestoreIcon, SetIcon and LoadIconData branch on these exact phrases.
    ''' </summary>
    Private Function GetIconRegStr(ByVal Extension As String) As String
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then
            Return "Missing File Type"
        End If
        ' The .ext key's default value names the file type; for .txt it may be txtfile.
        Dim s As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        If String.IsNullOrEmpty(s) Then
            Return "No Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(s) Is Nothing Then
            Return "Missing Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(s).OpenSubKey("DefaultIcon") Is Nothing Then
            Return "No Icon"
        Else
            ' Only whether the value is present matters here; its text is checked later by
            ' IsIconSet.
            Dim t As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(s).OpenSubKey("DefaultIcon").GetValue(Nothing))
            If String.IsNullOrEmpty(t) Then
                ' Regardless of whether we don't have a file or a file but no DefaultIcon set,
                ' Windows is telling us no icon is set.
                Return "Missing Icon"
            Else
                ' Example: type txtfile with a DefaultIcon value gives txtfile\DefaultIcon, which
                ' callers open under HKEY_CLASSES_ROOT.
                Return s & "\DefaultIcon"
            End If
        End If
    End Function
    ''' <summary>
    ''' Deep-copies a key: every value with its kind, then each subkey recursively into a created
    ''' subkey of the target; SetIcon uses it to clone a shared file type.
    ''' </summary>
    Private Sub CopyRegData(ByVal From As RegistryKey, ByVal [To] As RegistryKey)
        Dim v As String
        For Each v In From.GetValueNames()
            [To].SetValue(v, From.GetValue(v), From.GetValueKind(v))
        Next
        Dim k As String
        For Each k In From.GetSubKeyNames
            ' Recursion goes depth first; CreateSubKey opens the target subkey if it already
            ' exists, so the copy merges into it.
            CopyRegData(From.OpenSubKey(k, True), [To].CreateSubKey(k))
        Next
    End Sub
    ''' <summary>
    ''' A null or empty command means no pending change for that verb and leaves the registry alone;
    ''' "Disabled" removes the verb, and any other text becomes the verb's command.
    ''' </summary>
    Private Sub SetOpenEdit(ByVal Extension As String, ByVal OpenCommand As String, ByVal EditCommand As String)
        If Not String.IsNullOrEmpty(OpenCommand) Then
            SetOpenRegVal(Extension, OpenCommand)
        End If

        If Not String.IsNullOrEmpty(EditCommand) Then
            SetEditRegVal(Extension, EditCommand)
        End If
    End Sub
    ''' <summary>
    ''' Writes or removes the type's shell\open\command default value, keeping the first value it
    ''' replaced in shell's SFI_OpenBackup for RestoreOpenEdit.
    ''' </summary>
    Private Sub SetOpenRegVal(ByVal Extension As String, ByVal OpenCommand As String)
        ' Without a .ext key there is no file type to attach a verb to; in Apply, SetIcon runs
        ' first and creates it.
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Exit Sub
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(v) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Exit Sub
        End If

        ' Makes sure the type key and its shell key exist before the verb keys below are opened
        ' through them.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v) Is Nothing Then My.Computer.Registry.ClassesRoot.CreateSubKey(v)
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell") Is Nothing Then My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).CreateSubKey("shell")
        ' The sentinel the dialog stores when the open box is unchecked.
        If OpenCommand = "Disabled" Then
            If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open") Is Nothing Then
                ' The open key exists.
                If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command") Is Nothing Then
                    ' The base command exists.
                    Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command").GetValue(Nothing))
                    ' Removal happens only when a non-empty command was found and backed up; an
                    ' open key without a command value is left as it is.
                    If Not String.IsNullOrEmpty(BaseCommand) Then
                        ' The base command could be read.
                        If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_OpenBackup") Then
                            ' There is no backup yet. Set it to the current base command.
                            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_OpenBackup", BaseCommand, RegistryValueKind.ExpandString)
                        End If
                        ' Deletes open and its command; the False argument keeps this quiet if the
                        ' key is already gone.
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteSubKeyTree("open", False)
                    End If
                End If
            End If
        Else
            ' A missing verb is created with a menu label; the ampersand marks the access key
            ' letter.
            If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open") Is Nothing Then
                ' The open key does not exist.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).CreateSubKey("open")
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("open", True).SetValue(Nothing, "&Open")
            End If
            If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command") Is Nothing Then
                ' The base command does not exist.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("open", True).CreateSubKey("command")
            End If
            ' Current command, compared with the new one below so an unchanged command writes
            ' neither a backup nor a value.
            Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command").GetValue(Nothing))
            If Not String.IsNullOrEmpty(BaseCommand) Then
                ' The base command could be read.
                If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command").GetValue(Nothing) = OpenCommand Then
                    ' We're already done.
                    Exit Sub
                End If
                ' Only the first backup is kept, so applying several times still restores the
                ' command that existed before this program.
                If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_OpenBackup") Then
                    ' There is no backup yet. Set it to the current base command.
                    My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_OpenBackup", BaseCommand, RegistryValueKind.ExpandString)
                End If
            Else
                ' The base command could not be read.
                ' There is nothing to backup.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_OpenBackup", "NONE", RegistryValueKind.ExpandString)
            End If
            ' Written as an expandable string so environment variables in the program path are
            ' expanded when the shell runs it.
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("open", True).OpenSubKey("command", True).SetValue(Nothing, OpenCommand, RegistryValueKind.ExpandString)
        End If
    End Sub
    ''' <summary>
    ''' Edit-verb twin of SetOpenRegVal: the same steps on shell\edit, with the label E&amp;dit and
    ''' the backup in shell's SFI_EditBackup.
    ''' </summary>
    Private Sub SetEditRegVal(ByVal Extension As String, ByVal EditCommand As String)
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Exit Sub
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(v) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Exit Sub
        End If

        If My.Computer.Registry.ClassesRoot.OpenSubKey(v) Is Nothing Then My.Computer.Registry.ClassesRoot.CreateSubKey(v)
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell") Is Nothing Then My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).CreateSubKey("shell")
        ' Same "Disabled" sentinel as the open verb; the edit key is backed up and removed only
        ' when it holds a non-empty command.
        If EditCommand = "Disabled" Then
            If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit") Is Nothing Then
                ' The edit key exists.
                If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command") Is Nothing Then
                    ' The base command exists.
                    Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command").GetValue(Nothing))
                    If Not String.IsNullOrEmpty(BaseCommand) Then
                        ' The base command could be read.
                        If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_EditBackup") Then
                            ' There is no backup yet. Set it to the current base command.
                            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_EditBackup", BaseCommand, RegistryValueKind.ExpandString)
                        End If
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteSubKeyTree("edit", False)
                    End If
                End If
            End If
        Else
            If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit") Is Nothing Then
                ' The edit key does not exist.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).CreateSubKey("edit")
                ' New edit verbs get the E&dit label so the context menu shows an access key.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("edit", True).SetValue(Nothing, "E&dit")
            End If
            If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command") Is Nothing Then
                ' The base command does not exist.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("edit", True).CreateSubKey("command")
            End If

            Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command").GetValue(Nothing))
            If Not String.IsNullOrEmpty(BaseCommand) Then
                ' The base command could be read.
                If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command").GetValue(Nothing) = EditCommand Then
                    ' We're already done.
                    Exit Sub
                End If
                ' As for open, an existing backup is never overwritten.
                If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_EditBackup") Then
                    ' There is no backup yet. Set it to the current base command.
                    My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_EditBackup", BaseCommand, RegistryValueKind.ExpandString)
                End If
            Else
                ' The base command could not be read.
                ' There is nothing to backup.
                My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).SetValue("SFI_EditBackup", "NONE", RegistryValueKind.ExpandString)
            End If
            ' Stored as an expandable string, like the open command.
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("edit", True).OpenSubKey("command", True).SetValue(Nothing, EditCommand, RegistryValueKind.ExpandString)
        End If
    End Sub
    ''' <summary>
    ''' True unless GetOpenRegVal returns one of its phrases, all of which begin with "Missing " or
    ''' "No ". A pending "Disabled" starts with neither, so it counts as present, and LoadIconData
    ''' shows it through GetEXENameFromCommand as Disabled.
    ''' </summary>
    Private Function HasOpenRegVal(ByVal Extension As String) As Boolean
        If GetOpenRegVal(Extension).StartsWith("Missing ") Or GetOpenRegVal(Extension).StartsWith("No ") Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' A pending value in MyOpenRegVals, keyed by the lowercased extension, wins; otherwise the
    ''' chain .ext, type, shell, open, command is walked and the first missing level is named.
    ''' </summary>
    Private Function GetOpenRegVal(ByVal Extension As String) As String
        If MyOpenRegVals.ContainsKey(Extension.ToLower) Then
            Return MyOpenRegVals.Item(Extension.ToLower)
        End If
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Return "Missing File Type"
        Dim DefaultFileType As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(DefaultFileType) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Return "No Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType) Is Nothing Then
            Return "Missing Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell") Is Nothing Then
            ' Each missing level has its own phrase, and all start with "No " or "Missing " so
            ' HasOpenRegVal can reject them by prefix.
            Return "No Shell"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("open") Is Nothing Then
            Return "No Shell\Open"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command") Is Nothing Then
            Return "No Shell\Open\command"
        Else
            ' The base command exists.
            Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command").GetValue(Nothing))
            ' A command key with an empty default value counts as missing, like a broken chain.
            If String.IsNullOrEmpty(BaseCommand) Then
                Return "Missing Command"
            Else
                ' The base command could be read.
                Return BaseCommand
            End If
        End If
    End Function
    ''' <summary>
    ''' Edit counterpart of HasOpenRegVal, with the same prefix test over GetEditRegVal's phrases.
    ''' </summary>
    Private Function HasEditRegVal(ByVal Extension As String) As Boolean
        If GetEditRegVal(Extension).StartsWith("Missing ") Or GetEditRegVal(Extension).StartsWith("No ") Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same lookup as GetOpenRegVal, but through MyEditRegVals and shell\edit\command.
    ''' </summary>
    Private Function GetEditRegVal(ByVal Extension As String) As String
        If MyEditRegVals.ContainsKey(Extension.ToLower) Then
            Return MyEditRegVals.Item(Extension.ToLower)
        End If
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Return "Missing File Type"
        Dim DefaultFileType As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(DefaultFileType) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Return "No Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType) Is Nothing Then
            Return "Missing Handler"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell") Is Nothing Then
            Return "No Shell"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("edit") Is Nothing Then
            Return "No Shell\Edit"
        ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command") Is Nothing Then
            Return "No Shell\Edit\command"
        Else
            ' The base command exists.
            Dim BaseCommand As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(DefaultFileType).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command").GetValue(Nothing))
            If String.IsNullOrEmpty(BaseCommand) Then
                Return "Missing Command"
            Else
                ' The base command could be read.
                Return BaseCommand
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True if either verb was restored. A verb is restored whenever its backup value is
    ''' present, and the backup is then removed.
    ''' </summary>
    Private Function RestoreOpenEdit(ByVal Extension As String) As Boolean
        ' Without a .ext key or a recorded type there are no verbs of this program's making to
        ' restore.
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Return False
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(v) Then
            Return False
        End If

        ' A missing type or shell key means Apply never wrote verbs here, since SetOpenRegVal
        ' creates both.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v) Is Nothing Then Return False
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell") Is Nothing Then Return False
        ' Either verb sets it; the open and edit blocks run independently of each other.
        Dim Restored As Boolean = False
        ' A verb that Apply disabled was deleted, so its keys are made again for the backup.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_OpenBackup") Then My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).CreateSubKey("open").CreateSubKey("command")
        If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open") Is Nothing Then
            ' The open key exists.
            If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command") Is Nothing Then
                ' The base command exists.
                If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_OpenBackup") Then
                    ' The saved command, or "NONE" when SetOpenRegVal found no command to keep.
                    Dim s As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValue("SFI_OpenBackup"))
                    ' "NONE" means the verb did not exist before, so the open key is removed
                    ' together with any keys just made for it.
                    If s = "NONE" Then
                        ' Delete the sub tree.
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteSubKeyTree("open")
                    Else
                        ' Reset the value to the backup.
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("open", True).OpenSubKey("command", True).SetValue(Nothing, s)
                    End If
                    ' Delete the backup.
                    My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteValue("SFI_OpenBackup")
                    Restored = True
                End If
            End If
        End If
        ' A verb that Apply disabled was deleted, so its keys are made again for the backup.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_EditBackup") Then My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).CreateSubKey("edit").CreateSubKey("command")
        If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit") Is Nothing Then
            ' The edit key exists.
            If Not My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").OpenSubKey("edit").OpenSubKey("command") Is Nothing Then
                ' The base command exists.
                If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValueNames.Contains("SFI_EditBackup") Then
                    ' Same handling as the open backup: "NONE" drops the edit key, and any other
                    ' text becomes the command again.
                    Dim s As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("shell").GetValue("SFI_EditBackup"))
                    If s = "NONE" Then
                        ' Delete the sub tree.
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteSubKeyTree("edit")
                    Else
                        ' Reset the value to the backup.
                        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).OpenSubKey("edit", True).OpenSubKey("command", True).SetValue(Nothing, s)
                    End If
                    ' Delete the backup.
                    My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("shell", True).DeleteValue("SFI_EditBackup")
                    Restored = True
                End If
            End If
        End If
        Return Restored
    End Function
    ''' <summary>
    ''' Moves a type's ShellEx\IconHandler default value into an SFI_Backup value on that key and
    ''' deletes the default, so the handler no longer supplies icons in place of the DefaultIcon
    ''' that SetIcon writes.
    ''' </summary>
    Private Sub DisableIconHandler(ByVal Extension As String)
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Exit Sub
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(v) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Exit Sub
        End If

        ' Any missing key along ShellEx\IconHandler means there is no handler to disable.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v) Is Nothing Then Exit Sub
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx") Is Nothing Then Exit Sub
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx").OpenSubKey("IconHandler") Is Nothing Then Exit Sub

        Dim s As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx").OpenSubKey("IconHandler").GetValue(Nothing))
        ' An empty default also covers a second call: the first call removed it, so an existing
        ' SFI_Backup here is never overwritten.
        If String.IsNullOrEmpty(s) Then Exit Sub

        ' The handler's value is saved before the delete below so EnableIconHandler can put it
        ' back; this SFI_Backup lives on IconHandler, separate from the one under DefaultIcon.
        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("ShellEx", True).OpenSubKey("IconHandler", True).SetValue("SFI_Backup", s, RegistryValueKind.String)
        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("ShellEx", True).OpenSubKey("IconHandler", True).DeleteValue("")
    End Sub
    ''' <summary>
    ''' Reverse of DisableIconHandler: writes SFI_Backup back as the IconHandler default and removes
    ''' the backup; RestoreIcon calls it first.
    ''' </summary>
    Private Sub EnableIconHandler(ByVal Extension As String)
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Exit Sub
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If String.IsNullOrEmpty(v) Then
            ' If the type isn't recorded then a program cannot by typed by association from this extension anyway.
            Exit Sub
        End If

        If My.Computer.Registry.ClassesRoot.OpenSubKey(v) Is Nothing Then Exit Sub
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx") Is Nothing Then Exit Sub
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx").OpenSubKey("IconHandler") Is Nothing Then Exit Sub

        Dim s As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("ShellEx").OpenSubKey("IconHandler").GetValue("SFI_Backup"))
        ' No backup means this program never disabled the handler, so nothing changes.
        If String.IsNullOrEmpty(s) Then Exit Sub

        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("ShellEx", True).OpenSubKey("IconHandler", True).SetValue(Nothing, s, RegistryValueKind.String)
        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("ShellEx", True).OpenSubKey("IconHandler", True).DeleteValue("SFI_Backup")
    End Sub
    ''' <summary>
    ''' Prunes keys left empty under the extension's type and under the .ext key itself after
    ''' RestoreIcon deleted the icon values.
    ''' </summary>
    Private Sub CleanupIcon(ByVal Extension As String)
        If My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension) Is Nothing Then Return
        Dim v As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey("." & Extension).GetValue(Nothing))
        ' Get File Type
        If Not String.IsNullOrEmpty(v) Then
            ' A file type was recorded, so there is a potential that there is an icon set.
            EraseChildren(v)
        End If
        ' Regardless of whether we have a type or only an extension, we might still have an icon set.
        EraseChildren("." & Extension)
    End Sub
    ''' <summary>
    ''' Deletes keys depth first: children are handled before their key, and a key goes only when it
    ''' has no subkeys and either no values or just an empty default value. Example: after a NONE
    ''' restore, TYPE\DefaultIcon has no values and is deleted, while TYPE keeps its non-empty
    ''' description and stays.
    ''' </summary>
    Private Sub EraseChildren(ByVal Path As String)
        ' A key already deleted, or never present, ends the recursion here.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(Path) Is Nothing Then Exit Sub
        Dim s As String
        If My.Computer.Registry.ClassesRoot.OpenSubKey(Path).SubKeyCount > 0 Then
            ' Take care of the sub keys first.
            For Each s In My.Computer.Registry.ClassesRoot.OpenSubKey(Path).GetSubKeyNames()
                ' Paths are relative to HKEY_CLASSES_ROOT, such as txtfile\shell\open; every empty
                ' subkey anywhere under the type is removed, not only DefaultIcon.
                EraseChildren(Path & "\" & s)
            Next
        End If
        ' Counted again because the loop above may have deleted every child.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(Path).SubKeyCount = 0 Then
            ' If after recursing through the sub keys there are no keys left, then this key is totally empty.
            If My.Computer.Registry.ClassesRoot.OpenSubKey(Path).ValueCount = 0 Then
                ' If it contains no values then delete it.
                My.Computer.Registry.ClassesRoot.DeleteSubKey(Path)
            ElseIf My.Computer.Registry.ClassesRoot.OpenSubKey(Path).ValueCount = 1 AndAlso _
                   String.IsNullOrEmpty(My.Computer.Registry.ClassesRoot.OpenSubKey(Path).GetValueNames()(0)) AndAlso String.IsNullOrEmpty(CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(Path).GetValue(""))) Then
                ' If it contains only the Default value and the value is empty, then delete it.
                My.Computer.Registry.ClassesRoot.DeleteSubKey(Path)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' An icon counts as set by this program only when all of these hold: the type path contains
    ''' the extension, an SFI_Backup value exists and is not empty, and the icon value's index is this
    ''' extension's group number.
    ''' </summary>
    Private Function IsIconSet(ByVal Extension As String) As Boolean
        ' Only a real icon key path can belong to this program; each phrase returns False.
        Dim IcoPath As String = GetIconRegStr(Extension)
        If String.IsNullOrEmpty(IcoPath) Then
            Return False
        ElseIf IcoPath = "Missing File Type" Then
            Return False
        ElseIf IcoPath = "No Handler" Then
            Return False
        ElseIf IcoPath = "Missing Handler" Then
            Return False
        ElseIf IcoPath = "No Icon" Then
            Return False
        ElseIf IcoPath = "Missing Icon" Then
            Return False
        Else
            ' If we've made it this far then the icon is potentially set. Let's check.
            If Not IcoPath.ToUpper.Contains(Extension.ToUpper) Then
                ' Example: .cfg pointing at txtfile gives txtfile\DefaultIcon, which lacks CFG, so
                ' an icon on a shared type is not counted as set for that extension.
                Return False
            ElseIf Not My.Computer.Registry.ClassesRoot.OpenSubKey(IcoPath).GetValueNames.Contains("SFI_Backup") Then
                ' If there is no backup then we haven't changed it, regardless of whether it is set by Windows.
                Return False
            Else
                ' A non-empty backup marks a value this program has touched; SetIcon makes sure
                ' one exists after it writes the icon.
                Dim OldIcoPath As String = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(IcoPath).GetValue("SFI_Backup"))
                If String.IsNullOrEmpty(OldIcoPath) Then
                    Return False
                ElseIf Not My.Computer.Registry.ClassesRoot.OpenSubKey(IcoPath).GetValue(Nothing).EndsWith("," & IconNumber(Extension)) Then
                    ' The icon path has no icon set.
                    Return False
                Else
                    ' Example: txt is in row 30, so an icon value ending in ,31 counts as set;
                    ' extensions of one row share the number, so ws and wsf both need ,33.
                    Return True
                End If
            End If
        End If
    End Function

#Region "Form Load/Shown Events"
    ''' <summary>
    ''' Builds the icon groups before the form is shown; the Shown handler depends on them.
    ''' </summary>
    Private Sub frmSet_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        InitIconList()
    End Sub

    Private Sub frmSet_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Fills the list first; the uninstall branch uses its rows as the set of extensions to
        ' restore.
        LoadIconData()
        ' Command() is the process command line after the program name; only the exact text
        ' /uninstall takes this path.
        If Command() = "/uninstall" Then
            ' Kept disabled because the program exits right after the restore.
            cmdApply.Enabled = False
            Dim i As Integer
            For i = 0 To (lvIcons.Items.Count - 1)
                Dim ext As String = lvIcons.Items(i).Text
                ' Every listed extension is restored whatever its checkbox says; both calls change
                ' nothing where no backup values exist.
                RestoreIcon(ext)
                RestoreOpenEdit(ext)
            Next
            ' One notification covers every restored extension.
            SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Same column sizing as the end of LoadIconData; keep the two in step.
    ''' </summary>
    Private Sub frmSet_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Fudge it.
        lvIcons.Columns(0).Width = -1
        lvIcons.Columns(2).Width = -1
        lvIcons.Columns(3).Width = -1
        ' Width -1 autosizes columns 0, 2 and 3 to their content, and column 1 takes what is left,
        ' less 2 pixels. Example: client width 500 with autosized widths 80, 120 and 100 gives 198
        ' for column 1; with client width 300 the remainder is -2, not above 60, so 85 is used.
        If (lvIcons.ClientRectangle.Width - (lvIcons.Columns(0).Width + lvIcons.Columns(2).Width + lvIcons.Columns(3).Width + 2)) > 60 Then
            lvIcons.Columns(1).Width = lvIcons.ClientRectangle.Width - (lvIcons.Columns(0).Width + lvIcons.Columns(2).Width + lvIcons.Columns(3).Width + 2)
        Else
            lvIcons.Columns(1).Width = 85
        End If
    End Sub
#End Region

#Region "Select All & Select One"
    ''' <summary>
    ''' chkAll.Enabled doubles as a guard: while it is False, this handler and lvIcons_ItemChecked
    ''' ignore changes made by code.
    ''' </summary>
    Private Sub chkAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkAll.CheckedChanged
        If Not chkAll.Enabled Then
            Exit Sub
        End If
        If lvIcons.Items.Count = 0 Then
            Exit Sub
        End If
        ' Disabled so the ItemChecked event that the loop raises for each row returns early
        ' instead of clearing chkAll.
        chkAll.Enabled = False
        Dim lvi As ListViewItem
        For Each lvi In lvIcons.Items
            lvi.Checked = chkAll.Checked
        Next
        chkAll.Enabled = True
    End Sub
    ''' <summary>
    ''' While Shift or Control is held on the list, a check change is cancelled by keeping the
    ''' current value, so multi-selecting does not toggle boxes.
    ''' </summary>
    Private Sub lvIcons_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lvIcons.ItemCheck
        If shiftOrControlPressed Then
            IsSelecting = True
            e.NewValue = e.CurrentValue
            IsSelecting = False
        End If
    End Sub
    ''' <summary>
    ''' Any check change the user makes on a row clears Select all; chkAll is disabled around the
    ''' change so its own handler does not uncheck every row.
    ''' </summary>
    Private Sub lvIcons_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvIcons.ItemChecked
        If Not chkAll.Enabled Then
            Exit Sub
        End If
        chkAll.Enabled = False
        chkAll.Checked = False
        chkAll.Enabled = True
    End Sub

    ''' <summary>
    ''' Set by KeyDown when Shift or Control is down and cleared by any KeyUp on the list; read by
    ''' lvIcons_ItemCheck.
    ''' </summary>
    Private shiftOrControlPressed As Boolean = False
    ''' <summary>
    ''' Pending open commands keyed by lowercase extension: text is the new command and "Disabled"
    ''' removes the verb. GetOpenRegVal reads these before the registry, and Apply passes them to
    ''' SetOpenEdit.
    ''' </summary>
    Private MyOpenRegVals As New Dictionary(Of String, String)
    ''' <summary>
    ''' Edit-verb counterpart of MyOpenRegVals, read by GetEditRegVal and Apply.
    ''' </summary>
    Private MyEditRegVals As New Dictionary(Of String, String)
    Private Sub lvIcons_KeyDown(sender As Object, e As KeyEventArgs) Handles lvIcons.KeyDown
        If e.Shift Or e.Control Then
            shiftOrControlPressed = True
        End If
    End Sub
    Private Sub lvIcons_KeyUp(sender As Object, e As KeyEventArgs) Handles lvIcons.KeyUp
        shiftOrControlPressed = False
    End Sub

    ''' <summary>
    ''' Fills the open/edit controls from the selection with IsSelecting set, so the CheckedChanged
    ''' and TextChanged events this raises do not record pending commands.
    ''' </summary>
    Private Sub lvIcons_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvIcons.SelectedIndexChanged
        ' With nothing selected, both verbs are cleared and locked.
        If lvIcons.SelectedItems.Count = 0 Then
            chkOpenWith.Checked = False
            chkOpenWith.Enabled = False
            txtOpenWith.Text = Nothing
            chkEditWith.Checked = False
            chkEditWith.Enabled = False
            txtEditWith.Text = Nothing
        ElseIf lvIcons.SelectedItems.Count = 1 Then
            IsSelecting = True
            chkOpenWith.Enabled = True
            ' The list's own column text decides the box; "Disabled" comes from LoadIconData or
            ' from a pending disable.
            If lvIcons.SelectedItems.Item(0).SubItems(2).Text = "Disabled" Then
                chkOpenWith.Checked = False
                txtOpenWith.Text = Nothing
            Else
                chkOpenWith.Checked = True
                ' The full command is shown, pending value first, while the list column holds only
                ' the program name.
                txtOpenWith.Text = GetOpenRegVal(lvIcons.SelectedItems.Item(0).Text)
            End If
            txtOpenWith.Enabled = chkOpenWith.Checked
            cmdOpenWith.Enabled = chkOpenWith.Checked
            chkEditWith.Enabled = True
            If lvIcons.SelectedItems.Item(0).SubItems(3).Text = "Disabled" Then
                chkEditWith.Checked = False
                txtEditWith.Text = Nothing
            Else
                chkEditWith.Checked = True
                txtEditWith.Text = GetEditRegVal(lvIcons.SelectedItems.Item(0).Text)
            End If
            txtEditWith.Enabled = chkEditWith.Checked
            cmdEditWith.Enabled = chkEditWith.Checked
            IsSelecting = False
        Else
            IsSelecting = True
            chkOpenWith.Enabled = True
            Dim OpenString As String = Nothing
            Dim isOpenSame As Boolean = True
            For Each item As ListViewItem In lvIcons.SelectedItems
                ' The first non-empty command becomes the reference and any differing one clears
                ' isOpenSame; an empty value counts as not yet seen, so the next item's value
                ' becomes the reference.
                If String.IsNullOrEmpty(OpenString) Then
                    OpenString = GetOpenRegVal(item.Text)
                ElseIf OpenString <> GetOpenRegVal(item.Text) Then
                    isOpenSame = False
                End If
            Next
            ' Example: htm and html holding the same command show it checked; if one differs, the
            ' box is unchecked and the text blank, so nothing is claimed for the group.
            If isOpenSame Then
                ' With matching commands, the first selected item's column decides between checked
                ' and disabled.
                If lvIcons.SelectedItems.Item(0).SubItems(2).Text = "Disabled" Then
                    chkOpenWith.Checked = False
                    txtOpenWith.Text = Nothing
                Else
                    chkOpenWith.Checked = True
                    txtOpenWith.Text = GetOpenRegVal(lvIcons.SelectedItems.Item(0).Text)
                End If
            Else
                chkOpenWith.Checked = False
                txtOpenWith.Text = Nothing
            End If
            txtOpenWith.Enabled = chkOpenWith.Checked
            cmdOpenWith.Enabled = chkOpenWith.Checked
            chkEditWith.Enabled = True
            Dim EditString As String = Nothing
            Dim isEditSame As Boolean = True
            ' Same comparison as for open, over the edit commands.
            For Each item As ListViewItem In lvIcons.SelectedItems
                If String.IsNullOrEmpty(EditString) Then
                    EditString = GetEditRegVal(item.Text)
                ElseIf EditString <> GetEditRegVal(item.Text) Then
                    isEditSame = False
                End If
            Next
            If isEditSame Then
                If lvIcons.SelectedItems.Item(0).SubItems(3).Text = "Disabled" Then
                    chkEditWith.Checked = False
                    txtEditWith.Text = Nothing
                Else
                    chkEditWith.Checked = True
                    txtEditWith.Text = GetEditRegVal(lvIcons.SelectedItems.Item(0).Text)
                End If
            Else
                chkEditWith.Checked = False
                txtEditWith.Text = Nothing
            End If
            txtEditWith.Enabled = chkEditWith.Checked
            cmdEditWith.Enabled = chkEditWith.Checked
            IsSelecting = False
        End If
    End Sub

    ''' <summary>
    ''' Records the box for every selected extension: checked stores the box's text as the command
    ''' and unchecked stores "Disabled"; the list column then shows the program name taken from that
    ''' pending value.
    ''' </summary>
    Private Sub chkOpenWith_CheckedChanged(sender As Object, e As EventArgs) Handles chkOpenWith.CheckedChanged
        ' Reached when code unchecks the box with nothing selected; both verbs are reset together.
        If lvIcons.SelectedItems.Count = 0 Then
            chkOpenWith.Checked = False
            chkOpenWith.Enabled = False
            txtOpenWith.Text = Nothing
            chkEditWith.Checked = False
            chkEditWith.Enabled = False
            txtEditWith.Text = Nothing
        Else
            ' The text box and browse button follow the box even while IsSelecting is set; only
            ' the recording below is skipped.
            txtOpenWith.Enabled = chkOpenWith.Checked
            cmdOpenWith.Enabled = chkOpenWith.Checked
            If IsSelecting Then Exit Sub
            Dim lv As ListViewItem
            For Each lv In lvIcons.SelectedItems
                Dim fileType As String = lv.Text.ToLower
                If chkOpenWith.Checked Then
                    If MyOpenRegVals.ContainsKey(fileType) Then
                        MyOpenRegVals.Item(fileType) = txtOpenWith.Text
                    Else
                        MyOpenRegVals.Add(fileType, txtOpenWith.Text)
                    End If
                Else
                    If MyOpenRegVals.ContainsKey(fileType) Then
                        MyOpenRegVals.Item(fileType) = "Disabled"
                    Else
                        MyOpenRegVals.Add(fileType, "Disabled")
                    End If
                End If
                ' Example: a pending "C:\Tools\ed.exe" "%1" shows as Ed, and a pending "Disabled"
                ' shows as Disabled.
                lv.SubItems(2).Text = GetEXENameFromCommand(GetOpenRegVal(fileType))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each keystroke writes the text to all selected extensions, replacing any pending "Disabled"
    ''' with the typed command.
    ''' </summary>
    Private Sub txtOpenWith_TextChanged(sender As Object, e As EventArgs) Handles txtOpenWith.TextChanged
        ' Text filled in by the selection handler is not recorded.
        If IsSelecting Then Exit Sub
        If lvIcons.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim lv As ListViewItem
        For Each lv In lvIcons.SelectedItems
            Dim fileType As String = lv.Text.ToLower
            If MyOpenRegVals.ContainsKey(fileType) Then
                MyOpenRegVals.Item(fileType) = txtOpenWith.Text
            Else
                MyOpenRegVals.Add(fileType, txtOpenWith.Text)
            End If
            lv.SubItems(2).Text = GetEXENameFromCommand(GetOpenRegVal(fileType))
        Next
    End Sub

    ''' <summary>
    ''' Edit-verb twin of chkOpenWith_CheckedChanged, writing MyEditRegVals and list column 3.
    ''' </summary>
    Private Sub chkEditWith_CheckedChanged(sender As Object, e As EventArgs) Handles chkEditWith.CheckedChanged
        If lvIcons.SelectedItems.Count = 0 Then
            chkOpenWith.Checked = False
            chkOpenWith.Enabled = False
            txtOpenWith.Text = Nothing
            chkEditWith.Checked = False
            chkEditWith.Enabled = False
            txtEditWith.Text = Nothing
        Else
            txtEditWith.Enabled = chkEditWith.Checked
            cmdEditWith.Enabled = chkEditWith.Checked
            If IsSelecting Then Exit Sub
            Dim lv As ListViewItem
            For Each lv In lvIcons.SelectedItems
                Dim fileType As String = lv.Text.ToLower
                If chkEditWith.Checked Then
                    If MyEditRegVals.ContainsKey(fileType) Then
                        MyEditRegVals.Item(fileType) = txtEditWith.Text
                    Else
                        MyEditRegVals.Add(fileType, txtEditWith.Text)
                    End If
                Else
                    If MyEditRegVals.ContainsKey(fileType) Then
                        MyEditRegVals.Item(fileType) = "Disabled"
                    Else
                        MyEditRegVals.Add(fileType, "Disabled")
                    End If
                End If
                lv.SubItems(3).Text = GetEXENameFromCommand(GetEditRegVal(fileType))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Edit-verb twin of txtOpenWith_TextChanged, writing MyEditRegVals and list column 3.
    ''' </summary>
    Private Sub txtEditWith_TextChanged(sender As Object, e As EventArgs) Handles txtEditWith.TextChanged
        If IsSelecting Then Exit Sub
        If lvIcons.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim lv As ListViewItem
        For Each lv In lvIcons.SelectedItems
            Dim fileType As String = lv.Text.ToLower
            If MyEditRegVals.ContainsKey(fileType) Then
                MyEditRegVals.Item(fileType) = txtEditWith.Text
            Else
                MyEditRegVals.Add(fileType, txtEditWith.Text)
            End If
            lv.SubItems(3).Text = GetEXENameFromCommand(GetEditRegVal(fileType))
        Next
    End Sub

    ''' <summary>
    ''' Builds a command of the form "path" "%1": the quotes keep a path with spaces as one
    ''' argument, and %1 is where the shell puts the file's path. Setting the text raises
    ''' TextChanged, which records it.
    ''' </summary>
    Private Sub cmdOpenWith_Click(sender As Object, e As EventArgs) Handles cmdOpenWith.Click
        Using ofd As New OpenFileDialog
            ofd.Filter = "Applications|*.exe|All Files|*.*"
            ofd.CheckFileExists = True
            ofd.Title = "Open With..."
            If ofd.ShowDialog(Me) = DialogResult.OK Then
                txtOpenWith.Text = """" & ofd.FileName & """ ""%1"""
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Same as cmdOpenWith_Click, for the edit command.
    ''' </summary>
    Private Sub cmdEditWith_Click(sender As Object, e As EventArgs) Handles cmdEditWith.Click
        Using ofd As New OpenFileDialog
            ofd.Filter = "Applications|*.exe|All Files|*.*"
            ofd.CheckFileExists = True
            ofd.Title = "Edit With..."
            If ofd.ShowDialog(Me) = DialogResult.OK Then
                txtEditWith.Text = """" & ofd.FileName & """ ""%1"""
            End If
        End Using
    End Sub
#End Region

#Region "Apply & Reset Buttons"
    ''' <summary>
    ''' Writes the dialog to the registry: checked rows get the icon and any pending open/edit
    ''' commands, while unchecked rows get their icon, icon handler and verbs restored from backup.
    ''' Pending commands of unchecked rows are not written.
    ''' </summary>
    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        ' Disabled for the loop so a second click cannot start another pass.
        cmdApply.Enabled = False
        Dim i As Integer
        For i = 0 To (lvIcons.Items.Count - 1)
            Dim ext As String = lvIcons.Items.Item(i).Text
            If lvIcons.Items.Item(i).Checked Then
                ' ImageKey is the group's first extension, so FileDescr and IconNumber give the
                ' description and icon index that the whole group shares.
                SetIcon(lvIcons.Items.Item(i).ImageKey, ext)
                Dim openCmd As String = Nothing
                If MyOpenRegVals.ContainsKey(ext.ToLower) Then openCmd = MyOpenRegVals.Item(ext.ToLower)
                Dim editCmd As String = Nothing
                If MyEditRegVals.ContainsKey(ext.ToLower) Then editCmd = MyEditRegVals.Item(ext.ToLower)
                ' SetOpenEdit is skipped only when neither verb has a pending value.
                If Not (String.IsNullOrEmpty(openCmd) And String.IsNullOrEmpty(editCmd)) Then
                    SetOpenEdit(ext, openCmd, editCmd)
                End If
            Else
                RestoreIcon(ext)
                RestoreOpenEdit(ext)
            End If
        Next
        cmdApply.Enabled = True
        ' Reloads the list from the registry so check marks and columns show the applied state.
        cmdReset.PerformClick()
        ' Sent once, after every row is written, so the shell refreshes the changed icons.
        SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the registry; MyOpenRegVals and MyEditRegVals are not cleared, and
    ''' GetOpenRegVal and GetEditRegVal read them first, so the columns still show pending commands.
    ''' </summary>
    Private Sub cmdReset_Click(sender As Object, e As EventArgs) Handles cmdReset.Click
        ' Both buttons are disabled during the reload so neither can run against a half-built
        ' list.
        cmdApply.Enabled = False
        cmdReset.Enabled = False
        LoadIconData()
        cmdReset.Enabled = True
        cmdApply.Enabled = True
    End Sub
#End Region

#Region "Load Icon Info"
    ''' <summary>
    ''' Clears and rebuilds lvIcons and imlIcons: one image per icon group keyed by the group's
    ''' first extension, and one row per extension, checked when IsIconSet is true, with columns for
    ''' the type name and the open and edit program names.
    ''' </summary>
    Private Sub LoadIconData()
        lvIcons.Items.Clear()
        imlIcons.Images.Clear()

        ' Disabled first so setting chkAll does not check every row and row changes do not clear
        ' chkAll.
        chkAll.Enabled = False
        chkAll.Checked = False
        ' Stays True only if every listed extension has this program's icon, in which case chkAll
        ' starts checked.
        Dim allIconsSet As Boolean = True

        Dim i As Integer
        For i = 0 To (IcoList.Length - 1)
            Dim ar() As String = IcoList(i)
            Dim tag As String = ar(0)
            ' One image per group, shared by every row of that group through ImageKey.
            imlIcons.Images.Add(tag, LoadIcon(tag))
            Dim s As String
            For Each s In ar
                Dim IsIconSet As Boolean = Me.IsIconSet(s)
                If allIconsSet And (Not IsIconSet) Then
                    allIconsSet = False
                End If
                ' Example: txtfile\DefaultIcon becomes txtfile for the type column; a phrase such
                ' as No Icon is shown as it is.
                Dim JustText As String = GetIconRegStr(s)
                If JustText.EndsWith("\DefaultIcon") Then
                    JustText = JustText.Substring(0, JustText.Length - ("\DefaultIcon".Length))
                End If
                Dim newLI As New ListViewItem
                newLI.Checked = IsIconSet
                newLI.Text = s
                newLI.ImageKey = tag
                newLI.SubItems.Add(JustText)
                ' Missing verbs show as Disabled, the same text the selection handler reads to
                ' uncheck the box.
                If HasOpenRegVal(s) Then
                    newLI.SubItems.Add(GetEXENameFromCommand(GetOpenRegVal(s)))
                Else
                    newLI.SubItems.Add("Disabled")
                End If
                If HasEditRegVal(s) Then
                    newLI.SubItems.Add(GetEXENameFromCommand(GetEditRegVal(s)))
                Else
                    newLI.SubItems.Add("Disabled")
                End If
                lvIcons.Items.Add(newLI)
            Next
        Next
        chkAll.Checked = allIconsSet
        chkAll.Enabled = True

        ' Fudge it.
        lvIcons.Columns(0).Width = -1
        lvIcons.Columns(2).Width = -1
        lvIcons.Columns(3).Width = -1
        ' Same sizing as frmSet_SizeChanged, which has a worked example.
        If (lvIcons.ClientRectangle.Width - (lvIcons.Columns(0).Width + lvIcons.Columns(2).Width + lvIcons.Columns(3).Width + 2)) > 60 Then
            lvIcons.Columns(1).Width = lvIcons.ClientRectangle.Width - (lvIcons.Columns(0).Width + lvIcons.Columns(2).Width + lvIcons.Columns(3).Width + 2)
        Else
            lvIcons.Columns(1).Width = 85
        End If
    End Sub
    ''' <summary>
    ''' Reduces a command line to a display name: the first argument with outer quotes stripped,
    ''' then the file name without extension, in proper case. Example: "C:\Tools\my editor.exe" "%1"
    ''' gives My Editor, and empty or blank input gives Disabled.
    ''' </summary>
    Private Function GetEXENameFromCommand(ByVal CommandLine As String) As String
        If String.IsNullOrWhiteSpace(CommandLine) Then
            Return "Disabled"
        End If
        Dim args() As String = CommandLineToArgs(CommandLine)
        Dim f As String = args(0)
        ' CommandLineToArgvW normally removes quotes already; these loops also strip quote
        ' characters left at either end.
        While f.StartsWith("""")
            f = f.Substring(1)
        End While
        While f.EndsWith("""")
            f = f.Substring(0, f.Length - 1)
        End While
        ' If either call throws, the exception is swallowed and the text reached so far is
        ' returned.
        Try
            f = Path.GetFileNameWithoutExtension(f)
            f = StrConv(f, VbStrConv.ProperCase)
        Catch ex As Exception
        End Try
        Return f
    End Function
    ''' <summary>
    ''' Wraps CommandLineToArgvW: reads argc string pointers from the returned block, copies each
    ''' into a managed string, then frees the block. A failed call returns an empty array.
    ''' </summary>
    Public Shared Function CommandLineToArgs(ByVal commandLine As String) As String()
        Dim argc As Integer
        Dim argv As IntPtr = CommandLineToArgvW(commandLine, argc)
        If argv = IntPtr.Zero Then
            Return New String() {}
        End If
        Try
            Dim args(argc - 1) As String
            Dim i As Integer
            For i = 0 To args.Length - 1
                ' The block is an array of pointers, so entry i sits at byte offset i times the
                ' pointer size.
                Dim p As IntPtr = Marshal.ReadIntPtr(argv, i * IntPtr.Size)
                args(i) = Marshal.PtrToStringUni(p)
            Next
            Return args
        Finally
            ' FreeHGlobal releases memory with LocalFree, which is how CommandLineToArgvW's block
            ' is freed; Finally runs even if copying throws.
            Marshal.FreeHGlobal(argv)
        End Try
    End Function
    ''' <summary>
    ''' Loads the small icon for an extension's group from this program's executable at resource
    ''' index IconNumber, the same index SetIcon writes after the comma in DefaultIcon; returns
    ''' Nothing when extraction yields no icon.
    ''' </summary>
    Private Function LoadIcon(ByVal IconName As String) As Icon
        Dim iconnum As Integer = IconNumber(IconName)
        Dim iconarrL(0) As IntPtr
        Dim iconarrS(0) As IntPtr
        ' The path is built the same way as in SetIcon, from the program's folder and assembly
        ' name.
        Dim num As Integer = ExtractIconEx(Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName) + ".exe", iconnum, iconarrL, iconarrS, 1)
        If num = 0 Then
            Return Nothing
        End If
        If iconarrS(0) = IntPtr.Zero Then
            Return Nothing
        End If
        Return CType(Icon.FromHandle(iconarrS(0)).Clone, Icon)
    End Function
#End Region

#Region "Set Icon"
    ''' <summary>
    ''' Points an extension at this program's icon: backs up the current DefaultIcon, creates or
    ''' reuses the file type, gives the extension its own type when its type is shared, writes the
    ''' exe path plus the group index to DefaultIcon, and disables any icon handler.
    ''' </summary>
    Private Sub SetIcon(ByVal IconName As String, ByVal Extension As String)
        ' Check if the icon is already set.
        If IsIconSet(Extension) Then Exit Sub

        ' Runs before any write so the original DefaultIcon value is saved while it is still
        ' there.
        BackupIcon(Extension)

        ' The state before this method's writes; it decides which keys are created below.
        Dim IcoPath As String = GetIconRegStr(Extension)
        Dim RegKey As String = "." & Extension.ToLower
        If String.IsNullOrEmpty(IcoPath) OrElse IcoPath = "Missing File Type" Then
            ' The .[ext] key does not exist yet.
            My.Computer.Registry.ClassesRoot.CreateSubKey(RegKey)
        End If
        ' Default name for a type this method creates; for example txt gives TXTfile.
        Dim v As String = Extension.ToUpper & "file"
        Dim b As String = Nothing
        ' With no type recorded, the .ext key is pointed at the new type; IcoPath keeps its phrase
        ' so the steps below create that type.
        If String.IsNullOrEmpty(IcoPath) OrElse IcoPath = "Missing File Type" OrElse IcoPath = "No Handler" Then
            ' File Type is missing or not present. Create a file type.
            My.Computer.Registry.ClassesRoot.OpenSubKey(RegKey, True).SetValue(Nothing, v, RegistryValueKind.String)
        Else
            ' We have a proper .[ext] value
            v = CStr(My.Computer.Registry.ClassesRoot.OpenSubKey(RegKey).GetValue(Nothing))
            ' Case-insensitive test; for example .cfg pointing at txtfile has no CFG in the name,
            ' so .cfg is moved to CFGfile. IsIconSet applies the same test.
            If Not v.ToUpper.Contains(Extension.ToUpper) Then
                ' Some extensions (such as .ws and .wsf) may be associated with a shared file type
                ' whose icon is set for that type, not for these extensions directly.
                ' We don't want to change that shared type, so the extension gets its own type,
                ' copied from the shared one.
                b = v
                v = Extension.ToUpper & "file"
                My.Computer.Registry.ClassesRoot.OpenSubKey(RegKey, True).SetValue(Nothing,
                                                                                   v, RegistryValueKind.String)
                ' Cleared so the steps below treat the new type as brand new and write its
                ' description and DefaultIcon key.
                IcoPath = Nothing
            End If
        End If

        ' A shared type whose key is missing has nothing to copy.
        If Not String.IsNullOrEmpty(b) AndAlso Not My.Computer.Registry.ClassesRoot.OpenSubKey(b) Is Nothing Then
            Dim oldKey As RegistryKey = My.Computer.Registry.ClassesRoot.OpenSubKey(b)
            Dim newKey As RegistryKey = My.Computer.Registry.ClassesRoot.CreateSubKey(v)
            ' Copies verbs and values, including DefaultIcon and the SFI_Backup that BackupIcon
            ' just wrote on the shared type's icon, so a later restore gives the new type the
            ' shared type's original icon.
            CopyRegData(oldKey, newKey)
        End If

        ' Creates the type key and writes the group's description as its default value;
        ' CreateSubKey leaves an existing key as it is.
        If String.IsNullOrEmpty(IcoPath) OrElse IcoPath = "Missing File Type" OrElse IcoPath = "No Handler" OrElse IcoPath = "Missing Handler" Then
            ' New FileType
            My.Computer.Registry.ClassesRoot.CreateSubKey(v)
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).SetValue(Nothing, FileDescr(IconName), RegistryValueKind.String)
        ElseIf Not String.IsNullOrEmpty(b) Then
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).SetValue(Nothing, FileDescr(IconName), RegistryValueKind.String)
        Else
            ' We have a proper description value.
        End If

        ' Only these states lack a DefaultIcon key; with Missing Icon the key exists but its value
        ' is empty.
        If String.IsNullOrEmpty(IcoPath) OrElse IcoPath = "Missing File Type" OrElse IcoPath = "No Handler" OrElse IcoPath = "Missing Handler" OrElse IcoPath = "No Icon" Then
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).CreateSubKey("DefaultIcon")
        End If

        ' Example: IconName txt gives 31, so the value becomes the program's exe path followed by
        ' ,31, the suffix IsIconSet checks for.
        Dim LVPosition As Integer = IconNumber(IconName)
        My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("DefaultIcon", True).SetValue(Nothing,
         Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName) + ".exe," + CStr(LVPosition), RegistryValueKind.String)

        ' "NONE" records that no icon existed, so RestoreIcon deletes the value and prunes empty
        ' keys instead of writing a value back.
        If My.Computer.Registry.ClassesRoot.OpenSubKey(v).OpenSubKey("DefaultIcon").GetValueNames.Contains("SFI_Backup") = False Then
            My.Computer.Registry.ClassesRoot.OpenSubKey(v, True).OpenSubKey("DefaultIcon", True).SetValue("SFI_Backup", "NONE", RegistryValueKind.String)
        End If

        ' Done last so no handler overrides the DefaultIcon just written; RestoreIcon re-enables
        ' it.
        DisableIconHandler(Extension)
    End Sub
#End Region
End Class
