Imports System.Windows.Forms
Imports Gestione_Letture

''' <summary>
''' Each test opens frmSettaggio over the settings the constructor writes and checks what the form
''' shows, saves or discards.
''' </summary>
Public Class frmSettaggioTest

    ''' <summary>
    ''' Default is shared, so one test's changes stay in memory for the next; that is why the
    ''' constructor resets all eight values.
    ''' </summary>
    Private ReadOnly impostazioni As Gestione_Letture.My.MySettings = Gestione_Letture.My.MySettings.Default

    Public Sub New()
        impostazioni.Modalita_gas = "WebDav"
        impostazioni.Link_gas = "http://127.0.0.1:8080/letture/"
        impostazioni.Utente_gas = "mario"
        impostazioni.Token_gas = "token-gas"
        ' This value is neither WebDav nor Locale, so the Load test can check that the form shows
        ' it as Locale.
        impostazioni.Modalita_power = "Altro"
        impostazioni.Link_power = "http://127.0.0.1:8080/power/"
        impostazioni.Utente_power = "luigi"
        impostazioni.Token_power = "token-power"
    End Sub

    Private Shared Function Apri() As frmSettaggio
        Dim frm As New frmSettaggio()
        ' Show runs the Load handler, which fills the controls from the settings.
        frm.Show()
        Return frm
    End Function

    <Fact>
    Public Sub LoadMostraIValoriSalvatiELocaleSeNonWebDav()
        Using frm As frmSettaggio = Apri()
            Assert.Equal("WebDav", frm.cmbModalitaGas.SelectedItem)
            Assert.Equal("http://127.0.0.1:8080/letture/", frm.txtLinkGas.Text)
            Assert.Equal("mario", frm.txtUtenteGas.Text)
            Assert.Equal("token-gas", frm.txtTokenGas.Text)
            Assert.Equal("Locale", frm.cmbModalitaPower.SelectedItem)
            Assert.Equal("http://127.0.0.1:8080/power/", frm.txtLinkPower.Text)
            Assert.Equal("luigi", frm.txtUtentePower.Text)
            Assert.Equal("token-power", frm.txtTokenPower.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SalvaMemorizzaLinkEUtenteSenzaSpaziEIlTokenComeScritto()
        Dim frm As frmSettaggio = Apri()
        frm.cmbModalitaPower.SelectedItem = "WebDav"
        frm.txtLinkPower.Text = "  http://127.0.0.1:9090/power/  "
        frm.txtUtentePower.Text = " anna "
        frm.txtTokenPower.Text = " t0k "

        frm.btnSalva.PerformClick()

        Assert.Equal(DialogResult.OK, frm.DialogResult)
        ' The token keeps its spaces, unlike the link and the user, which the form saves trimmed.
        Assert.Equal(" t0k ", impostazioni.Token_power)
        ' Ricaricati dal file, i valori mostrano che Salva li ha scritti.
        impostazioni.Reload()
        Assert.Equal("WebDav", impostazioni.Modalita_power)
        Assert.Equal("http://127.0.0.1:9090/power/", impostazioni.Link_power)
        Assert.Equal("anna", impostazioni.Utente_power)
        ' The GAS user was not edited, so it keeps the value the constructor set.
        Assert.Equal("mario", impostazioni.Utente_gas)
    End Sub

    <Fact>
    Public Sub AnnullaNonMemorizzaNulla()
        Dim frm As frmSettaggio = Apri()
        frm.cmbModalitaGas.SelectedItem = "Locale"
        frm.txtLinkGas.Text = "http://altro/"
        frm.txtTokenPower.Text = "altro"

        frm.btnAnnulla.PerformClick()

        ' Annulla sets Cancel and leaves every setting as the constructor wrote it, including the
        ' fields edited on the form.
        Assert.Equal(DialogResult.Cancel, frm.DialogResult)
        Assert.Equal("WebDav", impostazioni.Modalita_gas)
        Assert.Equal("http://127.0.0.1:8080/letture/", impostazioni.Link_gas)
        Assert.Equal("token-power", impostazioni.Token_power)
    End Sub

    <Fact>
    Public Sub MostraTokenSmascheraEMascheraEntrambiIToken()
        Using frm As frmSettaggio = Apri()
            ' One checkbox controls the masking of both token boxes.
            frm.chkMostra.Checked = True
            Assert.False(frm.txtTokenGas.UseSystemPasswordChar)
            Assert.False(frm.txtTokenPower.UseSystemPasswordChar)
            frm.chkMostra.Checked = False
            Assert.True(frm.txtTokenGas.UseSystemPasswordChar)
            Assert.True(frm.txtTokenPower.UseSystemPasswordChar)
        End Using
    End Sub
End Class
