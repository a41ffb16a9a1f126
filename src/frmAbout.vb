''' <summary>
''' The About box: the program's title, version, copyright and description.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim about_text As New Label
        Dim b_ok As New Button

        Text = "About " & My.Application.Info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 150)

        about_text.Name = "about_text"
        about_text.SetBounds(12, 12, 336, 90)
        about_text.Text = My.Application.Info.Title & vbCrLf &
                          "Version " & My.Application.Info.Version.ToString & vbCrLf &
                          My.Application.Info.Copyright & vbCrLf & vbCrLf &
                          My.Application.Info.Description

        b_ok.Text = "OK"
        b_ok.SetBounds(273, 115, 75, 23)
        ' Setting DialogResult makes the button close the dialog when it is shown with ShowDialog,
        ' and AcceptButton makes Enter do the same.
        b_ok.DialogResult = DialogResult.OK
        AcceptButton = b_ok

        Controls.Add(about_text)
        Controls.Add(b_ok)
    End Sub

End Class
