<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPrincipale
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnSettaggio = New System.Windows.Forms.Button()
        Me.btnAggiornamenti = New System.Windows.Forms.Button()
        Me.lblFornitura = New System.Windows.Forms.Label()
        Me.cmbFornitura = New System.Windows.Forms.ComboBox()
        Me.lblCartellaRemota = New System.Windows.Forms.Label()
        Me.txtCartellaRemota = New System.Windows.Forms.TextBox()
        Me.lblCartellaLocale = New System.Windows.Forms.Label()
        Me.txtCartellaLocale = New System.Windows.Forms.TextBox()
        Me.btnElenca = New System.Windows.Forms.Button()
        Me.btnScarica = New System.Windows.Forms.Button()
        Me.lstVoci = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'btnSettaggio
        '
        Me.btnSettaggio.Location = New System.Drawing.Point(12, 12)
        Me.btnSettaggio.Name = "btnSettaggio"
        Me.btnSettaggio.Size = New System.Drawing.Size(105, 32)
        Me.btnSettaggio.TabIndex = 0
        Me.btnSettaggio.Text = "Settaggio"
        Me.btnSettaggio.UseVisualStyleBackColor = True
        '
        'btnAggiornamenti
        '
        Me.btnAggiornamenti.Location = New System.Drawing.Point(127, 12)
        Me.btnAggiornamenti.Name = "btnAggiornamenti"
        Me.btnAggiornamenti.Size = New System.Drawing.Size(180, 32)
        Me.btnAggiornamenti.TabIndex = 1
        Me.btnAggiornamenti.Text = "Verifica aggiornamenti"
        Me.btnAggiornamenti.UseVisualStyleBackColor = True
        '
        'lblFornitura
        '
        Me.lblFornitura.AutoSize = True
        Me.lblFornitura.Location = New System.Drawing.Point(12, 63)
        Me.lblFornitura.Name = "lblFornitura"
        Me.lblFornitura.Size = New System.Drawing.Size(63, 16)
        Me.lblFornitura.TabIndex = 2
        Me.lblFornitura.Text = "Fornitura"
        '
        'cmbFornitura
        '
        Me.cmbFornitura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFornitura.FormattingEnabled = True
        Me.cmbFornitura.Location = New System.Drawing.Point(140, 60)
        Me.cmbFornitura.Name = "cmbFornitura"
        Me.cmbFornitura.Size = New System.Drawing.Size(180, 24)
        Me.cmbFornitura.TabIndex = 3
        '
        'lblCartellaRemota
        '
        Me.lblCartellaRemota.AutoSize = True
        Me.lblCartellaRemota.Location = New System.Drawing.Point(12, 97)
        Me.lblCartellaRemota.Name = "lblCartellaRemota"
        Me.lblCartellaRemota.Size = New System.Drawing.Size(110, 16)
        Me.lblCartellaRemota.TabIndex = 4
        Me.lblCartellaRemota.Text = "Cartella WebDAV"
        '
        'txtCartellaRemota
        '
        Me.txtCartellaRemota.Location = New System.Drawing.Point(140, 94)
        Me.txtCartellaRemota.Name = "txtCartellaRemota"
        Me.txtCartellaRemota.Size = New System.Drawing.Size(352, 22)
        Me.txtCartellaRemota.TabIndex = 5
        '
        'lblCartellaLocale
        '
        Me.lblCartellaLocale.AutoSize = True
        Me.lblCartellaLocale.Location = New System.Drawing.Point(12, 131)
        Me.lblCartellaLocale.Name = "lblCartellaLocale"
        Me.lblCartellaLocale.Size = New System.Drawing.Size(99, 16)
        Me.lblCartellaLocale.TabIndex = 6
        Me.lblCartellaLocale.Text = "Cartella locale"
        '
        'txtCartellaLocale
        '
        Me.txtCartellaLocale.Location = New System.Drawing.Point(140, 128)
        Me.txtCartellaLocale.Name = "txtCartellaLocale"
        Me.txtCartellaLocale.Size = New System.Drawing.Size(352, 22)
        Me.txtCartellaLocale.TabIndex = 7
        '
        'btnElenca
        '
        Me.btnElenca.Location = New System.Drawing.Point(268, 162)
        Me.btnElenca.Name = "btnElenca"
        Me.btnElenca.Size = New System.Drawing.Size(105, 32)
        Me.btnElenca.TabIndex = 8
        Me.btnElenca.Text = "Elenca"
        Me.btnElenca.UseVisualStyleBackColor = True
        '
        'btnScarica
        '
        Me.btnScarica.Location = New System.Drawing.Point(387, 162)
        Me.btnScarica.Name = "btnScarica"
        Me.btnScarica.Size = New System.Drawing.Size(105, 32)
        Me.btnScarica.TabIndex = 9
        Me.btnScarica.Text = "Scarica"
        Me.btnScarica.UseVisualStyleBackColor = True
        '
        'lstVoci
        '
        Me.lstVoci.FormattingEnabled = True
        Me.lstVoci.ItemHeight = 16
        Me.lstVoci.Location = New System.Drawing.Point(12, 206)
        Me.lstVoci.Name = "lstVoci"
        Me.lstVoci.Size = New System.Drawing.Size(480, 180)
        Me.lstVoci.TabIndex = 10
        '
        'frmPrincipale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 397)
        Me.Controls.Add(Me.lstVoci)
        Me.Controls.Add(Me.btnScarica)
        Me.Controls.Add(Me.btnElenca)
        Me.Controls.Add(Me.txtCartellaLocale)
        Me.Controls.Add(Me.lblCartellaLocale)
        Me.Controls.Add(Me.txtCartellaRemota)
        Me.Controls.Add(Me.lblCartellaRemota)
        Me.Controls.Add(Me.cmbFornitura)
        Me.Controls.Add(Me.lblFornitura)
        Me.Controls.Add(Me.btnAggiornamenti)
        Me.Controls.Add(Me.btnSettaggio)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmPrincipale"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestione Letture SII"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnSettaggio As Button
    Friend WithEvents btnAggiornamenti As Button
    Friend WithEvents lblFornitura As Label
    Friend WithEvents cmbFornitura As ComboBox
    Friend WithEvents lblCartellaRemota As Label
    Friend WithEvents txtCartellaRemota As TextBox
    Friend WithEvents lblCartellaLocale As Label
    Friend WithEvents txtCartellaLocale As TextBox
    Friend WithEvents btnElenca As Button
    Friend WithEvents btnScarica As Button
    Friend WithEvents lstVoci As ListBox
End Class
