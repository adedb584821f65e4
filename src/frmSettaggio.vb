''' <summary>
''' Edits two parallel groups of connection settings, gas and power, each with a mode, link, user
''' and token, kept in My.Settings. Loading fills both mode lists with the Locale and WebDav
''' constants and selects WebDav only when the stored value equals it exactly, so an empty or
''' unknown value shows as Locale; that selection is also what guarantees SelectedItem is set when
''' saving. Saving stores the mode text, trims link and user but keeps the token as typed, persists
''' with My.Settings.Save and closes with OK. Cancel closes without writing anything, and the
''' checkbox toggles masking of both token boxes together.
''' </summary>
Public Class frmSettaggio
    Private Const MODALITA_LOCALE As String = "Locale"
    Friend Const MODALITA_WEBDAV As String = "WebDav"

    Private Sub frmSettaggio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbModalitaGas.Items.Clear()
        cmbModalitaGas.Items.Add(MODALITA_LOCALE)
        cmbModalitaGas.Items.Add(MODALITA_WEBDAV)
        cmbModalitaPower.Items.Clear()
        cmbModalitaPower.Items.Add(MODALITA_LOCALE)
        cmbModalitaPower.Items.Add(MODALITA_WEBDAV)

        cmbModalitaGas.SelectedItem = If(My.Settings.Modalita_gas = MODALITA_WEBDAV, MODALITA_WEBDAV, MODALITA_LOCALE)
        cmbModalitaPower.SelectedItem = If(My.Settings.Modalita_power = MODALITA_WEBDAV, MODALITA_WEBDAV, MODALITA_LOCALE)

        txtLinkGas.Text = My.Settings.Link_gas
        txtUtenteGas.Text = My.Settings.Utente_gas
        txtTokenGas.Text = My.Settings.Token_gas

        txtLinkPower.Text = My.Settings.Link_power
        txtUtentePower.Text = My.Settings.Utente_power
        txtTokenPower.Text = My.Settings.Token_power
    End Sub

    Private Sub chkMostra_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostra.CheckedChanged
        txtTokenGas.UseSystemPasswordChar = Not chkMostra.Checked
        txtTokenPower.UseSystemPasswordChar = Not chkMostra.Checked
    End Sub

    Private Sub btnSalva_Click(sender As Object, e As EventArgs) Handles btnSalva.Click
        My.Settings.Modalita_gas = cmbModalitaGas.SelectedItem.ToString()
        My.Settings.Link_gas = txtLinkGas.Text.Trim()
        My.Settings.Utente_gas = txtUtenteGas.Text.Trim()
        My.Settings.Token_gas = txtTokenGas.Text

        My.Settings.Modalita_power = cmbModalitaPower.SelectedItem.ToString()
        My.Settings.Link_power = txtLinkPower.Text.Trim()
        My.Settings.Utente_power = txtUtentePower.Text.Trim()
        My.Settings.Token_power = txtTokenPower.Text

        My.Settings.Save()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
