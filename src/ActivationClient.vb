Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports VelmeNex.StrataFrame.Tools
Imports VelmeNex.StrataFrame.Security.Cryptography
Imports VelmeNex.StrataFrame.Win32.Fusion

Public NotInheritable Class ActivationClient
    ''' <summary>
    ''' The three endpoints are shared by every public request method, which tries them in order,
    ''' first through the system proxy and then with no proxy, sending the same request body each
    ''' time.
    ''' </summary>
    Private Const SERVER1 As String = "http://activate.example/ClientHandler.ashx"
    Private Const SERVER2 As String = "http://activate2.example/ClientHandler.ashx"
    Private Const SERVER3 As String = "http://activate3.example/ClientHandler.ashx"

    ''' <summary>
    ''' Holds a name, description, site flag and integer key that are set once in the constructor
    ''' and exchanged with the server in the binary list format that ReadList and WriteList share.
    ''' </summary>
    Public Class ActivatableItem
        Private _Name As String
        Private _Description As String
        Private _IsSite As Boolean
        Private _PrimaryKey As Integer

        Public Sub New(ByVal Name As String, ByVal Description As String, ByVal IsSite As Boolean, _
                       ByVal PrimaryKey As Integer)
            _Name = Name
            _Description = Description
            _IsSite = IsSite
            _PrimaryKey = PrimaryKey
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return _Description
            End Get
        End Property

        Public ReadOnly Property IsSite() As Boolean
            Get
                Return _IsSite
            End Get
        End Property

        Public ReadOnly Property PrimaryKey() As Integer
            Get
                Return _PrimaryKey
            End Get
        End Property

        ''' <summary>
        ''' Compares all four fields, using ordinal String.Equals for the strings, so two items
        ''' match only when name and description are identical including case; a Nothing argument
        ''' gives False.
        ''' </summary>
        Public Overloads Function Equals(ByVal OtherItem As ActivatableItem) As Boolean
            Return OtherItem IsNot Nothing AndAlso String.Equals(_Name, OtherItem.Name) AndAlso _
                   String.Equals(_Description, OtherItem.Description) AndAlso _
                   _IsSite = OtherItem.IsSite AndAlso _PrimaryKey = OtherItem.PrimaryKey
        End Function

        ''' <summary>
        ''' Defers to the typed overload through DirectCast, so a Nothing argument still reaches the
        ''' Nothing check there and returns False.
        ''' </summary>
        Public Overrides Function Equals(ByVal OtherItem As Object) As Boolean
            Return Me.Equals(DirectCast(OtherItem, ActivatableItem))
        End Function

        ''' <summary>
        ''' Reads an Int32 count and then that many records, each made of a length-prefixed name, a
        ''' length-prefixed description, a one-byte Boolean and an Int32 key, the same order
        ''' WriteList emits. The loop bound is read once, so a count of 0 gives 0 To -1 and an empty
        ''' list, while a count of 2 reads eight values.
        ''' </summary>
        Public Shared Function ReadList(ByVal Reader As BinaryReader) As List(Of ActivatableItem)
            Dim RetVal As New List(Of ActivatableItem)
            For i As Int32 = 0 To Reader.ReadInt32 - 1
                RetVal.Add(New ActivatableItem(Reader.ReadString, Reader.ReadString, Reader.ReadBoolean, _
                                               Reader.ReadInt32))
            Next

            Return RetVal
        End Function

        ''' <summary>
        ''' Writes the count first and then each item's fields in the order ReadList consumes them;
        ''' changing the order on either side breaks the round trip with the server.
        ''' </summary>
        Public Shared Sub WriteList(ByVal ItemList As List(Of ActivatableItem), ByVal Writer As BinaryWriter)
            Writer.Write(ItemList.Count)
            For Each ActivatableItem As ActivatableItem In ItemList
                Writer.Write(ActivatableItem.Name)
                Writer.Write(ActivatableItem.Description)
                Writer.Write(ActivatableItem.IsSite)
                Writer.Write(ActivatableItem.PrimaryKey)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Read as a single byte straight after the response type byte, so these numeric values must
    ''' match the bytes the server sends.
    ''' </summary>
    Public Enum ContactServerResult As Byte
        OK = 0
        Shutdown = 1
        Unavailable = 2
    End Enum

    ''' <summary>
    ''' Written as the first byte of every request body, and the server chooses how to parse the
    ''' rest from it, so the values must stay aligned with the server.
    ''' </summary>
    Private Enum RequestType As Byte
        ActivatableItemsRequest = 0
        ActivationRequest = 1
        DeactivationRequest = 2
        ContactServerRequest = 3
        DeactivationRequestExpired = 4
    End Enum

    ''' <summary>
    ''' The first byte of every reply. When it is not the type the caller expects, such as
    ''' ErrorResponse, the next value is read as a length-prefixed message and raised as an
    ''' exception.
    ''' </summary>
    Private Enum ResponseType As Byte
        ActivatableItemsResponse = 0
        ActivationResponse = 1
        DeactivationResponse = 2
        ContactServerResponse = 3
        ErrorResponse = 255
    End Enum

    ''' <summary>
    ''' The constructor is private because the class exposes only shared members and is never
    ''' instantiated.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Builds a POST request and writes the whole body before returning, so callers only need
    ''' GetResponse. ToArray copies the entire stream whatever its position, which lets each
    ''' fallback attempt reuse the same Output.
    ''' </summary>
    Private Shared Function CreateRequest(ByVal Url As String, ByVal Proxy As IWebProxy, _
                                   ByVal Output As MemoryStream) As HttpWebRequest

        ' Create the web request
        Dim Request As HttpWebRequest = CType(HttpWebRequest.Create(Url), HttpWebRequest)
        ' ContentLength has to be set before GetRequestStream is called, because HttpWebRequest
        ' refuses header changes once the body stream has been obtained.
        Request.ContentLength = Output.Length
        Request.Method = "POST"
        Request.ContentType = "application/octet-stream"
        Request.Proxy = Proxy

        ' Write to the request stream
        Request.GetRequestStream.Write(Output.ToArray, 0, CType(Output.Length, Int32))

        Return Request
    End Function

    ''' <summary>
    ''' Writes the received bytes to a fresh folder, checks the assembly's public key token,
    ''' installs it into the global assembly cache, loads it, and then deletes the folder.
    ''' </summary>
    Private Shared Sub InstallLicenseFile(ByVal fileData As Byte())
        ' Install the license from this file
        Dim InstallPath As String = IO.Path.GetTempPath & Guid.NewGuid.ToString
        Directory.CreateDirectory(InstallPath)
        File.WriteAllBytes(InstallPath & "\VelmeNex License.dll", fileData)

        ' The license assembly must carry the publisher's strong name before it is installed
        Dim LicenseToken As Byte() = Nothing
        Try
            ' GetAssemblyName reads the assembly metadata without loading it into the domain. Any
            ' failure, such as bytes that are not an assembly, is caught and treated as having no
            ' token.
            LicenseToken = AssemblyName.GetAssemblyName(InstallPath & "\VelmeNex License.dll").GetPublicKeyToken
        Catch
            LicenseToken = Nothing
        End Try

        ' The token bytes are formatted as hex, the dashes are removed and the result is compared
        ' case-insensitively with the fixed expected value. On a missing or different token, the
        ' temporary folder is removed before the exception so no copy is left on disk.
        If LicenseToken Is Nothing OrElse _
           Not String.Equals(BitConverter.ToString(LicenseToken).Replace("-", String.Empty), _
                             "4a99020e74365197", StringComparison.OrdinalIgnoreCase) Then
            Directory.Delete(InstallPath, True)
            Throw New Exception("The license file returned by the activation server is not valid.")
        End If

        ' Installs from the temporary path with the Force commit flag and no install reference,
        ' which is why UninstallLicenseFile ends with a reference-less uninstall attempt.
        AssemblyCache.InstallAssembly(InstallPath & "\VelmeNex License.dll", Nothing, _
                                      AssemblyCommitFlags.Force)

        ' Need to load the assembly to make sure that validation succeeds
        Assembly.LoadFile(InstallPath & "\VelmeNex License.dll")

        ' Clean up
        Directory.Delete(InstallPath, True)
    End Sub

    ''' <summary>
    ''' Removes the local license. When LicenseInfo reports an assembly path, only that file is
    ''' deleted. Otherwise it tries to uninstall from the global assembly cache under each kind of
    ''' install reference and then with none, deletes the license file at LicenseInfo's path, and
    ''' judges success by whether the cache folder is gone.
    ''' </summary>
    Private Shared Sub UninstallLicenseFile()
        ' The folder is derived from the system folder's parent; for example, C:\Windows\System32
        ' gives C:\Windows\assembly\GAC_MSIL.
        Dim GacMsilFolder = Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName + _
            "\assembly\GAC_MSIL"
        Dim UninstallDisposition As AssemblyCacheUninstallDisposition
        If Not String.IsNullOrEmpty(LicenseInfo.LicenseAssemblyPath) Then
            File.Delete(LicenseInfo.LicenseAssemblyPath)
        Else
            Dim InstallPath As String = GacMsilFolder + "\VelmeNex License"
            ' Each install reference kind is tried in its own Try block with failures swallowed,
            ' so an exception for one kind does not stop the remaining attempts.
            Try
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, _
                    New InstallReference(InstallReferenceGuid.FilePathGuid, "VelmeNex License", "VelmeNex License"), UninstallDisposition)
            Catch

            End Try
            Try
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, _
                    New InstallReference(InstallReferenceGuid.MsiGuid, "VelmeNex License", "VelmeNex License"), UninstallDisposition)
            Catch

            End Try
            Try
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, _
                    New InstallReference(InstallReferenceGuid.OpaqueGuid, "VelmeNex License", "VelmeNex License"), UninstallDisposition)
            Catch

            End Try
            Try
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, _
                    New InstallReference(InstallReferenceGuid.OsInstallGuid, "VelmeNex License", "VelmeNex License"), UninstallDisposition)
            Catch

            End Try
            Try
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, _
                    New InstallReference(InstallReferenceGuid.UninstallSubkeyGuid, "VelmeNex License", "VelmeNex License"), UninstallDisposition)
            Catch

            End Try
            Try
                ' The last attempt passes no install reference, which matches the way
                ' InstallLicenseFile installs the assembly.
                AssemblyCache.UninstallAssembly(LicenseInfo.LicenseFileName, Nothing, UninstallDisposition)
            Catch

            End Try

            ' The license file at LicenseInfo's path is removed only when it exists, so a missing
            ' file does not raise an error.
            If File.Exists(LicenseInfo.GetStrataFrameLicensePath) Then
                File.Delete(LicenseInfo.GetStrataFrameLicensePath)
            End If

            ' If the assembly's folder under GAC_MSIL survives every attempt, the uninstall counts
            ' as failed; the message asks the user to close programs that may still hold the file.
            If Directory.Exists(InstallPath) Then
                Throw New UnauthorizedAccessException("The VelmeNex License file could not be uninstalled.  Close Visual Studio and all VelmeNex programs" + _
                                                      " and try to deactivate again.")
            End If
        End If
    End Sub

#Region " Activation/Deactivation Functions "
    ''' <summary>
    ''' Sends the type byte, serial, MAC address, computer name, calling assembly name and version,
    ''' site key and calling assembly location, then returns the one-byte result from the reply.
    ''' </summary>
    Public Shared Function ContactActivationServer(ByVal Serial As String, ByVal MacAddress As String, _
                                            ByVal ComputerName As String, _
                                            ByVal SitePK As Integer) As ContactServerResult

        ' Create the stream that will store the data
        Dim Output As New MemoryStream
        Dim OutWriter As New BinaryWriter(Output)
        OutWriter.Write(RequestType.ContactServerRequest)
        OutWriter.Write(Serial)
        OutWriter.Write(MacAddress)
        OutWriter.Write(ComputerName)

        ' GetCallingAssembly names the code that invoked this method rather than this class's own
        ' assembly, so the server receives the name, version and location of the program that is
        ' checking in.
        Dim AssemName As AssemblyName = Reflection.Assembly.GetCallingAssembly.GetName
        OutWriter.Write(AssemName.Name)
        OutWriter.Write(AssemName.Version.ToString)
        OutWriter.Write(SitePK)
        OutWriter.Write(Reflection.Assembly.GetCallingAssembly.Location)

        ' Create the web request
        Dim Request As HttpWebRequest = ActivationClient.CreateRequest(SERVER1, WebRequest.GetSystemWebProxy, Output)

        Dim Response As HttpWebResponse = Nothing
        Try
            Response = CType(Request.GetResponse, HttpWebResponse)
        Catch ex As Exception
            Try
                Request = ActivationClient.CreateRequest(SERVER2, WebRequest.GetSystemWebProxy, Output)
                Response = CType(Request.GetResponse, HttpWebResponse)
            Catch ex2 As Exception
                Try
                    Request = ActivationClient.CreateRequest(SERVER3, WebRequest.GetSystemWebProxy, Output)
                    Response = CType(Request.GetResponse, HttpWebResponse)
                Catch
                    Try
                        Request = ActivationClient.CreateRequest(SERVER1, Nothing, Output)
                        Response = CType(Request.GetResponse, HttpWebResponse)
                    Catch
                        Try
                            Request = ActivationClient.CreateRequest(SERVER2, Nothing, Output)
                            Response = CType(Request.GetResponse, HttpWebResponse)
                        Catch
                            Try
                                Request = ActivationClient.CreateRequest(SERVER3, Nothing, Output)
                                Response = CType(Request.GetResponse, HttpWebResponse)
                            Catch
                                Throw ex
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End Try

        ' Read in the response
        Dim BytesRead As Int32
        Dim Buffer As Byte()
        Dim DataIn As New MemoryStream
        Dim TotalRead As Int32
        ' Collects the body until ContentLength bytes have arrived, in chunks of at most 8192.
        ' Read may return fewer bytes than asked, so only BytesRead bytes are copied; for example,
        ' a 10000-byte body arrives as 8192 bytes and then 1808.
        Do While TotalRead < Response.ContentLength
            Buffer = New Byte(8191) {}
            BytesRead = Response.GetResponseStream.Read(Buffer, 0, 8192)
            DataIn.Write(Buffer, 0, BytesRead)

            TotalRead += BytesRead
        Loop
        Response.Close()

        ' Rewinds the collected data so the BinaryReader starts at the response type byte.
        DataIn.Seek(0, SeekOrigin.Begin)

        Dim Reader As New BinaryReader(DataIn)
        Dim ResponseType As ResponseType = CType(Reader.ReadByte, ResponseType)

        If (ResponseType = ResponseType.ContactServerResponse) Then
            Return CType(Reader.ReadByte, ContactServerResult)
        Else
            Throw New Exception(Reader.ReadString)
        End If
    End Function

    ''' <summary>
    ''' Uses the same transport as ContactActivationServer. It sends the email, password, serial,
    ''' MAC address and computer name, and parses the reply with ActivatableItem.ReadList.
    ''' </summary>
    Public Shared Function GetActivatableItems(ByVal Email As String, ByVal Password As String, _
                                               ByVal Serial As String, ByVal MacAddress As String, _
                                               ByVal ComputerName As String) As List(Of ActivatableItem)
        ' Create the stream that will store the data
        Dim Output As New MemoryStream
        Dim OutWriter As New BinaryWriter(Output)
        Dim RetVal As New List(Of ActivatableItem)
        OutWriter.Write(RequestType.ActivatableItemsRequest)
        OutWriter.Write(Email)
        OutWriter.Write(Password)
        OutWriter.Write(Serial)
        OutWriter.Write(MacAddress)
        OutWriter.Write(ComputerName)

        ' Create the web request
        Dim Request As HttpWebRequest = ActivationClient.CreateRequest(SERVER1, WebRequest.GetSystemWebProxy, Output)

        Dim Response As HttpWebResponse = Nothing
        Try
            Response = CType(Request.GetResponse, HttpWebResponse)
        Catch ex As Exception
            Try
                Request = ActivationClient.CreateRequest(SERVER2, WebRequest.GetSystemWebProxy, Output)
                Response = CType(Request.GetResponse, HttpWebResponse)
            Catch ex2 As Exception
                Try
                    Request = ActivationClient.CreateRequest(SERVER3, WebRequest.GetSystemWebProxy, Output)
                    Response = CType(Request.GetResponse, HttpWebResponse)
                Catch
                    Try
                        Request = ActivationClient.CreateRequest(SERVER1, Nothing, Output)
                        Response = CType(Request.GetResponse, HttpWebResponse)
                    Catch
                        Try
                            Request = ActivationClient.CreateRequest(SERVER2, Nothing, Output)
                            Response = CType(Request.GetResponse, HttpWebResponse)
                        Catch
                            Try
                                Request = ActivationClient.CreateRequest(SERVER3, Nothing, Output)
                                Response = CType(Request.GetResponse, HttpWebResponse)
                            Catch
                                Throw ex
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End Try

        ' Read in the response
        Dim BytesRead As Int32
        Dim Buffer As Byte()
        Dim DataIn As New MemoryStream
        Dim TotalRead As Int32
        Do While TotalRead < Response.ContentLength
            Buffer = New Byte(8191) {}
            BytesRead = Response.GetResponseStream.Read(Buffer, 0, 8192)
            DataIn.Write(Buffer, 0, BytesRead)

            TotalRead += BytesRead
        Loop
        Response.Close()

        DataIn.Seek(0, SeekOrigin.Begin)

        Dim Reader As New BinaryReader(DataIn)
        Dim ResponseType As ResponseType = CType(Reader.ReadByte, ResponseType)

        If (ResponseType = ResponseType.ActivatableItemsResponse) Then
            ' The reader is left positioned just after the type byte, which is where ReadList
            ' expects the Int32 count.
            Return ActivatableItem.ReadList(Reader)
        Else
            Throw New Exception(Reader.ReadString)
        End If
    End Function

    ''' <summary>
    ''' Always installs the returned license, so the bytes that the Function overload returns are
    ''' discarded.
    ''' </summary>
    Public Shared Sub RequestActivation(ByVal Email As String, ByVal Password As String, _
                                        ByVal Serial As String, ByVal MacAddress As String, _
                                        ByVal ComputerName As String, ByVal SelectedItems As List(Of ActivatableItem))

        RequestActivation(Email, Password, Serial, MacAddress, ComputerName, SelectedItems, True)

    End Sub

    ''' <summary>
    ''' Sends the credentials and machine identifiers followed by the chosen items in WriteList
    ''' format. The reply carries an Int32 length and then the license bytes. With InstallLicense
    ''' set, the bytes are installed and Nothing is returned; otherwise they are returned untouched
    ''' for the caller to store or install.
    ''' </summary>
    Public Shared Function RequestActivation(ByVal Email As String, ByVal Password As String, _
                                        ByVal Serial As String, ByVal MacAddress As String, _
                                        ByVal ComputerName As String, ByVal SelectedItems As List(Of ActivatableItem),
                                             ByVal InstallLicense As Boolean) As Byte()
        ' Create the stream that will store the data
        Dim Output As New MemoryStream
        Dim OutWriter As New BinaryWriter(Output)
        OutWriter.Write(RequestType.ActivationRequest)
        OutWriter.Write(Email)
        OutWriter.Write(Password)
        OutWriter.Write(Serial)
        OutWriter.Write(MacAddress)
        OutWriter.Write(ComputerName)
        ActivatableItem.WriteList(SelectedItems, OutWriter)

        ' Create the web request
        Dim Request As HttpWebRequest = ActivationClient.CreateRequest(SERVER1, WebRequest.GetSystemWebProxy, Output)

        Dim Response As HttpWebResponse = Nothing
        Try
            Response = CType(Request.GetResponse, HttpWebResponse)
        Catch ex As Exception
            Try
                Request = ActivationClient.CreateRequest(SERVER2, WebRequest.GetSystemWebProxy, Output)
                Response = CType(Request.GetResponse, HttpWebResponse)
            Catch ex2 As Exception
                Try
                    Request = ActivationClient.CreateRequest(SERVER3, WebRequest.GetSystemWebProxy, Output)
                    Response = CType(Request.GetResponse, HttpWebResponse)
                Catch
                    Try
                        Request = ActivationClient.CreateRequest(SERVER1, Nothing, Output)
                        Response = CType(Request.GetResponse, HttpWebResponse)
                    Catch
                        Try
                            Request = ActivationClient.CreateRequest(SERVER2, Nothing, Output)
                            Response = CType(Request.GetResponse, HttpWebResponse)
                        Catch
                            Try
                                Request = ActivationClient.CreateRequest(SERVER3, Nothing, Output)
                                Response = CType(Request.GetResponse, HttpWebResponse)
                            Catch
                                Throw ex
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End Try

        ' Read in the response
        Dim BytesRead As Int32
        Dim Buffer As Byte()
        Dim DataIn As New MemoryStream
        Dim TotalRead As Int32
        Do While TotalRead < Response.ContentLength
            Buffer = New Byte(8191) {}
            BytesRead = Response.GetResponseStream.Read(Buffer, 0, 8192)
            DataIn.Write(Buffer, 0, BytesRead)

            TotalRead += BytesRead
        Loop
        Response.Close()

        DataIn.Seek(0, SeekOrigin.Begin)

        Dim Reader As New BinaryReader(DataIn)
        Dim ResponseType As ResponseType = CType(Reader.ReadByte, ResponseType)

        If (ResponseType = ResponseType.ActivationResponse) Then
            ' The Int32 length prefix is read first and sets how many bytes follow; ReadBytes
            ' returns a shorter array if the stream ends early.
            Dim LicenseBytes As Byte() = Reader.ReadBytes(Reader.ReadInt32)

            If InstallLicense Then
                InstallLicenseFile(LicenseBytes)

                Return Nothing
            Else
                Return LicenseBytes
            End If

        Else
            Throw New Exception(Reader.ReadString)
        End If
    End Function

    ''' <summary>
    ''' The parameterless form sends an ordinary deactivation, not the expired variant.
    ''' </summary>
    Public Shared Sub RequestDeactivation()
        RequestDeactivation(False)
    End Sub

    ''' <summary>
    ''' Builds the request from locally stored license values rather than from arguments. It uses
    ''' the same field layout as the other requests and removes the local license only when the
    ''' server confirms the release.
    ''' </summary>
    Public Shared Sub RequestDeactivation(ByVal isExpired As Boolean)
        ' Create the stream that will store the data
        Dim Output As New MemoryStream
        Dim OutWriter As New BinaryWriter(Output)

        Dim addedPhysical As Boolean = False

        If isExpired Then
            OutWriter.Write(RequestType.DeactivationRequestExpired)

        Else
            OutWriter.Write(RequestType.DeactivationRequest)
        End If

        ' The two empty strings sit where the email and password go in the other requests, keeping
        ' the field order the server reads.
        OutWriter.Write(String.Empty)
        OutWriter.Write(String.Empty)
        OutWriter.Write(LicenseInfo.GetString(LicenseInfo.SerialNumberKey, String.Empty))

        For Each nic As NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            ' Picks the first valid adapter whose MAC address, hashed as MD5 hex, equals the
            ' stored registration key, so the address sent is the one whose hash was saved
            ' locally.
            If Common.IsValidInterfaceType(nic) AndAlso MD5Methods.CreateMD5HashHex(nic.GetPhysicalAddress.ToString).Equals(LicenseInfo.GetString(LicenseInfo.RegistrationKeyKey, String.Empty)) Then
                OutWriter.Write(nic.GetPhysicalAddress.ToString)
                addedPhysical = True
                Exit For
            End If
        Next

        ' When no adapter matches, twelve zeros are written instead, one for each hex digit of a
        ' six-byte address, so the computer name still follows in the expected position.
        If Not addedPhysical Then OutWriter.Write("000000000000")

        OutWriter.Write(My.Computer.Name)

        ' Create the web request
        Dim Request As HttpWebRequest = ActivationClient.CreateRequest(SERVER1, WebRequest.GetSystemWebProxy, Output)
        ' The 7000 ms timeout applies only to this first request; the fallback requests created
        ' below keep the default timeout.
        If isExpired Then Request.Timeout = 7000

        Dim Response As HttpWebResponse = Nothing
        Try
            Response = CType(Request.GetResponse, HttpWebResponse)
        Catch ex As Exception
            Try
                Request = ActivationClient.CreateRequest(SERVER2, WebRequest.GetSystemWebProxy, Output)
                Response = CType(Request.GetResponse, HttpWebResponse)
            Catch ex2 As Exception
                Try
                    Request = ActivationClient.CreateRequest(SERVER3, WebRequest.GetSystemWebProxy, Output)
                    Response = CType(Request.GetResponse, HttpWebResponse)
                Catch
                    Try
                        Request = ActivationClient.CreateRequest(SERVER1, Nothing, Output)
                        Response = CType(Request.GetResponse, HttpWebResponse)
                    Catch
                        Try
                            Request = ActivationClient.CreateRequest(SERVER2, Nothing, Output)
                            Response = CType(Request.GetResponse, HttpWebResponse)
                        Catch
                            Try
                                Request = ActivationClient.CreateRequest(SERVER3, Nothing, Output)
                                Response = CType(Request.GetResponse, HttpWebResponse)
                            Catch
                                Throw ex
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End Try

        ' Read in the response
        Dim BytesRead As Int32
        Dim Buffer As Byte()
        Dim DataIn As New MemoryStream
        Dim TotalRead As Int32
        Do While TotalRead < Response.ContentLength
            Buffer = New Byte(8191) {}
            BytesRead = Response.GetResponseStream.Read(Buffer, 0, 8192)
            DataIn.Write(Buffer, 0, BytesRead)

            TotalRead += BytesRead
        Loop
        Response.Close()

        DataIn.Seek(0, SeekOrigin.Begin)

        Dim Reader As New BinaryReader(DataIn)
        Dim ResponseType As ResponseType = CType(Reader.ReadByte, ResponseType)

        ' After the type byte comes a Boolean. True means the server released the activation, and
        ' only then is the local license uninstalled; False raises an exception and leaves the
        ' license in place.
        If (ResponseType = ResponseType.DeactivationResponse) Then
            If Reader.ReadBoolean Then
                UninstallLicenseFile()
            Else
                Throw New Exception("Could not deactivate.")
            End If
        Else
            Throw New Exception(Reader.ReadString)
        End If
    End Sub
#End Region
End Class
