''' <summary>A modal dialog that displays information about a non licensed state.</summary>
''' <remarks>Is filled with a link to open <see cref="ActivationClient"/>.</remarks>
Partial Public Class ActivationModalDialog

    ''' <summary>Handles the <see cref="LinkLabel.LinkClicked"/> event of the lnkCancel control.</summary>
    ''' <remarks>Closes the dialog.</remarks>
    Private Sub lnkCancel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCancel.LinkClicked
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ActivationModalDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
    End Sub

    ''' <summary>Handles the <see cref="LinkLabel.LinkClicked"/> event of the lnkActivate control.</summary>
    ''' <remarks>Activates the <see cref="ActivationClient"/></remarks>
    Private Sub lnkActivate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkActivate.LinkClicked
        Licensing.LicenseInfo.StartActivationClient()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>Handles the Paint event of the Panel1 control.  Draws a red to dark red gradient from the top to the bottom.</summary>
    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

        e.Graphics.FillRectangle( _
            (New System.Drawing.Drawing2D.LinearGradientBrush( _
                New Point(0, 0), _
                New Point(Panel1.Width, Panel1.Height), _
                Color.Red, _
                Color.DarkRed)), _
            New Rectangle(0, 0, Panel1.Width, Panel1.Height))
    End Sub
End Class
