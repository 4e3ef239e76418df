''' <summary>
''' Settings dialog whose OK handler checks the entered hour before saving user settings.
''' </summary>
Public Class frmSettings

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click

        ' AndAlso short-circuits, so CInt runs only on valid integer text; "0" and "24" fail the
        ' range.
        If Not(Syvoza.slTools.cTools.IsInteger(txtHeure.Text) AndAlso CInt(txtHeure.Text) < 24 AndAlso CInt(txtHeure.Text)>0) Then

            Syvoza.slTools.SyvozaMessage.Show("L'heure saisie est invalide. Elle doit être un entier entre 1 et 23", "Erreur de saisie")
            ' A None result keeps the modal dialog open for correction.
            Me.DialogResult = DialogResult.None

        End If
        'Save user settings
        My.Settings.Save()
    End Sub


End Class
