' Holds the details needed to register an add-in and supplies a console entry point for running
' that registration. Main hands its command-line arguments and a new AssemblyToolsRegInfo to
' Utils.DoAddInRegistration. The object exposes a name, path, GUID and version rules, and its
' Register and Unregister methods pass the listed .NET assemblies to the same helper with the flag
' set to True or False.
Imports System.Runtime.InteropServices
Imports InventorRegistration

Public Class AssemblyToolsRegInfo
    Implements IAddInRegistrationInfo


    Private m_DescriptiveName As String = "RegisterAssemblyTools"
    ''' <summary>
    ''' The folder of the running assembly is the directory given for every entry in
    ''' m_DotNetAssemblies.
    ''' </summary>
    Private m_ExecutablePath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
    Private m_GuidString As String = "{4587EFCC-5C44-4fa9-8290-51F21C2F8A74}"
    Private m_SupportedVersions() As VersionSupportRule = {New VersionSupportRule(VersionSupportType.SingleVersion, "11..")}
    Private m_DotNetAssemblies() As String = {"AssemblyTools.dll"}

    Public ReadOnly Property DescriptiveName() As String Implements InventorRegistration.IAddInRegistrationInfo.DescriptiveName
        Get
            Return m_DescriptiveName
        End Get
    End Property

    Public ReadOnly Property ExecutablePath() As String Implements InventorRegistration.IAddInRegistrationInfo.ExecutablePath
        Get
            Return m_ExecutablePath
        End Get
    End Property

    Public ReadOnly Property GuidString() As String Implements InventorRegistration.IAddInRegistrationInfo.GuidString
        Get
            Return m_GuidString
        End Get
    End Property

    Public ReadOnly Property SupportedVersions() As VersionSupportRule() Implements InventorRegistration.IAddInRegistrationInfo.SupportedVersions
        Get
            Return m_SupportedVersions
        End Get
    End Property

    Public Sub Register() Implements InventorRegistration.IAddInRegistrationInfo.Register
        Try
            ' Register .Net assemblies
            Utils.RegisterDotNetAssemblies(System.IO.Path.GetDirectoryName(ExecutablePath), m_DotNetAssemblies, True, True)
        Catch
            ' Rethrowing lets a registration failure reach the caller, whereas Unregister swallows
            ' its errors.
            Throw
        End Try
    End Sub

    Public Sub Unregister() Implements InventorRegistration.IAddInRegistrationInfo.Unregister
        ' Failures are ignored.
        Try
            ' Unregister .Net assemblies
            Utils.RegisterDotNetAssemblies(System.IO.Path.GetDirectoryName(ExecutablePath), m_DotNetAssemblies, False, True)
        Catch
        End Try
    End Sub
End Class

Module Registration
    <STAThread()> _
    Public Function Main(ByVal CmdArgs() As String) As Integer
        ' When registration throws, the result is 1; on success the function ends without Return,
        ' so Visual Basic yields the default of 0.
        Try
            'Register the add-in.
            Utils.DoAddInRegistration(CmdArgs, New AssemblyToolsRegInfo)

        Catch
            Return 1
        End Try
    End Function
End Module
