' Stand-in for the framework's VelmeNex.StrataFrame.Security.Cryptography.MD5Methods, with only the member that src/ calls.
Imports System.Security.Cryptography
Imports System.Text

Namespace VelmeNex.StrataFrame.Security.Cryptography
    Public NotInheritable Class MD5Methods
        Private Sub New()
        End Sub

        ''' <summary>The MD5 digest of the text's UTF-8 bytes, as hex.</summary>
        Public Shared Function CreateMD5HashHex(ByVal Text As String) As String
            Using Hasher As MD5 = MD5.Create()
                Return BitConverter.ToString(Hasher.ComputeHash(Encoding.UTF8.GetBytes(Text))).Replace("-", String.Empty)
            End Using
        End Function
    End Class
End Namespace
