''' <summary>
''' Runs the registration program's entry point in-process and checks the registry. A plain run must
''' write the add-in's name, supported version and COM server values under the CLSID key of AddIn's
''' GUID, and "/u" or "/U" must remove them. Tests share the real registry, so each leaves the key
''' deleted.
''' </summary>
<Runtime.InteropServices.Guid("4587EFCC-5C44-4fa9-8290-51F21C2F8A74")>
Public Class AddIn
End Class

Public Class RegistrationTests
    ''' <summary>
    ''' Registry key names ignore case, so this uppercase GUID matches the lowercase form that
    ''' Guid.ToString("B") writes.
    ''' </summary>
    Const Key As String = "CLSID\{4587EFCC-5C44-4fa9-8290-51F21C2F8A74}"

    Shared Function Run(ParamArray args() As String) As Integer
        Return GetType(AssemblyToolsRegInfo).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Function

    <Fact>
    Public Sub RegistersAddInAndAssembly()
        Run()
        Try
            Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(Key)
            Assert.Equal("RegisterAssemblyTools", k.GetValue(""))
            Assert.Equal("11..", k.OpenSubKey("Settings").GetValue("SupportedSoftwareVersionEqualTo"))
            Dim asm As Reflection.Assembly = GetType(AddIn).Assembly
            k = k.OpenSubKey("InprocServer32")
            Assert.Equal("mscoree.dll", k.GetValue(""))
            Assert.Equal(GetType(AddIn).FullName, k.GetValue("Class"))
            Assert.Equal(asm.FullName, k.GetValue("Assembly"))
            Assert.Equal(asm.ImageRuntimeVersion, k.GetValue("RuntimeVersion"))
            Assert.Equal(asm.CodeBase, k.GetValue("CodeBase"))
        Finally
            ' Unregistering in Finally removes the key even when an assertion fails.
            Run("/u")
        End Try
    End Sub

    <Fact>
    Public Sub UnregistersWithU()
        Run()
        Assert.Equal(0, Run("/U"))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(Key))
        ' A second unregister, with the key already gone, must still return 0.
        Assert.Equal(0, Run("/u"))
    End Sub

    <Fact>
    Public Sub FailsWithoutAssembly()
        Dim exe As String = IO.Path.GetTempPath() & "RegisterAssemblyTools.exe"
        IO.File.Copy(GetType(AssemblyToolsRegInfo).Assembly.Location, exe, True)
        ' Only the executable is copied to the temp folder, so files beside the original are
        ' absent there; the run must return 1 and write no key.
        Assert.Equal(1, AppDomain.CreateDomain("x", Nothing, AppDomain.CurrentDomain.SetupInformation).ExecuteAssembly(exe))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(Key))
    End Sub
End Class
