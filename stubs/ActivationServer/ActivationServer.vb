' Stand-in for the activation server, the maker's licence server, which is not part of this project.
' It listens at the port given on its command line, for http_proxy=http://127.0.0.1:PORT, reads ActivationClient's binary requests
' as the client writes them, and always refuses them in the protocol's own answers. It never sends a licence.
Imports System.IO
Imports System.Net

Module ActivationServer
    ' ActivationClient's request types
    Private Const ActivatableItemsRequest As Byte = 0
    Private Const ActivationRequest As Byte = 1
    Private Const DeactivationRequest As Byte = 2
    Private Const ContactServerRequest As Byte = 3
    Private Const DeactivationRequestExpired As Byte = 4

    ' ActivationClient's response types and ContactServerResult.Shutdown
    Private Const DeactivationResponse As Byte = 2
    Private Const ContactServerResponse As Byte = 3
    Private Const ErrorResponse As Byte = 255
    Private Const Shutdown As Byte = 1

    Sub Main(ByVal Args As String())
        ' The requests come through the proxy setting with the client's own hosts in them, which only a
        ' wildcard prefix takes; under Mono that prefix binds every address of the machine.
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://+:" & Args(0) & "/")
        Listener.Start()
        Console.WriteLine("Activation server stand-in listening at port " & Args(0))

        Do
            Dim Context As HttpListenerContext = Listener.GetContext
            Dim Answer As New MemoryStream
            Using Reader As New BinaryReader(Context.Request.InputStream)
                Console.WriteLine(Respond(Reader, New BinaryWriter(Answer)))
            End Using
            Context.Response.ContentLength64 = Answer.Length
            Context.Response.OutputStream.Write(Answer.ToArray, 0, CInt(Answer.Length))
            Context.Response.Close()
        Loop
    End Sub

    ''' <summary>Reads one request, writes the refusal and returns a line for the log.</summary>
    Private Function Respond(ByVal Reader As BinaryReader, ByVal Writer As BinaryWriter) As String
        Dim Request As Byte = Reader.ReadByte
        Select Case Request
            Case ContactServerRequest
                Dim Serial As String = Reader.ReadString
                Dim MacAddress As String = Reader.ReadString
                Dim ComputerName As String = Reader.ReadString
                Dim AssemblyName As String = Reader.ReadString
                Dim Version As String = Reader.ReadString
                Dim SitePK As Integer = Reader.ReadInt32
                Dim Location As String = Reader.ReadString
                Writer.Write(ContactServerResponse)
                Writer.Write(Shutdown)
                Return String.Format("Contact from {0} {1} (serial {2}, MAC {3}, computer {4}, site {5}, {6}): shut down", _
                                     AssemblyName, Version, Serial, MacAddress, ComputerName, SitePK, Location)

            Case ActivatableItemsRequest, ActivationRequest, DeactivationRequest, DeactivationRequestExpired
                ' E-mail and password (empty for a deactivation), serial, MAC address, computer name
                Dim Fields As String() = Enumerable.Range(0, 5).Select(Function(i) Reader.ReadString).ToArray
                If Request = DeactivationRequest OrElse Request = DeactivationRequestExpired Then
                    Writer.Write(DeactivationResponse)
                    Writer.Write(False)
                    Return String.Format("Deactivation of serial {2} (MAC {3}, computer {4}): refused", Fields)
                End If

                Dim Message As String = "The serial number " & Fields(2) & " is not activated by this server"
                If Request = ActivationRequest Then
                    Dim Count As Integer = Reader.ReadInt32
                    For i As Integer = 1 To Count
                        Reader.ReadString()
                        Reader.ReadString()
                        Reader.ReadBoolean()
                        Reader.ReadInt32()
                    Next
                    Message &= " (" & Count & " items asked for)"
                End If
                Writer.Write(ErrorResponse)
                Writer.Write(Message & ".")
                Return String.Format("Request {0} from {1} (MAC {2}, computer {3}): {4}.", _
                                     Request, Fields(0), Fields(3), Fields(4), Message)

            Case Else
                Writer.Write(ErrorResponse)
                Writer.Write("Unknown request type " & Request & ".")
                Return "Unknown request type " & Request
        End Select
    End Function
End Module
