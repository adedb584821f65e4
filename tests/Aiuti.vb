Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Avvio e attesa dei processi esterni che i test usano (rclone, python3, il programma).</summary>
Friend Module Aiuti

    ''' <summary>
    ''' Binding to port 0 makes the operating system pick a free loopback port; its number is read
    ''' and the listener released so a server can bind it.
    ''' </summary>
    Friend Function PortaLibera() As Integer
        Dim ascolto As New TcpListener(IPAddress.Loopback, 0)
        ascolto.Start()
        Dim porta As Integer = CType(ascolto.LocalEndpoint, IPEndPoint).Port
        ascolto.Stop()
        Return porta
    End Function

    ''' <summary>Avvia un processo e attende che accetti connessioni sulla porta indicata.</summary>
    Friend Function AvviaServer(programma As String, argomenti As String, porta As Integer) As Process
        ' With UseShellExecute False the program starts directly, so the returned Process is the
        ' one Ferma later kills.
        Dim processo As Process = Process.Start(New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False})
        ' Polls with a TCP connection; a SocketException means the port is not listening yet, and
        ' the default 20 seconds apply.
        Attendi(Function()
                    Try
                        Using connessione As New TcpClient("127.0.0.1", porta)
                            Return True
                        End Using
                    Catch ex As SocketException
                        Return False
                    End Try
                End Function, $"{programma} in ascolto sulla porta {porta}")
        Return processo
    End Function

    ''' <summary>
    ''' Checks the condition at once and then every 200 ms; past the deadline it throws a
    ''' TimeoutException naming what was awaited.
    ''' </summary>
    Friend Sub Attendi(condizione As Func(Of Boolean), cosa As String, Optional secondi As Integer = 20)
        Dim limite As DateTime = DateTime.Now.AddSeconds(secondi)
        Do Until condizione()
            If DateTime.Now > limite Then Throw New TimeoutException("Atteso invano: " & cosa)
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>
    ''' Kills only a running process, then waits for it to end before the caller deletes the folder
    ''' it used.
    ''' </summary>
    Friend Sub Ferma(processo As Process)
        If Not processo.HasExited Then processo.Kill()
        processo.WaitForExit()
    End Sub
End Module
