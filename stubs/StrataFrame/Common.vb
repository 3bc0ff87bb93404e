' Stand-in for the framework's VelmeNex.StrataFrame.Tools.Common, with only the member that src/ calls.
Imports System.Net.NetworkInformation

Namespace VelmeNex.StrataFrame.Tools
    Public NotInheritable Class Common
        Private Sub New()
        End Sub

        ''' <summary>True for an adapter that has a hardware address of its own.</summary>
        Public Shared Function IsValidInterfaceType(ByVal Adapter As NetworkInterface) As Boolean
            Select Case Adapter.NetworkInterfaceType
                Case NetworkInterfaceType.Loopback, NetworkInterfaceType.Tunnel
                    Return False
            End Select
            Return Adapter.GetPhysicalAddress.GetAddressBytes.Length > 0
        End Function
    End Class
End Namespace
