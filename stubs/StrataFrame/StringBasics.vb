' Stand-in for the framework's VelmeNex.StrataFrame.Strings.StringBasics, with only the member that src/ calls.
Namespace VelmeNex.StrataFrame.Strings
    Public NotInheritable Class StringBasics
        Private Sub New()
        End Sub

        ''' <summary>The path with one trailing backslash.</summary>
        Public Shared Function AddBS(ByVal Path As String) As String
            Return Path.TrimEnd("\"c) & "\"
        End Function
    End Class
End Namespace
