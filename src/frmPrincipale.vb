Imports System.IO

''' <summary>
''' The main window: it lists or downloads the remote folder through a WebDAV client built from the
''' chosen supply's saved settings, and it checks for updates, then downloads and launches them.
''' </summary>
Public Class frmPrincipale
    ''' <summary>
    ''' These two strings are both the combo box items and the values CreaClient compares against,
    ''' so they must stay identical; the WebDAV test selects "GAS" by this literal.
    ''' </summary>
    Private Const FORNITURA_GAS As String = "GAS"
    Private Const FORNITURA_POWER As String = "POWER"

    Private Sub frmPrincipale_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbFornitura.Items.Clear()
        cmbFornitura.Items.Add(FORNITURA_GAS)
        cmbFornitura.Items.Add(FORNITURA_POWER)
        ' Selecting GAS at load gives CreaClient an item to call ToString on, as long as the list
        ' is not changed elsewhere.
        cmbFornitura.SelectedItem = FORNITURA_GAS
    End Sub

    Private Sub btnSettaggio_Click(sender As Object, e As EventArgs) Handles btnSettaggio.Click
        Using frm As New frmSettaggio()
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Il client WebDAV della fornitura scelta, con link, utente e token salvati in Settaggio;
    ''' Nothing, dopo averlo detto, se la fornitura non è in modalità WebDav.
    ''' </summary>
    Private Function CreaClient() As WebDavClient
        ' Any selection other than GAS is treated as POWER.
        Dim gas As Boolean = cmbFornitura.SelectedItem.ToString() = FORNITURA_GAS
        ' Come in frmSettaggio, ogni modalità diversa da WebDav vale Locale.
        If If(gas, My.Settings.Modalita_gas, My.Settings.Modalita_power) <> frmSettaggio.MODALITA_WEBDAV Then
            MessageBox.Show($"La fornitura {cmbFornitura.SelectedItem} è impostata su Locale.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If
        ' Settings are read again on every click, so values saved in frmSettaggio apply to the
        ' next request without reopening this window.
        If gas Then Return New WebDavClient(My.Settings.Link_gas, My.Settings.Utente_gas, My.Settings.Token_gas)
        Return New WebDavClient(My.Settings.Link_power, My.Settings.Utente_power, My.Settings.Token_power)
    End Function

    Private Sub btnElenca_Click(sender As Object, e As EventArgs) Handles btnElenca.Click
        Try
            ' Using accepts a Nothing client: Dispose is skipped, and the early Return leaves the
            ' list as it was.
            Using client As WebDavClient = CreaClient()
                If client Is Nothing Then Return
                Dim voci As List(Of VoceWebDav) = client.ListaContenuto(txtCartellaRemota.Text)
                ' The list is cleared only after the listing succeeds, so a failed request keeps
                ' the previous content.
                lstVoci.Items.Clear()
                For Each voce As VoceWebDav In voci
                    ' Example: a folder "2026" shows as "2026 [cartella]", while a file with a
                    ' modification time shows its name, two spaces and the time as dd/MM/yyyy
                    ' HH:mm:ss.
                    lstVoci.Items.Add(voce.Nome & If(voce.IsCartella, " [cartella]", "") & _
                                      If(voce.UltimaModifica.HasValue, "  " & voce.UltimaModifica.Value.ToString("dd/MM/yyyy HH:mm:ss"), ""))
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnScarica_Click(sender As Object, e As EventArgs) Handles btnScarica.Click
        Try
            Using client As WebDavClient = CreaClient()
                If client Is Nothing Then Return
                ' Here the list is cleared before downloading, so after an error it shows only the
                ' files fetched before the failure.
                lstVoci.Items.Clear()
                For Each voce As VoceWebDav In client.ListaContenutoRicorsivo(txtCartellaRemota.Text)
                    If voce.IsCartella Then Continue For
                    ' PercorsoRelativo è relativo alla cartella remota: lo stesso percorso si ricrea sotto quella locale.
                    Dim locale As String = Path.Combine(txtCartellaLocale.Text, voce.PercorsoRelativo.Replace("/"c, Path.DirectorySeparatorChar))
                    ' Folder entries are skipped above, so each file's parent folders are created
                    ' here.
                    Directory.CreateDirectory(Path.GetDirectoryName(locale))
                    ' The remote modification time is passed along, and the WebDAV test checks
                    ' that the downloaded file keeps it.
                    client.DownloadFile(txtCartellaRemota.Text & "/" & voce.PercorsoRelativo, locale, voce.UltimaModifica)
                    lstVoci.Items.Add(voce.PercorsoRelativo)
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub btnAggiornamenti_Click(sender As Object, e As EventArgs) Handles btnAggiornamenti.Click
        Try
            ' A Nothing result means there is no newer version; the check is given 30 seconds.
            Dim info As InfoAggiornamento = Await Aggiornamenti.VerificaAsync(TimeSpan.FromSeconds(30))
            If info Is Nothing Then
                MessageBox.Show($"Il programma è aggiornato (versione {Aggiornamenti.VersioneCorrente()}).", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim domanda As String = $"È disponibile la versione {info.Versione} del {info.Data}." & vbCrLf & vbCrLf & _
                                    "Novità:" & vbCrLf & String.Join(vbCrLf, info.Novita.Select(Function(n) "- " & n)) & vbCrLf & vbCrLf & _
                                    "Scaricarla e installarla ora?"
            If MessageBox.Show(domanda, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' Returns the local path of the downloaded installer; the tests show it throws
            ' InvalidDataException when the size, the hash or the signature does not match.
            Dim msi As String = Await Aggiornamenti.ScaricaEVerificaAsync(info)
            Aggiornamenti.AvviaInstallazione(msi, info.Versione)
            ' Lo script di installazione attende che il programma si chiuda.
            Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
