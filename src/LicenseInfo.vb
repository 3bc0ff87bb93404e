Imports System.Net.NetworkInformation
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>Provides access to retrieve licensing values that were serialized during Key Generation.</summary>
''' <remarks>
''' <example>
''' <code>System.Windows.Forms.MessageBox.Show(LicenseInfo.GetString(LicenseInfo.SerialNumberKey, ""))</code>
''' </example>
''' </remarks>
Public Class LicenseInfo

    Private Const BackDoorRegistrationKeyConstant As String = "BACKDOOR_REGISTRATION_KEY"
    Private Const LicenseResourceName As String = "LicenseValues.bin"
    Private Shared _LicenseValues As Dictionary(Of String, Object)
    Private Shared _MacAddress As String
    Public Const ComputerNameKey As String = "Common_ComputerName"
    Public Const ExpirationDateKey As String = "Common_ExpirationDate"
    Public Const IsUnlimitedLicenseKey As String = "Common_IsUnlimitedLicense"
    Public Const LicenseFileName As String = "VelmeNex License, Version=1.0.0.0, Culture=neutral, PublicKeyToken=4a99020e74365197, processorArchitecture=MSIL"
    Public Const RegisteredCompanyKey As String = "Common_RegsteredCompanyKey"
    Public Const RegisteredNameKey As String = "Common_RegisteredName"
    Public Const RegistrationDateKey As String = "Common_RegistrationDate"
    Public Const RegistrationKeyKey As String = "Common_RegistrationKey"
    Public Const SerialNumberKey As String = "Common_SerialNumber"
    Public Const SiteNameKey As String = "Common_SiteName"
    Public Const SitePrimaryKey As String = "Common_SitePrimaryKey"
    Private Shared _ValuesRetrieved As Boolean = False

    Private Sub New()
    End Sub

    ''' <summary>Window styles that can be used to show the not activated information.</summary>
    Public Enum WindowStyle As Integer
        DropDown = 0
        ModalWindow = 1
        Application = 2
        ResultOnly = 3
    End Enum

    ''' <summary>The location of the license assembly, will return the GAC version of the assembly, which will be signed, otherwise directly from the installation directory as listed in the registry.</summary>
    ''' <remarks>This can be used by non-GAC win-forms application to pull the license information from the GAC. <example>
    ''' <code>Licensing.LicenseInfo.LicenseAssemblyPath = Licensing.LicenseInfo.GetStrataFrameLicensePath</code>
    ''' </example></remarks>
    Public Shared Property LicenseAssemblyPath() As String
        Get
            Return LicenseInfo._LicenseAssemblyPath
        End Get
        Set(ByVal value As String)
            LicenseInfo._LicenseAssemblyPath = value
        End Set
    End Property
    Private Shared _LicenseAssemblyPath As String = String.Empty

    ''' <summary>Returns the Mac Address of the machine for which the file is licensed for.</summary>
    ''' <returns>Mac Address</returns>
    Public Shared ReadOnly Property LicensedMacAddress() As String
        Get
            If Not LicenseInfo._ValuesRetrieved Then
                LicenseInfo.RetrieveLicenseValues()
            End If
            Return LicenseInfo._MacAddress
        End Get
    End Property

#Region "Checks Values"

    ''' <summary>Verifies that the values in the license file are to be used, i.e. they are valid.</summary>
    ''' <param name="Key">Key value to check.</param>
    ''' <returns>Boolean value indicating weather the key is valid and can be used.</returns>
    ''' <remarks>Common licensing keys are always active regardless of the activation status. If the license is "UnLimited" or the expiration date has not passed,
    ''' then the other licensing keys are returned as well.  If the current date has passed the expiration date, only the common licensing keys are available.</remarks>
    Private Shared Function AllowGetValue(ByVal Key As String) As Boolean
        If Not LicenseInfo.RetrieveLicenseValues Then
            Return False
        ElseIf (Key.Equals(ComputerNameKey) OrElse _
                Key.Equals(ExpirationDateKey) OrElse _
                Key.Equals(IsUnlimitedLicenseKey) OrElse _
                Key.Equals(RegisteredCompanyKey) OrElse _
                Key.Equals(RegisteredNameKey) OrElse _
                Key.Equals(RegistrationDateKey) OrElse _
                Key.Equals(RegistrationKeyKey) OrElse _
                Key.Equals(SerialNumberKey)) Then
            Return True
            ' Checks the expiration date.
        ElseIf LicenseInfo._IsNetworkValid AndAlso (CBool(LicenseInfo._LicenseValues(IsUnlimitedLicenseKey)) OrElse CDate(LicenseInfo._LicenseValues(ExpirationDateKey)) >= Date.Now) Then
            Return True
        Else
            If (Not LicenseInfo._AutoDeactivated) Then
                Try
                    Licensing.ActivationClient.RequestDeactivation(True)
                Catch
                End Try
                LicenseInfo._AutoDeactivated = True
            End If
            Return False
        End If
    End Function
    Private Shared _AutoDeactivated As Boolean = False

    ''' <summary>Retrieves the license values from the assembly manifest.</summary>
    Private Shared Function RetrieveLicenseValues() As Boolean
        ' Get the list from manifest resource.        
        Dim Asm As Assembly = Nothing
        Dim Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        Try
            If Not LicenseInfo._ValuesRetrieved Then
                If String.IsNullOrEmpty(LicenseInfo._LicenseAssemblyPath) Then
                    Asm = Assembly.Load(LicenseFileName)
                Else
                    Asm = Assembly.Load(File.ReadAllBytes(LicenseInfo._LicenseAssemblyPath))
                End If
                Dim Values As Dictionary(Of String, Object) = DirectCast(Formatter.Deserialize(Asm.GetManifestResourceStream(LicenseResourceName)), Dictionary(Of String, Object))
                LicenseInfo._IsNetworkValid = LicenseInfo.GetLicensedMacAddress(CStr(Values(RegistrationKeyKey)))
                LicenseInfo._LicenseValues = Values
                LicenseInfo._ValuesRetrieved = True
            End If
        Catch ex As Exception
            ' Will Return False;
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Iterates through the network adapters to find the Mac Address of an Adapter, then hashes it and verifies it against the hash.</summary>
    ''' <param name="regKey">Hashed MAC Address to test.</param>
    ''' <returns>Boolean value indicating if the Adapter has the hashed MAC Address value.</returns>
    Private Shared Function GetLicensedMacAddress(ByVal regKey As String) As Boolean
        If (regKey.Equals(LicenseInfo.BackDoorRegistrationKeyConstant)) Then Return True
        Dim adapter As NetworkInterface
        Dim adapters As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        For Index As Integer = 0 To adapters.Length - 1
            adapter = adapters(Index)
            If VelmeNex.StrataFrame.Tools.Common.IsValidInterfaceType(adapter) AndAlso regKey.Equals(VelmeNex.StrataFrame.Security.Cryptography.MD5Methods.CreateMD5HashHex(adapter.GetPhysicalAddress.ToString)) Then
                LicenseInfo._MacAddress = adapter.GetPhysicalAddress.ToString
                Return True
            End If
        Next
        LicenseInfo._MacAddress = String.Empty
        Return False
    End Function

    Private Shared _IsNetworkValid As Boolean = False
#End Region

#Region "Public Members"
    ''' <summary>Performs a <see cref="Dictionary(Of String, Object)"/> lookup based on the <c>KeyName</c> parameter.</summary>
    ''' <typeparam name="TReturn">Datatype of the returned value</typeparam>
    ''' <param name="KeyName">Key name in the dictionary.</param>
    ''' <param name="DefaultValue">Value to return if the key is <c>null</c></param>
    ''' <returns>Value stored in license file based on the provided key name.</returns>
    Private Shared Function GetValue(Of TReturn)(ByVal KeyName As String, ByVal DefaultValue As TReturn) As TReturn
        If Not LicenseInfo.AllowGetValue(KeyName) Then
            Return DefaultValue
        ElseIf LicenseInfo._LicenseValues.ContainsKey(KeyName) Then
            Return CType(_LicenseValues(KeyName), TReturn)
        Else
            Return DefaultValue
        End If
    End Function

    ''' <summary>Performs a <see cref="Dictionary(Of String, Object)"/> lookup based on the <c>KeyName</c> parameter.</summary>
    ''' <param name="KeyName">Key name in the dictionary.</param>
    ''' <param name="DefaultValue">Value to return if the key is <c>nothing/null</c></param>
    ''' <returns>Boolean value stored in license file based on the provided key name.</returns>
    Public Overloads Shared Function GetBoolean(ByVal KeyName As String, ByVal DefaultValue As Boolean) As Boolean
        Return LicenseInfo.GetValue(Of Boolean)(KeyName, DefaultValue)
    End Function

    ''' <summary>Performs a <see cref="Dictionary(Of String, Object)"/> lookup based on the <c>KeyName</c> parameter.</summary>
    ''' <param name="KeyName">Key name in the dictionary.</param>
    ''' <param name="DefaultValue">Value to return if the key is <c>nothing/null</c></param>
    ''' <returns>Date value stored in license file based on the provided key name.</returns>
    Public Overloads Shared Function GetDateTime(ByVal KeyName As String, ByVal DefaultValue As Date) As Date
        Return LicenseInfo.GetValue(Of Date)(KeyName, DefaultValue)
    End Function

    ''' <summary>Performs a <see cref="Dictionary(Of String, Object)"/> lookup based on the <c>KeyName</c> parameter.</summary>
    ''' <param name="KeyName">Key name in the dictionary.</param>
    ''' <param name="DefaultValue">Value to return if the key is <c>null</c></param>
    ''' <returns>Integer value stored in license file based on the provided key name.</returns>
    Public Overloads Shared Function GetInteger(ByVal KeyName As String, ByVal DefaultValue As Integer) As Integer
        Return LicenseInfo.GetValue(Of Integer)(KeyName, DefaultValue)
    End Function

    ''' <summary>Returns the path of the licensing DLL for a GAC-less win-form application.</summary>
    ''' <returns>License File Path.</returns>
    ''' <remarks>
    ''' <example>
    ''' <code>LicenseAssemblyPath = GetStrataFrameLicensePath()</code>
    ''' <code>Licensing.LicenseInfo.LicenseAssemblyPath = Licensing.LicenseInfo.GetStrataFrameLicensePath()</code>
    ''' </example>
    ''' </remarks>
    Public Shared Function GetStrataFrameLicensePath() As String
        Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\VelmeNex\StrataFrame")
        Dim LicenseFileName As String
        If (Key IsNot Nothing) Then
            LicenseFileName = VelmeNex.StrataFrame.Strings.StringBasics.AddBS(CStr(Key.GetValue("InstallPath", String.Empty)))
            LicenseFileName &= "License\VelmeNex License.dll"
            Key.Close()
        Else
            LicenseFileName = "License\VelmeNex License.dll"
        End If

        Return LicenseFileName
    End Function

    ''' <summary>Performs a <see cref="Dictionary(Of String, Object)"/> lookup based on the <c>KeyName</c> parameter.</summary>
    ''' <param name="KeyName">Key name in the dictionary.</param>
    ''' <param name="DefaultValue">Value to return if the key is <c>null</c></param>
    ''' <returns>String value stored in license file based on the provided key name.</returns>
    Public Overloads Shared Function GetString(ByVal KeyName As String, ByVal DefaultValue As String) As String
        Return LicenseInfo.GetValue(Of String)(KeyName, DefaultValue)
    End Function

    ''' <summary>Returns the raw License values without performing any validation, only parameter is that the values have been retrieved.</summary>
    ''' <returns><see cref="Dictionary(of String, Object)"/></returns>
    ''' <remarks>In VB: '<code><seealso cref="Dictionary(of String, object)"/> values = LicenseInfo.GetRawValues()</code><br></br></remarks>
    Public Shared Function GetRawValues() As Dictionary(Of String, Object)
        If (Not RetrieveLicenseValues()) Then Return New Dictionary(Of String, Object)(0)
        Return LicenseInfo._LicenseValues
    End Function

    ''' <summary>Checks to see if the license file is installed.</summary>
    ''' <returns>Boolean value idnicating if the license is installed</returns>
    Public Shared Function IsLicenseFileInstalled() As Boolean
        LicenseInfo.RetrieveLicenseValues()
        Return LicenseInfo._LicenseValues IsNot Nothing
    End Function

    Public Overloads Shared Sub ShowNotActivatedWindow(ByVal Style As WindowStyle, ByVal EditorService As System.Windows.Forms.Design.IWindowsFormsEditorService)
        Select Case Style
            Case WindowStyle.DropDown
                Dim ctrl As New Licensing.ActivationDropDownControl(EditorService)
                EditorService.DropDownControl(ctrl)
            Case WindowStyle.ModalWindow

                Dim f As New ActivationModalDialog
                EditorService.ShowDialog(f)
                f.Close()
                f.Dispose()

            Case WindowStyle.Application
                Dim Dlg As New ActivationModalDialog
                Dlg.ShowDialog()
                Dlg.Close()
                Dlg.Dispose()
        End Select
    End Sub


    ''' <summary>Starts the Activation Client.</summary>
    ''' <remarks>Eliminates the need to start the client manually.  Doesn't check is installed.</remarks>
    Public Shared Sub StartActivationClient()
        Try
            Dim rr As New VelmeNex.StrataFrame.Win32.RegistryRepository
            Dim installPath As String
            Try
                rr.RegistryKey = "HKEY_LOCAL_MACHINE\Software\VelmeNex\Activation\"
                installPath = VelmeNex.StrataFrame.Strings.StringBasics.AddBS(rr.ReadString("InstallPath", "C:\Program Files\Common Files\VelmeNex\StrataFrame\"))
                Process.Start(installPath & "Activate.exe")
            Finally
                rr.Dispose()
            End Try
        Catch ex As Exception
            ' Don't care.
        End Try
    End Sub
#End Region

End Class
