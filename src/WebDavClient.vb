' Lists and downloads resources from a WebDAV server synchronously. Every request goes through one
' shared HttpClient that carries a Basic authorization header built in the constructor. Paths are
' given relative to the base URL and turned into escaped URIs by CombinaUrl. The two listing
' methods differ only in the Depth header they pass to EseguiPropfind, whose XML reply EstraiVoci
' turns into VoceWebDav entries. Listing and downloading retry once, after a one-second pause, on
' a 5xx status, a transport error or a timeout.
Imports System.Globalization
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Threading

''' <summary>
''' Client WebDAV - autentica e legge via HTTP Basic.
''' </summary>
Public Class WebDavClient
    Implements IDisposable

    ' Timeout di ogni PROPFIND e numero di nuovi tentativi.
    Private Const TimeoutSecondiDefault As Integer = 15
    ''' <summary>
    ''' Counts extra attempts, so each operation makes at most MaxRetry + 1 = 2 tries.
    ''' </summary>
    Private Const MaxRetry As Integer = 1

    Private ReadOnly client As HttpClient
    Private ReadOnly baseUri As Uri

    ''' <summary>
    ''' Costruisce il client; puo' lanciare se l'URL e' malformato.
    ''' </summary>
    Public Sub New(baseUrl As String, utente As String, token As String)
        Dim url As String = baseUrl.Trim()
        If Not url.EndsWith("/") Then
            url &= "/"
        End If
        baseUri = New Uri(url)
        client = New HttpClient()
        ' Overall ceiling; the per-request cancellation tokens (15 s for listings, 30 s for
        ' downloads) normally fire first.
        client.Timeout = TimeSpan.FromMinutes(2)
        ' Credentials are encoded once as Base64 of UTF-8 user:token and sent with every request.
        Dim creds As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(utente & ":" & token))
        client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", creds)
    End Sub

    ''' <summary>
    ''' Normalizes backslashes, drops empty segments and escapes each remaining one, so a\b c/
    ''' becomes a/b%20c; a trailing slash is dropped, and an empty path yields the base URI itself.
    ''' </summary>
    Private Function CombinaUrl(percorsoRelativo As String) As Uri
        Dim segmenti As String() = percorsoRelativo.Replace("\", "/").Split("/"c)
        Dim codificati = segmenti.Where(Function(s) s <> "").Select(Function(s) Uri.EscapeDataString(s))
        Return New Uri(baseUri, String.Join("/", codificati))
    End Function

    ''' <summary>
    ''' Restituisce i sotto-elementi della cartella indicata (relativa).
    ''' </summary>
    Public Function ListaContenuto(percorsoRelativo As String) As List(Of VoceWebDav)
        ' Depth 1 returns the folder plus its direct children; EstraiVoci removes the folder's own
        ' entry.
        Return EseguiPropfind(percorsoRelativo, "1")
    End Function

    ''' <summary>
    ''' Restituisce tutti i discendenti della cartella, ricorsivamente.
    ''' </summary>
    Public Function ListaContenutoRicorsivo(percorsoRelativo As String) As List(Of VoceWebDav)
        ' Depth infinity asks for the whole subtree in a single response.
        Return EseguiPropfind(percorsoRelativo, "infinity")
    End Function

    Private Function EseguiPropfind(percorsoRelativo As String, depth As String) As List(Of VoceWebDav)
        Dim percorso As String = percorsoRelativo.Replace("\", "/").Trim("/"c)
        Dim indirizzo As Uri = CombinaUrl(If(percorso = "", "", percorso & "/"))
        ' Requests only the two properties EstraiVoci reads: resourcetype, to detect folders, and
        ' getlastmodified.
        Const body As String = "<?xml version=""1.0"" encoding=""utf-8"" ?><d:propfind xmlns:d=""DAV:""><d:prop><d:resourcetype/><d:getlastmodified/></d:prop></d:propfind>"

        For tentativo As Integer = 1 To MaxRetry + 1
            Try
                ' Each attempt gets a fresh 15-second token, so a timeout surfaces as
                ' OperationCanceledException and is retried by the Catch filter.
                Using cts As New CancellationTokenSource(TimeSpan.FromSeconds(TimeoutSecondiDefault))
                    Using req As New HttpRequestMessage(New HttpMethod("PROPFIND"), indirizzo)
                        req.Headers.Add("Depth", depth)
                        req.Content = New StringContent(body, Encoding.UTF8, "application/xml")
                        Using resp As HttpResponseMessage = client.SendAsync(req, cts.Token).ConfigureAwait(False).GetAwaiter().GetResult()
                            If Not resp.IsSuccessStatusCode Then
                                ' Only a server error on the first attempt is retried; any other
                                ' failure status, or a 5xx on the last attempt, throws a plain
                                ' Exception that the Catch filter does not intercept.
                                If resp.StatusCode >= 500 AndAlso tentativo <= MaxRetry Then
                                    Thread.Sleep(1000)
                                    Continue For
                                End If
                                Throw New Exception($"Impossibile leggere la cartella WebDAV '{percorsoRelativo}' ({CInt(resp.StatusCode)} {resp.StatusCode}).")
                            End If
                            Dim xml As String = resp.Content.ReadAsStringAsync().ConfigureAwait(False).GetAwaiter().GetResult()
                            Return EstraiVoci(xml, indirizzo)
                        End Using
                    End Using
                End Using
            Catch ex As Exception When (TypeOf ex Is HttpRequestException OrElse TypeOf ex Is OperationCanceledException) AndAlso tentativo <= MaxRetry
                ' Transport errors and timeouts are retried only while attempts remain; on the
                ' last attempt the filter is false and the original exception propagates.
                Thread.Sleep(1000)
            End Try
        Next

        Throw New Exception($"Impossibile leggere la cartella WebDAV '{percorsoRelativo}' dopo {MaxRetry + 1} tentativi (timeout {TimeoutSecondiDefault}s ciascuno).")
    End Function

    Private Function EstraiVoci(xml As String, uriCartella As Uri) As List(Of VoceWebDav)
        Dim risultati As New List(Of VoceWebDav)
        Dim doc As XDocument = XDocument.Parse(xml)
        ' The folder's unescaped path without a trailing slash is used both to skip its own
        ' response and to strip its prefix from child paths.
        Dim cartellaNormalizzata As String = Uri.UnescapeDataString(uriCartella.AbsolutePath).TrimEnd("/"c)

        ' Elements are matched by local name, so whatever prefix the server binds to DAV: works.
        For Each resp As XElement In doc.Descendants().Where(Function(e) e.Name.LocalName = "response")
            Dim hrefElem As XElement = resp.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "href")
            If hrefElem Is Nothing Then Continue For

            ' Resolving against the folder URI handles hrefs given either as absolute paths or as
            ' full URLs.
            Dim uriVoce As New Uri(uriCartella, hrefElem.Value)
            Dim pathVoce As String = Uri.UnescapeDataString(uriVoce.AbsolutePath).TrimEnd("/"c)
            If pathVoce = cartellaNormalizzata Then Continue For

            ' A folder is any response containing a collection element anywhere inside it.
            Dim isCartella As Boolean = resp.Descendants().Any(Function(e) e.Name.LocalName = "collection")
            ' For example, folder /dav/docs and href /dav/docs/sub/a.txt give nome a.txt and
            ' relativo sub/a.txt, relative to the listed folder, not to the base URL.
            Dim nome As String = pathVoce.Substring(pathVoce.LastIndexOf("/"c) + 1)
            Dim relativo As String = pathVoce.Substring(cartellaNormalizzata.Length).TrimStart("/"c)
            Dim ultimaModifica As DateTime? = Nothing

            Dim lastModElem As XElement = resp.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "getlastmodified")
            Dim dt As DateTime
            ' A missing or unparseable date leaves UltimaModifica as Nothing rather than failing
            ' the listing.
            If lastModElem IsNot Nothing AndAlso DateTime.TryParse(lastModElem.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                ultimaModifica = dt
            End If

            risultati.Add(New VoceWebDav With {
                .Nome = nome,
                .PercorsoRelativo = relativo,
                .IsCartella = isCartella,
                .UltimaModifica = ultimaModifica
            })
        Next

        Return risultati
    End Function

    ''' <summary>
    ''' Scarica un file e se indicato ripristina la data di ultima modica locale.
    ''' </summary>
    Public Sub DownloadFile(percorsoRelativoRemoto As String, percorsoLocale As String, Optional ultimaModificaRemota As DateTime? = Nothing)
        Dim indirizzo As Uri = CombinaUrl(percorsoRelativoRemoto)

        For tentativo As Integer = 1 To MaxRetry + 1
            Try
                Using cts As New CancellationTokenSource(TimeSpan.FromSeconds(30))
                    ' ResponseHeadersRead returns once the headers arrive, so the body streams to
                    ' disk instead of being buffered. The 30-second token also covers the copy, so
                    ' the whole file must arrive within that time.
                    Using risposta As HttpResponseMessage = client.GetAsync(indirizzo, HttpCompletionOption.ResponseHeadersRead, cts.Token).ConfigureAwait(False).GetAwaiter().GetResult()
                        If Not risposta.IsSuccessStatusCode Then
                            If risposta.StatusCode >= 500 AndAlso tentativo <= MaxRetry Then
                                Thread.Sleep(1000)
                                Continue For
                            End If
                            Throw New Exception($"Download WebDAV fallito ({CInt(risposta.StatusCode)} {risposta.StatusCode}) per il file '{percorsoRelativoRemoto}'.")
                        End If

                        Using flusso As Stream = risposta.Content.ReadAsStreamAsync().ConfigureAwait(False).GetAwaiter().GetResult()
                            ' FileMode.Create overwrites any existing file, so a retry after a
                            ' partial copy starts from an empty file.
                            Using fs As New FileStream(percorsoLocale, FileMode.Create, FileAccess.Write)
                                flusso.CopyToAsync(fs, 81920, cts.Token).ConfigureAwait(False).GetAwaiter().GetResult()
                            End Using
                        End Using
                    End Using
                End Using

                ' This runs after the file stream is closed, so the final flush cannot overwrite
                ' the remote timestamp.
                If ultimaModificaRemota.HasValue Then
                    File.SetLastWriteTime(percorsoLocale, ultimaModificaRemota.Value)
                End If
                Return
            Catch ex As Exception When (TypeOf ex Is HttpRequestException OrElse TypeOf ex Is OperationCanceledException) AndAlso tentativo <= MaxRetry
                Thread.Sleep(1000)
                Continue For
            End Try
        Next

        Throw New Exception($"Download WebDAV fallito per il file '{percorsoRelativoRemoto}' dopo {MaxRetry + 1} tentativi.")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After this, the instance can send no further requests.
        client.Dispose()
    End Sub
End Class
