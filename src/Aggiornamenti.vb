Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Script.Serialization

''' <summary>
''' Controllo e scarico degli aggiornamenti: l'app va a prendere il manifesto
''' latest.json sul server e ne scarica il MSI.
''' Il file scaricato viene accettato solo se dimensione e hash corrispondono,
''' se la firma digitale è valida e se l'editore firmatario è quello atteso:
''' altrimenti viene scartato.
''' </summary>
Public Module Aggiornamenti

    Private Const Editore As String = "ELROLIX CALNONIX"
    Private ReadOnly PrefissoAmmesso As String = If(Configuration.ConfigurationManager.AppSettings("UrlAggiornamenti"), "https://aggiornamenti.example/gestione-letture/download/")
    Public ReadOnly UrlLatest As String = PrefissoAmmesso & "latest.json"

    Private ReadOnly GenericVerifyV2 As New Guid("00AAC56B-CD44-11d0-8CC2-00C04FC295EE")

    ''' <summary>La versione dell'applicazione in esecuzione (quella compilata).</summary>
    Public Function VersioneCorrente() As Version
        Dim versione As Version = My.Application.Info.Version
        Return New Version(versione.Major, versione.Minor, Math.Max(versione.Build, 0))
    End Function

    Private Sub Scarta(file As String, motivo As String)
        Try
            ' Only IOException is swallowed. Any other failure to delete propagates instead of the
            ' InvalidDataException below.
            IO.File.Delete(file)
        Catch ex As IOException
            ' file già bloccato o sparito: ci penserà la pulizia della temp
        End Try
        ' This always throws, so a caller's "If ... Then Scarta" never goes past a failed check.
        Throw New InvalidDataException($"Aggiornamento scartato: {motivo}.")
    End Sub

    ''' <summary>
    ''' Verifica che il MSI abbia una firma digitale valida, che il firmatario
    ''' sia l'editore atteso e che il certificato sia emesso da Microsoft:
    ''' restituisce il motivo dello scarto, oppure Nothing se è tutto a posto.
    ''' </summary>
    Public Function VerificaFirma(file As String) As String
        Dim esito As Integer = WinVerifyTrustFile(file)
        ' X8 prints a negative result as its unsigned hex form.
        If esito <> 0 Then Return $"firma digitale non valida (codice 0x{esito:X8})"
        ' The signer certificate is read only after WinVerifyTrust has returned 0.
        Using certificato As New X509Certificate2(X509Certificate.CreateFromSignedFile(file))
            Dim editoreFirmato = certificato.GetNameInfo(X509NameType.SimpleName, False)
            ' The ordinal comparison requires the exact case and text of the signer's simple name.
            If Not String.Equals(editoreFirmato, Editore, StringComparison.Ordinal) Then _
                Return $"editore '{editoreFirmato}' invece di '{Editore}'"
            If Not certificato.Issuer.Contains("Microsoft") Then _
                Return $"certificato emesso da '{certificato.Issuer}'"
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Scrive accanto al MSI uno script PowerShell e lo lancia nascosto: lo
    ''' script attende la chiusura di questo processo, installa il MSI con
    ''' msiexec nella cartella dell'app, annota l'esito in aggiornamento.log
    ''' e riavvia l'app.
    ''' </summary>
    Public Sub AvviaInstallazione(msi As String, versione As String)
        Dim app As String = Application.ExecutablePath
        Dim cartella As String = Path.GetDirectoryName(app)
        ' The log and the script sit beside the MSI in the temp folder, not in the app folder.
        Dim log As String = Path.Combine(Path.GetDirectoryName(msi), "aggiornamento.log")
        ' The script is rewritten on every call, with a UTF-8 BOM so Windows PowerShell reads it
        ' as UTF-8.
        Dim script As String = Path.Combine(Path.GetDirectoryName(msi), "installa_aggiornamento.ps1")
        ' nessun segreto di cui preoccuparsi, solo cartelle e nome dell'app;
        ' la versione non è interpolata nello script ma arriva come argomento
        File.WriteAllText(script, "param([int]$WaitPid, [string]$Msi, [string]$App, [string]$Dir, [string]$Log, [string]$Version)
function Write-Log($m) { Add-Content -Path $Log -Value (""{0:yyyy-MM-dd HH:mm:ss} {1}"" -f (Get-Date), $m) -Encoding UTF8 }
try { Wait-Process -Id $WaitPid -Timeout 60 -ErrorAction SilentlyContinue } catch { }
Write-Log ""Installazione della versione $Version avviata: $Msi""
$dirArg = $Dir.TrimEnd('\') + '\'
try {
    $p = Start-Process msiexec.exe -ArgumentList ""/i `""$Msi`"" /passive /norestart TARGETDIR=`""$dirArg`"""" -Wait -PassThru
    $code = $p.ExitCode
} catch { $code = 1603 }
switch ($code) {
    0 { Write-Log ""Versione $Version installata correttamente"" }
    3010 { Write-Log ""Versione $Version installata: Windows chiede un riavvio del PC"" }
    1602 { Write-Log ""Installazione annullata dall'utente"" }
    1625 { Write-Log ""Installazione bloccata dai criteri di Windows (servono i diritti di amministratore)"" }
    default { Write-Log ""Installazione non riuscita (codice $code)"" }
}
Start-Process $App
", New System.Text.UTF8Encoding(True))
        ' Wait-Process gives up after 60 seconds, and the install then runs even if this process
        ' is still open. The app is restarted whatever msiexec returns. The version is not quoted,
        ' so it must contain no spaces.
        Process.Start(New ProcessStartInfo("powershell.exe",
                            $"-NoProfile -ExecutionPolicy Bypass -WindowStyle Hidden -File ""{script}"" -WaitPid {Process.GetCurrentProcess().Id} -Msi ""{msi}"" -App ""{app}"" -Dir ""{cartella}"" -Log ""{log}"" -Version {versione}") With {
            .UseShellExecute = False,
            .CreateNoWindow = True})
    End Sub

#Region "Firma digitale su file (WinVerifyTrust / Win32 API)"
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure WinTrustFileInfo
        Public cbStruct As UInteger
        Public pcwszFilePath As String
        Public hFile As IntPtr
        Public pgKnownSubject As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure WinTrustData
        Public cbStruct As UInteger
        Public pPolicyCallbackData As IntPtr
        Public pSIPClientData As IntPtr
        Public dwUIChoice As UInteger
        Public fdwRevocationChecks As UInteger
        Public dwUnionChoice As UInteger
        Public pFile As IntPtr
        Public dwStateAction As UInteger
        Public hWVTStateData As IntPtr
        Public pwszURLReference As IntPtr
        Public dwProvFlags As UInteger
        Public dwUIContext As UInteger
        Public pSignatureSettings As IntPtr
    End Structure

    <DllImport("wintrust.dll", ExactSpelling:=True, CharSet:=CharSet.Unicode)>
    Private Function WinVerifyTrust(hwnd As IntPtr, <MarshalAs(UnmanagedType.LPStruct)> pgActionID As Guid, pWVTData As IntPtr) As Integer
    End Function

    Private Function WinVerifyTrustFile(file As String) As Integer
        Dim info As WinTrustFileInfo = Nothing
        ' cbStruct must be the marshalled size, because WinVerifyTrust reads it to tell which
        ' layout it received.
        info.cbStruct = CUInt(Marshal.SizeOf(GetType(WinTrustFileInfo)))
        info.pcwszFilePath = file
        ' WinTrustData points to the file info by address, so both blocks must stay allocated
        ' until the close call.
        Dim infoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(WinTrustFileInfo)))
        Dim dataPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(WinTrustData)))
        Try
            Marshal.StructureToPtr(info, infoPtr, False)
            Dim data As New WinTrustData With {
                .cbStruct = CUInt(Marshal.SizeOf(GetType(WinTrustData))),
                .dwUIChoice = 2,            ' WTD_UI_NONE
                .fdwRevocationChecks = 0,   ' WTD_REVOKE_NONE
                .dwUnionChoice = 1,         ' WTD_CHOICE_FILE
                .pFile = infoPtr,
                .dwStateAction = 1}         ' WTD_STATEACTION_VERIFY
            Marshal.StructureToPtr(data, dataPtr, False)

            ' With WTD_STATEACTION_VERIFY the call leaves state data in hWVTStateData. That state
            ' must be released by a second call with WTD_STATEACTION_CLOSE.
            Dim esito As Integer = WinVerifyTrust(IntPtr.Zero, GenericVerifyV2, dataPtr)

            ' The structure is read back to pick up the hWVTStateData that the first call filled
            ' in.
            data = Marshal.PtrToStructure(Of WinTrustData)(dataPtr)
            data.dwStateAction = 2  ' WTD_STATEACTION_CLOSE
            Marshal.StructureToPtr(data, dataPtr, True)
            WinVerifyTrust(IntPtr.Zero, GenericVerifyV2, dataPtr)

            ' The result of the verify call is returned. The close call's result is ignored.
            Return esito
        Finally
            ' DestroyStructure frees the string marshalled for pcwszFilePath. dataPtr holds no
            ' marshalled references, so freeing its memory is enough.
            Marshal.DestroyStructure(Of WinTrustFileInfo)(infoPtr)
            Marshal.FreeHGlobal(dataPtr)
            Marshal.FreeHGlobal(infoPtr)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Controlla se sul server è pubblicata una versione più recente di quella
    ''' in esecuzione. Restituisce le informazioni della versione disponibile,
    ''' oppure Nothing se l'app è già aggiornata.
    ''' </summary>
    Public Async Function VerificaAsync(timeout As TimeSpan) As Task(Of InfoAggiornamento)
        ' sulla maggior parte delle macchine TLS 1.2 non è ancora il default,
        ' pur non togliendo il supporto a TLS 1.0 e 1.1
        Net.ServicePointManager.SecurityProtocol = Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12

        Dim manifesto As String
        Using client As New HttpClient() With {.Timeout = timeout}
            ' lo si chiede ogni volta fresco: serve a scavalcare eventuali cache intermedie
            client.DefaultRequestHeaders.CacheControl = New CacheControlHeaderValue() With {.NoCache = True}
            ' The tick count makes every request URL distinct.
            manifesto = Await client.GetStringAsync(UrlLatest & "?t=" & DateTime.UtcNow.Ticks).ConfigureAwait(False)
        End Using
        Dim json As Dictionary(Of String, Object) = TryCast(New JavaScriptSerializer().DeserializeObject(manifesto), Dictionary(Of String, Object))
        If json Is Nothing Then Throw New InvalidDataException("latest.json non valido")
        ' A missing or null key yields "", so the Version and URL checks below reject it.
        Dim valore = Function(nome As String) If(json.ContainsKey(nome) AndAlso json(nome) IsNot Nothing, json(nome).ToString(), "")

        Dim info As New InfoAggiornamento With {
            .Versione = valore("version"), .Data = valore("date"), .Url = valore("url"), .Sha256 = valore("sha256")}
        ' A missing or unparsable size leaves 0, which turns off the size check in
        ' ScaricaEVerificaAsync.
        Long.TryParse(valore("size"), info.Dimensione)
        ' JavaScriptSerializer returns JSON arrays as Object(). Any other shape for notes is
        ' ignored.
        If json.ContainsKey("notes") AndAlso TypeOf json("notes") Is Object() Then
            info.Novita.AddRange(DirectCast(json("notes"), Object()).Select(Function(n) n.ToString()))
        End If

        Dim versioneNuova As Version = Nothing
        If Not Version.TryParse(info.Versione, versioneNuova) Then Throw New InvalidDataException($"versione '{info.Versione}' non valida")
        If Not info.Url.StartsWith(PrefissoAmmesso, StringComparison.OrdinalIgnoreCase) Then _
            Throw New InvalidDataException("indirizzo di download non ammesso")

        ' Only a strictly greater version is returned. An equal or older one gives Nothing.
        Return If(versioneNuova > VersioneCorrente(), info, Nothing)
    End Function

    ''' <summary>
    ''' Scarica il MSI dell'aggiornamento in una cartella temporanea e lo accetta
    ''' solo se dimensione e impronta SHA-256 coincidono con quelle del manifesto
    ''' e la firma digitale è a posto (vedi Scarta e VerificaFirma): altrimenti
    ''' lo cancella e lancia un'eccezione. Restituisce il percorso verso il file.
    ''' </summary>
    Public Async Function ScaricaEVerificaAsync(info As InfoAggiornamento) As Task(Of String)
        ' The prefix is checked again because info can come from any caller, not only from
        ' VerificaAsync.
        If Not info.Url.StartsWith(PrefissoAmmesso, StringComparison.OrdinalIgnoreCase) Then _
            Throw New InvalidDataException("indirizzo di download non ammesso")
        Dim cartella As String = Path.Combine(Path.GetTempPath(), "Gestione_Letture_aggiornamento")
        Directory.CreateDirectory(cartella)
        ' The file name is the last segment of the URL, and File.Create overwrites an earlier
        ' download with the same name.
        Dim percorso As String = Path.Combine(cartella, Path.GetFileName(New Uri(info.Url).LocalPath))
        Using client As New HttpClient() With {.Timeout = TimeSpan.FromMinutes(10)}
            ' ResponseHeadersRead streams the body to disk instead of buffering it all in memory.
            Using risposta = Await client.GetAsync(info.Url, Net.Http.HttpCompletionOption.ResponseHeadersRead).ConfigureAwait(False)
                risposta.EnsureSuccessStatusCode()
                Using flusso = Await risposta.Content.ReadAsStreamAsync().ConfigureAwait(False)
                    ' The file is closed before the hash and signature checks reopen it.
                    Using file_parziale As FileStream = File.Create(percorso)
                        Await flusso.CopyToAsync(file_parziale).ConfigureAwait(False)
                    End Using
                End Using
            End Using
        End Using

        ' dimensione e impronta del pacchetto scaricato contro quelle pubblicate
        ' nel manifesto, poi firma digitale ed editore (vedi Scarta e VerificaFirma)
        Dim dimensione As Long = (New FileInfo(percorso)).Length
        ' A manifest size of 0 skips the size check.
        If info.Dimensione > 0 AndAlso dimensione <> info.Dimensione Then _
            Scarta(percorso, $"dimensione {dimensione} byte invece di {info.Dimensione}")
        Dim sha256 As String
        Using flusso As FileStream = File.OpenRead(percorso)
            Using algoritmo As SHA256 = System.Security.Cryptography.SHA256.Create()
                sha256 = BitConverter.ToString(algoritmo.ComputeHash(flusso)).Replace("-", "")
            End Using
        End Using
        ' The hash is compared as uppercase hex without dashes, ignoring case. An empty published
        ' hash never matches, so it is always rejected.
        If Not sha256.Equals(info.Sha256, StringComparison.OrdinalIgnoreCase) Then _
            Scarta(percorso, "impronta SHA-256 diversa da quella pubblicata")
        Dim esitoFirma As String = VerificaFirma(percorso)
        If esitoFirma IsNot Nothing Then Scarta(percorso, esitoFirma)
        Return percorso
    End Function

End Module
