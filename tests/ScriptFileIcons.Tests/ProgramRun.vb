''' <summary>
''' One run of ScriptFileIcons.exe from its own start, as the entry assembly of a child AppDomain
''' whose registry (MONO_REGISTRY_PATH) is a folder of its own. Driver works inside that domain.
''' </summary>
Public NotInheritable Class ProgramRun
    Implements IDisposable

    Public Shared ReadOnly Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScriptFileIcons.exe")
    Public ReadOnly RegistryPath As String
    Public ReadOnly Driver As ProgramDriver
    Private ReadOnly Domain As AppDomain

    ''' <summary>A fresh registry, or the one a run before left in RegistryPath.</summary>
    Public Sub New(Optional ByVal registryPath As String = Nothing)
        Me.RegistryPath = If(registryPath, Path.Combine(Path.GetTempPath(), "sfi-" & Guid.NewGuid().ToString("N")))
        Directory.CreateDirectory(Me.RegistryPath)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Me.RegistryPath)
        Domain = AppDomain.CreateDomain(Me.RegistryPath, Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        Driver = CType(Domain.CreateInstanceAndUnwrap(GetType(ProgramDriver).Assembly.FullName, GetType(ProgramDriver).FullName), ProgramDriver)
    End Sub

    ''' <summary>Runs the exe as a process of its own with these arguments on this registry.</summary>
    Public Function RunProcess(ByVal arguments As String) As Integer
        Dim info As New ProcessStartInfo("mono", """" & Exe & """ " & arguments) With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = RegistryPath
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            If Not p.WaitForExit(60000) Then p.Kill()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>Closes the window, if it is open, and unloads the domain, which writes its registry out.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Driver.Close()
        AppDomain.Unload(Domain)
    End Sub
End Class

''' <summary>
''' Lives in the program's AppDomain: seeds and reads its registry, starts the program and works
''' frmSet's controls through Control.Invoke, as a user would.
''' </summary>
Public Class ProgramDriver
    Inherits MarshalByRefObject

    Private Program As Thread
    Private Window As Form
    Private Failure As Exception

    Public Sub SetValue(ByVal key As String, ByVal name As String, ByVal value As String)
        Registry.ClassesRoot.CreateSubKey(key).SetValue(name, value)
    End Sub

    ''' <summary>The value, Nothing where it or its key is missing.</summary>
    Public Function GetValue(ByVal key As String, Optional ByVal name As String = "") As String
        Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(key)
        If k Is Nothing Then Return Nothing
        Return CStr(k.GetValue(name))
    End Function

    ''' <summary>Starts the program on an STA thread and waits until frmSet lists its rows.</summary>
    Public Sub Start()
        Program = New Thread(Sub()
                                 AddHandler Application.ThreadException, Sub(s, e) Failure = e.Exception
                                 Try
                                     AppDomain.CurrentDomain.ExecuteAssembly(ProgramRun.Exe)
                                 Catch ex As Exception
                                     Failure = ex
                                 End Try
                             End Sub)
        Program.SetApartmentState(ApartmentState.STA)
        Program.Start()
        Dim until As Date = Date.Now.AddSeconds(60)
        Do
            Thread.Sleep(100)
            Window = Application.OpenForms("frmSet")
            If Failure IsNot Nothing Then Throw New Exception("The program failed", Failure)
            If Date.Now > until Then Throw New TimeoutException("frmSet did not open")
        Loop Until Window IsNot Nothing
        Do Until CInt(Act(Function() List.Items.Count)) > 0
            Thread.Sleep(100)
        Loop
    End Sub

    Public Sub Close()
        If Window Is Nothing OrElse Not Program.IsAlive Then Exit Sub
        Window.BeginInvoke(Sub() Window.Close())
        Program.Join(30000)
    End Sub

    Private Function Find(ByVal name As String) As Control
        Return Window.Controls.Find(name, True)(0)
    End Function

    Private ReadOnly Property List As ListView
        Get
            Return CType(Find("lvIcons"), ListView)
        End Get
    End Property

    Private Function Item(ByVal extension As String) As ListViewItem
        For Each i As ListViewItem In List.Items
            If i.Text = extension Then Return i
        Next
        Throw New ArgumentException("No row " & extension)
    End Function

    ''' <summary>
    ''' Runs an action on the window's thread and raises what failed there, or a timeout where
    ''' the window's thread does not get to it.
    ''' </summary>
    Private Function Act(ByVal action As Func(Of Object)) As Object
        Dim pending As IAsyncResult = Window.BeginInvoke(action)
        Dim until As Date = Date.Now.AddSeconds(60)
        Do Until pending.AsyncWaitHandle.WaitOne(100)
            If Failure IsNot Nothing Then Throw New Exception("The program failed", Failure)
            If Date.Now > until Then Throw New TimeoutException("frmSet did not answer")
        Loop
        Dim result As Object = Window.EndInvoke(pending)
        If Failure IsNot Nothing Then Throw New Exception("The program failed", Failure)
        Return result
    End Function

    ''' <summary>The rows' extensions in their order.</summary>
    Public Function Extensions() As String()
        Return CType(Act(Function() List.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()), String())
    End Function

    ''' <summary>A row as it shows: Registry, Open With, Edit With, its check, whether it has an icon.</summary>
    Public Function Row(ByVal extension As String) As String()
        Return CType(Act(Function()
                             Dim i As ListViewItem = Item(extension)
                             Dim icon As Image = If(List.SmallImageList.Images.ContainsKey(i.ImageKey), List.SmallImageList.Images(i.ImageKey), Nothing)
                             Return {i.SubItems(1).Text, i.SubItems(2).Text, i.SubItems(3).Text, CStr(i.Checked), CStr(icon IsNot Nothing)}
                         End Function), String())
    End Function

    Public Sub CheckRow(ByVal extension As String, ByVal checked As Boolean)
        Act(Function() SetTo(Item(extension), "Checked", checked))
    End Sub

    ''' <summary>Selects these rows and no others.</summary>
    Public Sub SelectRows(ByVal ParamArray extensions() As String)
        Act(Function()
                List.SelectedItems.Clear()
                For Each e As String In extensions
                    Item(e).Selected = True
                Next
                Return Nothing
            End Function)
    End Sub

    Public Sub Click(ByVal button As String)
        Act(Function() CallByName(Find(button), "PerformClick", CallType.Method))
    End Sub

    ''' <summary>Sets a control's property, such as a check box's Checked or a text box's Text.</summary>
    Public Sub SetProperty(ByVal control As String, ByVal name As String, ByVal value As Object)
        Act(Function() SetTo(Find(control), name, value))
    End Sub

    Public Function GetProperty(ByVal control As String, ByVal name As String) As Object
        Return Act(Function() CallByName(Find(control), name, CallType.Get))
    End Function

    Private Shared Function SetTo(ByVal target As Object, ByVal name As String, ByVal value As Object) As Boolean
        CallByName(target, name, CallType.Let, value)
        Return True
    End Function
End Class
