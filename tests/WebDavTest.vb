Imports Gestione_Letture

''' <summary>Un vero server WebDAV (rclone) su una porta di loopback, con una cartella letture di prova.</summary>
Public Class ServerWebDav
    Implements IDisposable

    Public Const Utente As String = "mario"
    Public Const Password As String = "segreta"
    Public ReadOnly Radice As String = Path.Combine(Path.GetTempPath(), "webdav-" & Guid.NewGuid().ToString("N"))
    ''' <summary>I file della cartella letture, con il loro contenuto e la loro ora di modifica.</summary>
    Public ReadOnly Files As New Dictionary(Of String, DateTime) From {
        {"a.csv", New DateTime(2026, 3, 1, 8, 30, 15, DateTimeKind.Utc)},
        {"2026/b c.csv", New DateTime(2026, 4, 2, 9, 31, 16, DateTimeKind.Utc)},
        {"2026/c.csv", New DateTime(2026, 5, 3, 10, 32, 17, DateTimeKind.Utc)}}
    Public ReadOnly Link As String
    Private ReadOnly rclone As Process

    Public Sub New()
        For Each file In Files
            Dim percorso As String = Path.Combine(Radice, "letture", file.Key)
            Directory.CreateDirectory(Path.GetDirectoryName(percorso))
            IO.File.WriteAllText(percorso, "lettura " & file.Key)
            ' Fixed times let the download test compare each local file's time with these values.
            IO.File.SetLastWriteTimeUtc(percorso, file.Value)
        Next
        ' Each fixture gets a fresh free port, and Link points at the letture folder under the
        ' served root.
        Dim porta As Integer = PortaLibera()
        Link = $"http://127.0.0.1:{porta}/letture/"
        ' The server requires Utente and Password, so a client with another password gets a 401.
        rclone = AvviaServer("rclone", $"serve webdav ""{Radice}"" --addr 127.0.0.1:{porta} --user {Utente} --pass {Password}", porta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ferma(rclone)
        Directory.Delete(Radice, True)
    End Sub
End Class

Public Class WebDavTest
    Implements IClassFixture(Of ServerWebDav)

    Private ReadOnly server As ServerWebDav

    Public Sub New(server As ServerWebDav)
        Me.server = server
    End Sub

    <Fact>
    Public Sub ElencaEScaricaDallaFinestraPrincipale()
        ' The GAS settings are changed in memory only, without Save, since CreaClient reads
        ' My.Settings on each click.
        Dim impostazioni = Gestione_Letture.My.MySettings.Default
        impostazioni.Modalita_gas = "WebDav"
        impostazioni.Link_gas = server.Link
        impostazioni.Utente_gas = ServerWebDav.Utente
        impostazioni.Token_gas = ServerWebDav.Password
        Dim locale As String = Path.Combine(Path.GetTempPath(), "scaricati-" & Guid.NewGuid().ToString("N"))

        Using frm As New frmPrincipale()
            frm.Show()
            ' Choosing GAS makes CreaClient use the settings written above.
            frm.cmbFornitura.SelectedItem = "GAS"
            frm.btnElenca.PerformClick()
            Dim voci As String() = frm.lstVoci.Items.Cast(Of String)().OrderBy(Function(v) v).ToArray()
            ' The root listing is not recursive, so it shows only the 2026 folder and a.csv; once
            ' sorted, "2026 [cartella]" comes first.
            Assert.Equal(2, voci.Length)
            Assert.StartsWith("2026 [cartella]", voci(0))
            Assert.StartsWith("a.csv", voci(1))

            frm.txtCartellaLocale.Text = locale
            frm.btnScarica.PerformClick()
            ' The download lists each file's relative path and skips folders, so the list equals
            ' the fixture's keys.
            Assert.Equal(server.Files.Keys.OrderBy(Function(f) f), frm.lstVoci.Items.Cast(Of String)().OrderBy(Function(f) f))
        End Using
        For Each file In server.Files
            Dim scaricato As String = Path.Combine(locale, file.Key)
            Assert.Equal("lettura " & file.Key, IO.File.ReadAllText(scaricato))
            ' Comparing in UTC with the fixture times shows that the remote modification time was
            ' applied to each file.
            Assert.Equal(file.Value, IO.File.GetLastWriteTimeUtc(scaricato))
        Next
    End Sub

    <Fact>
    Public Sub ListaRicorsivaDaPercorsiRelativiETipi()
        Using client As New WebDavClient(server.Link, ServerWebDav.Utente, ServerWebDav.Password)
            ' An empty path lists from the link's root; sorting by relative path gives a stable
            ' order to compare.
            Dim voci = client.ListaContenutoRicorsivo("").OrderBy(Function(v) v.PercorsoRelativo).ToList()
            Assert.Equal({"2026", "2026/b c.csv", "2026/c.csv", "a.csv"}, voci.Select(Function(v) v.PercorsoRelativo))
            Assert.Equal({True, False, False, False}, voci.Select(Function(v) v.IsCartella))
            ' Nome is the last segment only, spaces included, while PercorsoRelativo keeps the
            ' folder.
            Assert.Equal("b c.csv", voci(1).Nome)

            ' Relative paths from a subfolder listing start at that subfolder, not at the link.
            Dim sottocartella = client.ListaContenuto("2026").Select(Function(v) v.PercorsoRelativo).OrderBy(Function(p) p)
            Assert.Equal({"b c.csv", "c.csv"}, sottocartella)
        End Using
    End Sub

    <Fact>
    Public Sub CartellaMancanteETokenErratoFalliscono()
        Using client As New WebDavClient(server.Link, ServerWebDav.Utente, ServerWebDav.Password)
            ' The exception message carries the HTTP status code.
            Assert.Contains("404", Assert.ThrowsAny(Of Exception)(Function() client.ListaContenuto("manca")).Message)
        End Using
        Using client As New WebDavClient(server.Link, ServerWebDav.Utente, "sbagliata")
            ' Timing the call shows the 401 is raised without any retry delay.
            Dim cronometro As Stopwatch = Stopwatch.StartNew()
            Dim errore As Exception = Assert.ThrowsAny(Of Exception)(Function() client.ListaContenuto(""))
            Assert.Contains("401", errore.Message)
            ' Un 4xx non viene ritentato, e il nuovo tentativo attenderebbe un secondo.
            Assert.True(cronometro.Elapsed < TimeSpan.FromSeconds(1), "errore non immediato")
        End Using
    End Sub
End Class
