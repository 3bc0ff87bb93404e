''' <summary>Control that invokes an <see cref="ActivationClient"/> screen if the application has been deployed unlicensed.</summary>
''' <remarks>In VB: Simply add <c>Licensed</c> to the System.ComponentModel.LicenseProvider attributes of the class, and launch Activation Client in the constructor.
''' <example>
''' <code>
''' &lt;System.ComponentModel.LicenseProvider(GetType(Licensing.LicenseInfo))> _
''' Public Class frmDemo
'''     Inherits VelmeNex.StrataFrame.UserInterface.FormBaseClass
'''
'''     Public Sub New()
'''         MyBase.New()
'''         InitializeComponent()
'''         Licensing.LicenseInfo.StartActivationClient()
'''     End Sub
''' End Class
''' </code>
''' </example>
''' </remarks>
Partial Public Class ActivationDropDownControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>Service used by the ActivationDropDown to show a control as DropDown.</summary>
    Private _EditService As Windows.Forms.Design.IWindowsFormsEditorService


    ''' <overloads>Initializes a new instance of the <see cref="ActivationDropDownControl"></see> class. </overloads> 
    ''' <summary>Initializes a new instance of the <see cref="ActivationDropDownControl"></see> class. </summary> 
    ''' <param name="EditorService">A <see cref="System.Windows.Forms.Design.IWindowsFormsEditorService">editor service</see> implemented by the property grid.</param>
    ''' <remarks>This constructor is used by the <see cref="ActivationDropDown"/> control.  You should not have reason to use this constructor.</remarks>
    Public Sub New(ByRef EditorService As System.Windows.Forms.Design.IWindowsFormsEditorService)
        MyBase.New()

        Me._EditService = EditorService

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

    End Sub


    ''' <summary>Handles the <see cref="LinkLabel.LinkClicked"/> event, invoking the <see cref="ActivationClient"/>.</summary>
    ''' <remarks>Also closes the drop down once the <see cref="ActivationClient"/> is invoked.</remarks>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Licensing.LicenseInfo.StartActivationClient()
        Me._EditService.CloseDropDown()
    End Sub
End Class
