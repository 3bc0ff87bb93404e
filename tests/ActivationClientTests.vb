Imports System.Net
Imports System.Net.Sockets

''' <summary>Starts the activation server stand-in on a free port of 127.0.0.1 and points http_proxy at it,
''' which is how the client's requests for its fixed hosts reach this machine under Mono.</summary>
Public Class ActivationServerFixture
    Implements IDisposable

    Private ReadOnly Server As Process

    Public Sub New()
        Dim Port As Integer = FreePort()
        Server = Process.Start(New ProcessStartInfo(Path.Combine(AppContext.BaseDirectory, "ActivationServer.exe"), Port.ToString) With {.UseShellExecute = False})
        ' Tries a TCP connect up to 100 times, 100 ms apart (about 10 seconds), so that no test
        ' sends a request before the listener has started.
        For Attempt As Integer = 1 To 100
            Try
                Using Client As New TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Port)
    End Sub

    ''' <summary>
    ''' Binding port 0 on loopback lets the system pick an unused port, which is read back and then
    ''' released for the caller to use.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        FreePort = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.Dispose()
    End Sub
End Class

Public Class ActivationClientTests
    Implements IClassFixture(Of ActivationServerFixture)

    ''' <summary>
    ''' Two items, so the server's refusal of an activation request says "2 items".
    ''' ActivatableItemTests also uses this list.
    ''' </summary>
    Friend Shared ReadOnly Items As New List(Of ActivationClient.ActivatableItem) From {
        New ActivationClient.ActivatableItem("Framework", "Application framework", False, 1),
        New ActivationClient.ActivatableItem("Site", "Site licence", True, 42)}

    <Fact>
    Public Sub ContactActivationServerReturnsServersResult()
        Assert.Equal(ActivationClient.ContactServerResult.Shutdown,
                     ActivationClient.ContactActivationServer("SN-1", "001122334455", "host", 3))
    End Sub

    <Fact>
    Public Sub GetActivatableItemsThrowsRefusal()
        ' The server answers with ErrorResponse and a message that contains the serial. xUnit's
        ' Assert.Throws wants exactly Exception, not a derived type.
        Dim Refusal As Exception = Assert.Throws(Of Exception)(
            Function() ActivationClient.GetActivatableItems("a@b.example", "pw", "SN-1", "001122334455", "host"))
        Assert.Contains("SN-1", Refusal.Message)
    End Sub

    <Fact>
    Public Sub RequestActivationSendsItemsAndThrowsRefusal()
        ' The server reads the five strings, then the count and the items, and puts the count into
        ' its message. "2 items" therefore shows that the list was sent in that layout.
        Dim Refusal As Exception = Assert.Throws(Of Exception)(
            Sub() ActivationClient.RequestActivation("a@b.example", "pw", "SN-2", "001122334455", "host", Items))
        Assert.Contains("SN-2", Refusal.Message)
        Assert.Contains("2 items", Refusal.Message)

        Refusal = Assert.Throws(Of Exception)(
            Function() ActivationClient.RequestActivation("a@b.example", "pw", "SN-3", "001122334455", "host", Items, False))
        Assert.Contains("SN-3", Refusal.Message)
        Assert.Contains("2 items", Refusal.Message)
    End Sub

    <Fact>
    Public Sub RequestDeactivationIsRefused()
        Assert.Equal("Could not deactivate.", Assert.Throws(Of Exception)(Sub() ActivationClient.RequestDeactivation()).Message)
        Assert.Equal("Could not deactivate.", Assert.Throws(Of Exception)(Sub() ActivationClient.RequestDeactivation(True)).Message)
    End Sub

    <Fact>
    Public Sub WithNoServerTheFirstErrorIsThrown()
        ' The proxy setting is shared by the whole process, so it is restored in Finally; the
        ' other tests still need to reach the fixture's server.
        Dim Proxy As String = Environment.GetEnvironmentVariable("http_proxy")
        ' A port that FreePort has just released has no listener, so connections made through the
        ' proxy are refused.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & ActivationServerFixture.FreePort)
        Try
            ' The first tries go through the proxy and find nobody there; the last ones cannot even find the host.
            Dim Failure As WebException = Assert.Throws(Of WebException)(
                Function() ActivationClient.ContactActivationServer("SN-1", "001122334455", "host", 3))
            ' ConnectFailure is the status of the tries that go through the proxy, so the
            ' exception that surfaces is the first failure and not the last.
            Assert.Equal(WebExceptionStatus.ConnectFailure, Failure.Status)
        Finally
            Environment.SetEnvironmentVariable("http_proxy", Proxy)
        End Try
    End Sub
End Class
