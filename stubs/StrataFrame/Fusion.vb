' Stand-in for the framework's VelmeNex.StrataFrame.Win32.Fusion, with only the members that src/ calls.
' The assembly cache here is Mono's: the calls hand on to its gacutil.
Namespace VelmeNex.StrataFrame.Win32.Fusion
    Public Enum AssemblyCommitFlags
        [Default] = 1
        Force = 2
    End Enum

    Public Enum AssemblyCacheUninstallDisposition
        Unknown = 0
        Uninstalled = 1
        AlreadyUninstalled = 3
    End Enum

    ''' <summary>The schemes of the Windows assembly cache's install references.</summary>
    Public NotInheritable Class InstallReferenceGuid
        Private Sub New()
        End Sub

        Public Shared ReadOnly UninstallSubkeyGuid As New Guid("8cedc215-ac4b-488b-93c0-a50a49cb2fb8")
        Public Shared ReadOnly FilePathGuid As New Guid("b02f9d65-fb77-4f7a-afa5-b391309f11c9")
        Public Shared ReadOnly OpaqueGuid As New Guid("2ec93463-b0c3-45e1-8364-327e96aea856")
        Public Shared ReadOnly MsiGuid As New Guid("25df0fc1-7f97-4070-add7-4b13bbfd7cb8")
        Public Shared ReadOnly OsInstallGuid As New Guid("d16d444c-56d8-11d5-882d-0080c847b195")
    End Class

    ''' <summary>Who holds an assembly in the cache; Mono's gacutil keeps no such references.</summary>
    Public Class InstallReference
        ''' <summary>
        ''' The arguments are dropped here and nothing is stored, unlike the Windows cache, which
        ''' records the reference as a holder of the assembly.
        ''' </summary>
        Public Sub New(ByVal GuidScheme As Guid, ByVal Identifier As String, ByVal Description As String)
        End Sub
    End Class

    Public NotInheritable Class AssemblyCache
        Private Sub New()
        End Sub

        Public Shared Sub InstallAssembly(ByVal AssemblyPath As String, ByVal Reference As InstallReference, _
                                          ByVal Flags As AssemblyCommitFlags)
            Dim Arguments As String = "-i """ & AssemblyPath & """"
            If Flags = AssemblyCommitFlags.Force Then Arguments &= " -f"
            RunGacUtil(Arguments)
        End Sub

        Public Shared Sub UninstallAssembly(ByVal AssemblyName As String, ByVal Reference As InstallReference, _
                                            ByRef Disposition As AssemblyCacheUninstallDisposition)
            ' Only two outcomes are set here, whereas the Windows cache can also report an
            ' assembly still in use, pending deletion or held by install references.
            If RunGacUtil("-u """ & AssemblyName & """").Contains("Assemblies uninstalled = 0") Then
                Disposition = AssemblyCacheUninstallDisposition.AlreadyUninstalled
            Else
                Disposition = AssemblyCacheUninstallDisposition.Uninstalled
            End If
        End Sub

        Private Shared Function RunGacUtil(ByVal Arguments As String) As String
            Dim Info As New ProcessStartInfo("gacutil", Arguments)
            Info.UseShellExecute = False
            Info.RedirectStandardOutput = True
            Using GacUtil As Process = Process.Start(Info)
                Dim Output As String = GacUtil.StandardOutput.ReadToEnd
                GacUtil.WaitForExit()
                If GacUtil.ExitCode <> 0 Then Throw New InvalidOperationException(Output)
                Return Output
            End Using
        End Function
    End Class
End Namespace
