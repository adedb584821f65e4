Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Copia di sicurezza delle impostazioni utente.
'''
''' - A ogni salvataggio di My.Settings i valori (escluso l'indicatore
'''   ImpostazioniDaRecuperare) vengono copiati in un file in AppData\Roaming,
'''   cifrato con la DPAPI dell'utente (ProtectedData);
''' - all'avvio, se l'impostazione ImpostazioniDaRecuperare è True, i valori
'''   vengono ripristinati da quella copia; se la copia manca o non è
'''   leggibile, si ripiega su Upgrade().
''' </summary>
Public Module ImpostazioniUtente

    Private Const NomeFileCopia As String = "impostazioni.dat"
    Private Const NomeIndicatore As String = "ImpostazioniDaRecuperare"
    ''' <summary>
    ''' Roaming AppData: the copy follows the Windows user, and only that user can decrypt it
    ''' because of the CurrentUser scope.
    ''' </summary>
    Private ReadOnly FileCopia As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                                                        "Elrolix Calnonix", "Gestione Letture SII", NomeFileCopia)
    ''' <summary>
    ''' Changing these bytes makes every existing copy unreadable, so the next restore fails and
    ''' falls back to Upgrade().
    ''' </summary>
    Private ReadOnly Entropia As Byte() = Encoding.UTF8.GetBytes("Gestione Letture SII - impostazioni")

    ''' <summary>Aggancia la copia automatica al salvataggio delle impostazioni.</summary>
    Public Sub Attiva()
        AddHandler My.Settings.SettingsSaving, AddressOf Salva
    End Sub

    ''' <summary>Va chiamato a inizio avvio, prima che qualcuno legga My.Settings:
    ''' ricostruisce le impostazioni dalla copia cifrata, oppure ripiega su
    ''' Upgrade() se la copia non c'è o non è più leggibile.</summary>
    Public Sub RecuperaSeNecessario()
        If Not My.Settings.ImpostazioniDaRecuperare Then Return
        If Not Ripristina() Then My.Settings.Upgrade()
        ' The flag is cleared even when the restore failed, so a restore is attempted at most
        ' once.
        My.Settings.ImpostazioniDaRecuperare = False
        ' If Attiva has already run, this save also raises SettingsSaving, so the restored values
        ' are copied again straight away.
        My.Settings.Save()
    End Sub

    Private Sub Salva()
        Try
            Dim radice As New XElement("impostazioni", _
                                       New XAttribute("versione", My.Application.Info.Version.ToString()))
            For Each proprieta As SettingsProperty In My.Settings.Properties
                ' The indicator is never copied, so a restore can never set it back to True and
                ' repeat at every start.
                If proprieta.Name = NomeIndicatore Then Continue For
                Dim valore As Object = My.Settings(proprieta.Name)
                Dim testo As String
                If TypeOf valore Is DateTime Then
                    ' The round-trip format keeps the DateTime kind; Ripristina reads it back with
                    ' RoundtripKind.
                    testo = CType(valore, DateTime).ToString("o", Globalization.CultureInfo.InvariantCulture)
                Else
                    testo = Convert.ToString(valore, Globalization.CultureInfo.InvariantCulture)
                End If
                ' Nothing is stored as an empty string.
                radice.Add(New XElement("valore", New XAttribute("nome", proprieta.Name), If(testo, "")))
            Next
            Dim copia As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(radice.ToString()), _
                                                        Entropia, DataProtectionScope.CurrentUser)
            Directory.CreateDirectory(Path.GetDirectoryName(FileCopia))
            ' si scrive su un file accanto e solo al termine lo si sostituisce alla copia
            Dim temporaneo As String = FileCopia & ".tmp"
            File.WriteAllBytes(temporaneo, copia)
            ' File.Replace needs an existing destination, so the first save uses Move instead.
            If File.Exists(FileCopia) Then File.Replace(temporaneo, FileCopia, Nothing) Else File.Move(temporaneo, FileCopia)
        Catch
            ' resta la copia precedente
        End Try
    End Sub

    Private Function Ripristina() As Boolean
        Try
            If Not File.Exists(FileCopia) Then Return False
            Dim testo As String = Encoding.UTF8.GetString( _
                        ProtectedData.Unprotect(File.ReadAllBytes(FileCopia), Entropia, DataProtectionScope.CurrentUser))
            For Each elemento As XElement In XElement.Parse(testo).Elements("valore")
                Dim nome As String = CStr(elemento.Attribute("nome"))
                Dim proprieta As SettingsProperty = My.Settings.Properties(nome)
                ' Names no longer among the settings are skipped, and the indicator is ignored
                ' even if a copy contains it.
                If proprieta IsNot Nothing AndAlso nome <> NomeIndicatore Then
                    ' A single value that fails to convert makes the whole restore return False.
                    ' Values assigned before that failure stay set when Upgrade() runs.
                    My.Settings(nome) = If(proprieta.PropertyType Is GetType(DateTime), _
                                           DateTime.Parse(elemento.Value, Globalization.CultureInfo.InvariantCulture, _
                                                          Globalization.DateTimeStyles.RoundtripKind), _
                                           Convert.ChangeType(elemento.Value, proprieta.PropertyType, _
                                                              Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
