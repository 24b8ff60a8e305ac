''' <summary>
''' Builds a fixed-size about dialog entirely in code. It fills one label from the application's
''' assembly information and adds a single OK button that closes the dialog.
''' </summary>
Public NotInheritable Class AboutBox
    Inherits Form

    Friend WithEvents lblInfo As Label
    Friend WithEvents btnOK As Button

    Public Sub New()
        Dim info = My.Application.Info
        Me.Text = "Acerca de " & info.Title
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(440, 200)

        lblInfo = New Label()
        lblInfo.Location = New Point(12, 12)
        lblInfo.Size = New Size(416, 140)
        ' Version.ToString() prints all four version parts, for example 1.2.0.0. The blank line
        ' separates the description from the other fields.
        lblInfo.Text = info.ProductName & vbCrLf &
            "Versión " & info.Version.ToString() & vbCrLf &
            info.Copyright & vbCrLf &
            info.CompanyName & vbCrLf & vbCrLf &
            info.Description

        btnOK = New Button()
        btnOK.Text = "&Aceptar"
        btnOK.DialogResult = DialogResult.OK
        btnOK.Location = New Point(343, 162)

        Me.Controls.Add(lblInfo)
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK
        ' Using the same button for accept and cancel makes both Enter and Escape close the dialog
        ' with DialogResult.OK.
        Me.CancelButton = btnOK
    End Sub
End Class
