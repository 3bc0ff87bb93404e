' Stand-in for the framework's VelmeNex.StrataFrame.Win32.RegistryRepository, with only the members that src/ calls.
' It reads Microsoft.Win32.Registry; under Mono that is a file store that MONO_REGISTRY_PATH can point at a folder.
Imports Microsoft.Win32

Namespace VelmeNex.StrataFrame.Win32
    Public Class RegistryRepository
        Implements IDisposable

        ''' <summary>The full path of the key, starting with its hive's name.</summary>
        Public Property RegistryKey As String

        ''' <summary>The value's text, or DefaultValue where the key or the value is missing.</summary>
        Public Function ReadString(ByVal ValueName As String, ByVal DefaultValue As String) As String
            Dim Value As Object = Registry.GetValue(Me.RegistryKey, ValueName, DefaultValue)
            If Value Is Nothing Then Return DefaultValue
            Return CStr(Value)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
