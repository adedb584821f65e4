Imports System.Security.Cryptography
Imports Gestione_Letture

''' <summary>
''' Un server HTTP statico (python3) sulla porta che App.config dà come UrlAggiornamenti, con la
''' cartella gestione-letture/download e un file che fa da MSI.
''' </summary>
Public Class ServerAggiornamenti
    Implements IDisposable

    ''' <summary>
    ''' The port 18765 appears both here and in the server arguments below, and per the class
    ''' summary it must match the update URL in App.config, so all three change together.
    ''' </summary>
    Public Const Indirizzo As String = "http://127.0.0.1:18765/gestione-letture/download/"
    ''' <summary>
    ''' Each fixture gets a unique temporary folder, so runs share no files; Dispose deletes it.
    ''' </summary>
    Public ReadOnly Radice As String = Path.Combine(Path.GetTempPath(), "aggiornamenti-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Download As String = Path.Combine(Radice, "gestione-letture", "download")
    ''' <summary>
    ''' 5000 bytes cycling from 0 to 250; Pubblica's default size and the size case in the download
    ''' test rely on this length.
    ''' </summary>
    Public ReadOnly Msi As Byte() = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 251)).ToArray()
    Private ReadOnly python As Process

    Public Sub New()
        Directory.CreateDirectory(Download)
        File.WriteAllBytes(Path.Combine(Download, "GestioneLetture-1.2.0.msi"), Msi)
        ' AvviaServer returns only once the server accepts TCP connections, so tests can request
        ' latest.json right away.
        python = AvviaServer("python3", $"-m http.server 18765 --bind 127.0.0.1 --directory ""{Radice}""", 18765)
    End Sub

    ''' <summary>
    ''' Lowercase hex SHA-256 of Msi with the dashes removed, so "AB-CD" from BitConverter becomes
    ''' "abcd"; Pubblica uses it as the default hash.
    ''' </summary>
    Public ReadOnly Property Impronta As String
        Get
            Using algoritmo As SHA256 = SHA256.Create()
                Return BitConverter.ToString(algoritmo.ComputeHash(Msi)).Replace("-", "").ToLowerInvariant()
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Writes the latest.json the program reads; each optional parameter lets a test break one
    ''' field: a URL outside the allowed prefix, a wrong size or a wrong hash.
    ''' </summary>
    Public Sub Pubblica(versione As String, Optional url As String = Indirizzo & "GestioneLetture-1.2.0.msi",
                        Optional dimensione As Long = 5000, Optional sha256 As String = Nothing)
        ' The doubled braces are literal JSON braces in the interpolated string; a Nothing sha256
        ' falls back to the real hash.
        File.WriteAllText(Path.Combine(Download, "latest.json"),
                          $"{{""version"": ""{versione}"", ""date"": ""2026-12-01"", ""url"": ""{url}"", ""sha256"": ""{If(sha256, Impronta)}"", ""size"": {dimensione}, ""notes"": [""Nuove letture"", ""Correzioni""]}}")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ferma(python)
        ' The process is stopped first, then the folder it serves is deleted.
        Directory.Delete(Radice, True)
    End Sub
End Class

''' <summary>
''' The class fixture shares one server across these tests; each test rewrites latest.json before
''' checking, so the order of the tests does not matter.
''' </summary>
Public Class AggiornamentiTest
    Implements IClassFixture(Of ServerAggiornamenti)

    Private ReadOnly server As ServerAggiornamenti

    Public Sub New(server As ServerAggiornamenti)
        Me.server = server
    End Sub

    Private Shared Function Verifica() As InfoAggiornamento
        ' Blocks on the async check with a 10 second limit, so the tests stay synchronous.
        Return Aggiornamenti.VerificaAsync(TimeSpan.FromSeconds(10)).GetAwaiter().GetResult()
    End Function

    <Fact>
    Public Sub VerificaDiceSeCeUnaVersionePiuRecente()
        ' This confirms the program is pointed at this local server before anything is published.
        Assert.StartsWith(ServerAggiornamenti.Indirizzo, Aggiornamenti.UrlLatest)
        server.Pubblica("1.2.0")
        Dim info As InfoAggiornamento = Verifica()
        Assert.Equal("1.2.0", info.Versione)
        Assert.Equal(5000, info.Dimensione)
        Assert.Equal({"Nuove letture", "Correzioni"}, info.Novita)

        ' Publishing the running version itself must give Nothing, because an equal version is not
        ' an update.
        server.Pubblica(Aggiornamenti.VersioneCorrente().ToString())
        Assert.Null(Verifica())
    End Sub

    <Fact>
    Public Sub VerificaRifiutaIndirizzoFuoriPrefissoEVersioneNonValida()
        server.Pubblica("1.2.0", url:="http://127.0.0.1:18765/altrove/GestioneLetture-1.2.0.msi")
        ' Only the message fragment tells which check rejected the data, since both cases throw
        ' the same exception type.
        Assert.Contains("non ammesso", Assert.Throws(Of InvalidDataException)(Function() Verifica()).Message)
        server.Pubblica("uno.due")
        Assert.Contains("non valida", Assert.Throws(Of InvalidDataException)(Function() Verifica()).Message)
    End Sub

    <Fact>
    Public Sub ScaricaScartaDimensioneImprontaEFirmaNonValide()
        Dim casi As New Dictionary(Of String, Action) From {
            {"dimensione 5000 byte invece di 4999", Sub() server.Pubblica("1.2.0", dimensione:=4999)},
            {"impronta SHA-256", Sub() server.Pubblica("1.2.0", sha256:=New String("0"c, 64))},
            {"firma digitale non valida (codice 0x800B0100)", Sub() server.Pubblica("1.2.0")}}
        ' Each case publishes its own latest.json, then the check must succeed and the download
        ' must fail with the expected fragment; the third case has the right size and hash, so
        ' only the signature check can reject it.
        For Each caso In casi
            caso.Value.Invoke()
            Dim info As InfoAggiornamento = Verifica()
            Dim errore = Assert.Throws(Of InvalidDataException)(Function() Aggiornamenti.ScaricaEVerificaAsync(info).GetAwaiter().GetResult())
            Assert.Contains(caso.Key, errore.Message)
            ' After every rejection the installer must not be left in the temporary update folder.
            Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), "Gestione_Letture_aggiornamento", "GestioneLetture-1.2.0.msi")))
        Next
    End Sub

    ''' <summary>
    ''' Lo script attende la chiusura del processo che lo ha avviato (qui quello dei test) per al
    ''' massimo 60 secondi, poi installa con msiexec (stubs/msiexec.exe) e annota l'esito.
    ''' </summary>
    <Fact>
    Public Sub AvviaInstallazioneScriveLoScriptELoEsegueConPowerShell()
        Dim cartella As String = Path.Combine(Path.GetTempPath(), "installa-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(cartella)
        Dim msi As String = Path.Combine(cartella, "GestioneLetture-1.2.0.msi")
        File.WriteAllBytes(msi, server.Msi)
        Dim registroMsiexec As String = Path.Combine(Path.GetTempPath(), "msiexec.log")
        ' Deleting the old log means the assertion below reads only what this run wrote.
        File.Delete(registroMsiexec)

        Aggiornamenti.AvviaInstallazione(msi, "1.2.0")

        ' The script is written to the installer's folder.
        Assert.True(File.Exists(Path.Combine(cartella, "installa_aggiornamento.ps1")))
        Dim registro As String = Path.Combine(cartella, "aggiornamento.log")
        ' 120 seconds leaves room for the script's wait of up to 60 seconds for this test process
        ' to exit.
        Attendi(Function() File.Exists(registro) AndAlso File.ReadAllText(registro).Contains("Versione 1.2.0 installata correttamente"),
                "l'esito dell'installazione in aggiornamento.log", 120)
        Assert.Contains($"Installazione della versione 1.2.0 avviata: {msi}", File.ReadAllText(registro))
        ' The arguments msiexec received must start with the install, passive and no-restart
        ' switches, followed by TARGETDIR.
        Assert.StartsWith($"/i {msi} /passive /norestart TARGETDIR=", File.ReadAllText(registroMsiexec))
    End Sub
End Class
