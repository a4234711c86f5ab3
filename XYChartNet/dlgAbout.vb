' The about box that ShowAboutBox opens: the edition in Label1 and an OK button that closes it.
Public Class dlgAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New Label
    Friend WithEvents OK_Button As New Button

    Public Sub New()
        Me.Text = "About XYChartNet"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 90)
        Label1.SetBounds(12, 12, 236, 30)
        OK_Button.SetBounds(173, 55, 75, 23)
        OK_Button.Text = "OK"
        OK_Button.DialogResult = DialogResult.OK
        Me.AcceptButton = OK_Button
        Me.Controls.Add(Label1)
        Me.Controls.Add(OK_Button)
    End Sub

End Class

' The about box of the trial edition.
Public Class dlgAboutTrial
    Inherits dlgAbout

End Class
