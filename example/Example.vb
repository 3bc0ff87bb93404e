' Uses the library as its callers do: prints the licence state, then shows the not-activated notice in the
' window style that the first argument names: application, resultonly, dropdown or modal.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports VelmeNex.Licensing

Module Example
    Public Style As LicenseInfo.WindowStyle

    Sub Main(ByVal Args As String())
        Console.WriteLine("Licence installed: " & LicenseInfo.IsLicenseFileInstalled)
        Console.WriteLine("Serial number: " & LicenseInfo.GetString(LicenseInfo.SerialNumberKey, "(none)"))
        Console.WriteLine("Licence path: " & LicenseInfo.GetStrataFrameLicensePath)
        If Args.Length = 0 Then Return

        Dim Choice As String = Args(0).ToLowerInvariant
        Select Case Choice
            Case "application"
                LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.Application, Nothing)
            Case "resultonly"
                LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.ResultOnly, Nothing)
            Case "dropdown", "modal"
                ' As in a designer: the property grid hands its editor service to the property's editor.
                Style = If(Choice = "dropdown", LicenseInfo.WindowStyle.DropDown, LicenseInfo.WindowStyle.ModalWindow)
                Dim Window As New Form With {.Text = "Licensed component", .Size = New Size(400, 300)}
                Window.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = New LicensedComponent})
                Application.Run(Window)
        End Select
    End Sub
End Module

Public Class LicensedComponent
    <Editor(GetType(ActivationEditor), GetType(UITypeEditor))>
    Public Property Activation As String = "Not activated"
End Class

Public Class ActivationEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal Context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If Example.Style = LicenseInfo.WindowStyle.DropDown Then Return UITypeEditorEditStyle.DropDown
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal Context As ITypeDescriptorContext, ByVal Provider As IServiceProvider, ByVal Value As Object) As Object
        LicenseInfo.ShowNotActivatedWindow(Example.Style, CType(Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService))
        Return Value
    End Function
End Class
