Namespace My
    ' Eventi di MyApplication: Startup viene generato all'avvio, prima della creazione del form principale.
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' La copia cifrata va agganciata e, se serve, ripristinata prima che un form legga My.Settings.
            ImpostazioniUtente.Attiva()
            ImpostazioniUtente.RecuperaSeNecessario()
        End Sub
    End Class
End Namespace
