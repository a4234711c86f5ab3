''' <summary>
''' Dialog that returns OK or Cancel. Its public CheckBox, ComboBox and Label arrays are left unset
''' here, so any code that uses them must fill them first.
''' </summary>
Public Class FormCheck

    Public Check() As CheckBox
    Public Combo() As ComboBox
    Public Lab() As Label

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
