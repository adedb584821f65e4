Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq
Imports Gestione_Letture

Public Class ImpostazioniUtenteTest

    ''' <summary>
    ''' The encrypted copy lives under the roaming application data folder; the tests read it back
    ''' to check what ImpostazioniUtente writes.
    ''' </summary>
    Private Shared ReadOnly FileCopia As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                               "Elrolix Calnonix", "Gestione Letture SII", "impostazioni.dat")
    ''' <summary>
    ''' Shared because xUnit builds a new instance for every test, while Attiva must run only once.
    ''' </summary>
    Private Shared attivata As Boolean

    ''' <summary>
    ''' This is the same Default object the program uses, so Save goes through whatever Attiva
    ''' hooked.
    ''' </summary>
    Private ReadOnly impostazioni As Gestione_Letture.My.MySettings = Gestione_Letture.My.MySettings.Default

    Public Sub New()
        If Not attivata Then ImpostazioniUtente.Attiva()
        attivata = True
    End Sub

    Private Shared Function LeggiCopia() As XElement
        ' Decrypts with DPAPI for the current user and a fixed UTF-8 entropy string; the plain
        ' text is XML with valore elements named by their nome attribute.
        Dim chiaro As Byte() = ProtectedData.Unprotect(File.ReadAllBytes(FileCopia), Encoding.UTF8.GetBytes("Gestione Letture SII - impostazioni"),
                                                       DataProtectionScope.CurrentUser)
        Return XElement.Parse(Encoding.UTF8.GetString(chiaro))
    End Function

    <Fact>
    Public Sub IlSalvataggioScriveLaCopiaCifrataSenzaIndicatore()
        impostazioni.Link_gas = "http://127.0.0.1:8080/letture/"
        impostazioni.Token_power = "segreto-power"
        impostazioni.Save()

        ' The raw file must not show the token in clear text.
        Assert.DoesNotContain("segreto-power", Encoding.UTF8.GetString(File.ReadAllBytes(FileCopia)))
        Dim valori = LeggiCopia().Elements("valore").ToDictionary(Function(v) v.Attribute("nome").Value, Function(v) v.Value)
        Assert.Equal("http://127.0.0.1:8080/letture/", valori("Link_gas"))
        Assert.Equal("segreto-power", valori("Token_power"))
        ' The flag that asks for recovery is not itself written to the copy.
        Assert.False(valori.ContainsKey("ImpostazioniDaRecuperare"))
    End Sub

    <Fact>
    Public Sub ConIndicatoreRipristinaDallaCopiaEAzzeraIndicatore()
        impostazioni.Modalita_gas = "WebDav"
        impostazioni.Utente_gas = "mario"
        impostazioni.Save()
        ' These changes exist only in memory, so recovery must bring back the values saved just
        ' before.
        impostazioni.Modalita_gas = "Locale"
        impostazioni.Utente_gas = "altro"
        impostazioni.ImpostazioniDaRecuperare = True

        ImpostazioniUtente.RecuperaSeNecessario()

        Assert.Equal("WebDav", impostazioni.Modalita_gas)
        Assert.Equal("mario", impostazioni.Utente_gas)
        Assert.False(impostazioni.ImpostazioniDaRecuperare)
    End Sub

    <Fact>
    Public Sub SenzaCopiaLeggibileRipiegaSuUpgradeEAzzeraIndicatore()
        ' Two failures are tried: a missing copy and three bytes that cannot be decrypted; in
        ' both, the value saved normally must survive.
        For Each guasto As Action In {Sub() File.Delete(FileCopia), Sub() File.WriteAllBytes(FileCopia, {1, 2, 3})}
            impostazioni.Utente_power = "luigi"
            impostazioni.ImpostazioniDaRecuperare = True
            impostazioni.Save()
            guasto()

            ImpostazioniUtente.RecuperaSeNecessario()

            Assert.Equal("luigi", impostazioni.Utente_power)
            Assert.False(impostazioni.ImpostazioniDaRecuperare)
            ' Il salvataggio che azzera l'indicatore riscrive anche la copia.
            Assert.Equal("luigi", LeggiCopia().Elements("valore").Single(Function(v) v.Attribute("nome").Value = "Utente_power").Value)
        Next
    End Sub

    ''' <summary>
    ''' Il programma avviato senza il proprio file delle impostazioni utente apre la finestra e
    ''' riprende i valori dalla copia cifrata, salvandoli.
    ''' </summary>
    <Fact>
    Public Sub LAvvioRipristinaLeImpostazioniDallaCopia()
        impostazioni.Link_gas = "http://127.0.0.1:8080/letture/"
        impostazioni.Utente_gas = "mario"
        impostazioni.Save()
        Dim cartellaUtente As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Elrolix Calnonix")
        ' Deleting the local settings folder leaves the program without its user.config, so only
        ' the encrypted copy can supply the values.
        If Directory.Exists(cartellaUtente) Then Directory.Delete(cartellaUtente, True)

        ' Runs the program's own assembly as a separate process under mono, so its Startup handler
        ' runs.
        Dim programma As Process = Process.Start(New ProcessStartInfo("mono", $"""{GetType(frmPrincipale).Assembly.Location}""") With {.UseShellExecute = False})
        Try
            ' Success means a user.config somewhere under the folder contains the restored user
            ' name.
            Dim salvato = Function() Directory.Exists(cartellaUtente) AndAlso
                                     Directory.GetFiles(cartellaUtente, "user.config", SearchOption.AllDirectories).Any(Function(f) File.ReadAllText(f).Contains("mario"))
            Attendi(salvato, "le impostazioni ripristinate dal programma")
            ' Two more seconds check that the program keeps running with its main window instead
            ' of exiting after the restore.
            Threading.Thread.Sleep(2000)
            Assert.False(programma.HasExited, "il programma si è chiuso invece di mostrare la finestra principale")
        Finally
            Ferma(programma)
        End Try
    End Sub
End Class
