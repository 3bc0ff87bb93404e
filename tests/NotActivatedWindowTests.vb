Imports System.Reflection
Imports System.Windows.Forms.Design

''' <summary>The not-activated notice in its window styles, and the start of the activation program: the
''' stand-in Activate.exe beside the tests, which appends a line to Activate.log each time it runs.</summary>
Public Class NotActivatedWindowTests

    Private Shared ReadOnly ActivateLog As String = Path.Combine(AppContext.BaseDirectory, "Activate.log")

    ''' <summary>Records what ShowNotActivatedWindow hands to the designer's editor service.</summary>
    Private Class RecordingEditorService
        Implements IWindowsFormsEditorService

        ''' <summary>
        ''' Holds the last control passed to DropDownControl or ShowDialog.
        ''' </summary>
        Public Shown As Control
        Public DropDownClosed As Boolean

        Public Sub DropDownControl(ByVal Control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Shown = Control
        End Sub

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
            DropDownClosed = True
        End Sub

        ''' <summary>
        ''' Shows nothing. It clicks "Activate Now!" at once and returns whatever DialogResult that
        ''' click left on the dialog.
        ''' </summary>
        Public Function ShowDialog(ByVal Dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Shown = Dialog
            ClickLink(Dialog, "Activate Now!")
            Return Dialog.DialogResult
        End Function
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the key is written again before each one. This
    ''' matters because one test deletes it. The path ends in exactly one slash and points at the
    ''' folder that holds Activate.exe.
    ''' </summary>
    Public Sub New()
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\VelmeNex\Activation")
            Key.SetValue("InstallPath", AppContext.BaseDirectory.TrimEnd("/"c) & "/")
        End Using
    End Sub

    Private Shared Sub ClickLink(ByVal Parent As Control, ByVal Text As String)
        ' Single throws unless exactly one LinkLabel has this text. Calling the protected
        ' OnLinkClicked through reflection raises LinkClicked for the label's first link, as a
        ' click would, without the window being shown.
        Dim Link As LinkLabel = Parent.Controls.OfType(Of LinkLabel).Single(Function(Each_) Each_.Text = Text)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(Link, {New LinkLabelLinkClickedEventArgs(Link.Links(0))})
    End Sub

    ''' <summary>
    ''' Each run appends one line, so the number of lines counts the runs; a missing file counts as
    ''' 0.
    ''' </summary>
    Private Shared Function ActivateRuns() As Integer
        If Not File.Exists(ActivateLog) Then Return 0
        Return File.ReadAllLines(ActivateLog).Length
    End Function

    ''' <summary>Waits until Activate.exe has logged more runs than Before.</summary>
    Private Shared Function ActivateStartedSince(ByVal Before As Integer) As Boolean
        ' Activate.exe runs as its own process and logs after it starts. The check is therefore
        ' retried up to 100 times, 100 ms apart, about 10 seconds in all.
        For Attempt As Integer = 1 To 100
            If ActivateRuns() > Before Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub StartActivationClientRunsTheProgramInInstallPath()
        Dim Before As Integer = ActivateRuns()
        LicenseInfo.StartActivationClient()
        Assert.True(ActivateStartedSince(Before))

        ' With the key deleted, and then with InstallPath set to the temp folder, the calls only
        ' have to return without throwing; nothing is asserted about a run.
        Registry.LocalMachine.DeleteSubKeyTree("Software\VelmeNex\Activation")
        LicenseInfo.StartActivationClient()
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\VelmeNex\Activation")
            Key.SetValue("InstallPath", Path.GetTempPath)
        End Using
        LicenseInfo.StartActivationClient()
    End Sub

    <Fact>
    Public Sub DropDownGoesToTheEditorServiceAndItsLinkStartsActivation()
        Dim Service As New RecordingEditorService
        ' The DropDown style hands its control to the editor service's DropDownControl instead of
        ' showing a window of its own.
        LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.DropDown, Service)
        Assert.IsType(Of ActivationDropDownControl)(Service.Shown)

        Dim Before As Integer = ActivateRuns()
        ' The link must both start Activate.exe and close the drop-down through CloseDropDown.
        ClickLink(Service.Shown, "Activate Now!")
        Assert.True(ActivateStartedSince(Before))
        Assert.True(Service.DropDownClosed)
    End Sub

    <Fact>
    Public Sub ModalWindowGoesToTheEditorServiceAndActivateNowCancels()
        Dim Service As New RecordingEditorService
        Dim Before As Integer = ActivateRuns()
        ' The recording ShowDialog clicks "Activate Now!" during this call. By the time the call
        ' returns, the dialog must hold Cancel, be disposed, and have started Activate.exe.
        LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.ModalWindow, Service)

        Dim Dialog As Form = Assert.IsType(Of ActivationModalDialog)(Service.Shown)
        Assert.Equal(DialogResult.Cancel, Dialog.DialogResult)
        Assert.True(Dialog.IsDisposed)
        Assert.True(ActivateStartedSince(Before))
    End Sub

    <Fact>
    Public Sub ApplicationShowsThePaintedDialogUntilCancelled()
        Dim Header As Bitmap = Nothing
        Dim Result As DialogResult = DialogResult.None
        ' The Application style shows the dialog itself and blocks until it closes. The checks
        ' therefore run from a Windows Forms timer, whose Tick fires on this thread inside the
        ' dialog's message loop, every 200 ms.
        Dim Closer As New Timer With {.Interval = 200}
        AddHandler Closer.Tick,
            Sub()
                Dim Dialog As ActivationModalDialog = Application.OpenForms.OfType(Of ActivationModalDialog).FirstOrDefault
                ' Ticks that come before the dialog exists or is visible do nothing and wait for
                ' the next one.
                If Dialog Is Nothing OrElse Not Dialog.Visible Then Return
                Closer.Stop()
                ' The dialog must hold exactly one Panel, the header, which is drawn into a bitmap
                ' before Cancel is clicked.
                Dim Panel As Panel = Dialog.Controls.OfType(Of Panel).Single
                Header = New Bitmap(Panel.Width, Panel.Height)
                Panel.DrawToBitmap(Header, New Rectangle(Point.Empty, Panel.Size))
                ClickLink(Dialog, "Cancel Activation")
                Result = Dialog.DialogResult
            End Sub
        Closer.Start()

        LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.Application, Nothing)
        Closer.Dispose()
        Assert.Equal(DialogResult.Cancel, Result)
        ' The header runs from red at its top left to dark red at its bottom right.
        Assert.InRange(Header.GetPixel(58, 2).R, 230, 255)
        Assert.InRange(Header.GetPixel(Header.Width - 2, Header.Height - 2).R, 130, 180)

        ' ResultOnly must leave no form open once it returns. The earlier dialog must also be
        ' closed by now for this assertion to hold.
        LicenseInfo.ShowNotActivatedWindow(LicenseInfo.WindowStyle.ResultOnly, Nothing)
        Assert.Empty(Application.OpenForms)
    End Sub
End Class
