' Stand-in for the add-in registration utilities, which cannot be had here.
Public Enum VersionSupportType
    SingleVersion
End Enum

Public Class VersionSupportRule
    Public ReadOnly SupportType As VersionSupportType
    Public ReadOnly Version As String

    Public Sub New(ByVal supportType As VersionSupportType, ByVal version As String)
        Me.SupportType = supportType
        Me.Version = version
    End Sub
End Class

Public Interface IAddInRegistrationInfo
    ReadOnly Property DescriptiveName() As String
    ReadOnly Property ExecutablePath() As String
    ReadOnly Property GuidString() As String
    ReadOnly Property SupportedVersions() As VersionSupportRule()
    Sub Register()
    Sub Unregister()
End Interface

Public Module Utils
    Public Sub DoAddInRegistration(ByVal args() As String, ByVal info As IAddInRegistrationInfo)
        Dim key As String = "CLSID\" & info.GuidString
        If args.Length > 0 AndAlso LCase(args(0)) = "/u" Then
            info.Unregister()
            Registry.ClassesRoot.DeleteSubKeyTree(key, False)
            Return
        End If
        info.Register()
        Using k As RegistryKey = Registry.ClassesRoot.CreateSubKey(key)
            k.SetValue("", info.DescriptiveName)
            Using settings As RegistryKey = k.CreateSubKey("Settings")
                For Each rule As VersionSupportRule In info.SupportedVersions
                    If rule.SupportType = VersionSupportType.SingleVersion Then settings.SetValue("SupportedSoftwareVersionEqualTo", rule.Version)
                Next
            End Using
        End Using
    End Sub

    Public Sub RegisterDotNetAssemblies(ByVal directory As String, ByVal assemblies() As String, ByVal register As Boolean, ByVal codeBase As Boolean)
        For Each name As String In assemblies
            Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(directory, name))
            For Each t As Type In asm.GetExportedTypes()
                If Not t.IsClass OrElse Not t.IsDefined(GetType(Runtime.InteropServices.GuidAttribute), False) Then Continue For
                Dim key As String = "CLSID\" & t.GUID.ToString("B") & "\InprocServer32"
                If Not register Then
                    Registry.ClassesRoot.DeleteSubKeyTree(key, False)
                    Continue For
                End If
                Using k As RegistryKey = Registry.ClassesRoot.CreateSubKey(key)
                    k.SetValue("", "mscoree.dll")
                    k.SetValue("Class", t.FullName)
                    k.SetValue("Assembly", asm.FullName)
                    k.SetValue("RuntimeVersion", asm.ImageRuntimeVersion)
                    If codeBase Then k.SetValue("CodeBase", asm.CodeBase)
                End Using
            Next
        Next
    End Sub
End Module
