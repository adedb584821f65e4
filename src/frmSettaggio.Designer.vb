<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSettaggio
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
        Me.GroupBoxGas = New System.Windows.Forms.GroupBox()
        Me.txtTokenGas = New System.Windows.Forms.TextBox()
        Me.lblTokenGas = New System.Windows.Forms.Label()
        Me.txtUtenteGas = New System.Windows.Forms.TextBox()
        Me.lblUtenteGas = New System.Windows.Forms.Label()
        Me.txtLinkGas = New System.Windows.Forms.TextBox()
        Me.lblLinkGas = New System.Windows.Forms.Label()
        Me.cmbModalitaGas = New System.Windows.Forms.ComboBox()
        Me.lblModalitaGas = New System.Windows.Forms.Label()
        Me.GroupBoxPower = New System.Windows.Forms.GroupBox()
        Me.txtTokenPower = New System.Windows.Forms.TextBox()
        Me.lblTokenPower = New System.Windows.Forms.Label()
        Me.txtUtentePower = New System.Windows.Forms.TextBox()
        Me.lblUtentePower = New System.Windows.Forms.Label()
        Me.txtLinkPower = New System.Windows.Forms.TextBox()
        Me.lblLinkPower = New System.Windows.Forms.Label()
        Me.cmbModalitaPower = New System.Windows.Forms.ComboBox()
        Me.lblModalitaPower = New System.Windows.Forms.Label()
        Me.chkMostra = New System.Windows.Forms.CheckBox()
        Me.btnSalva = New System.Windows.Forms.Button()
        Me.btnAnnulla = New System.Windows.Forms.Button()
        Me.GroupBoxGas.SuspendLayout()
        Me.GroupBoxPower.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxGas
        '
        Me.GroupBoxGas.Controls.Add(Me.txtTokenGas)
        Me.GroupBoxGas.Controls.Add(Me.lblTokenGas)
        Me.GroupBoxGas.Controls.Add(Me.txtUtenteGas)
        Me.GroupBoxGas.Controls.Add(Me.lblUtenteGas)
        Me.GroupBoxGas.Controls.Add(Me.txtLinkGas)
        Me.GroupBoxGas.Controls.Add(Me.lblLinkGas)
        Me.GroupBoxGas.Controls.Add(Me.cmbModalitaGas)
        Me.GroupBoxGas.Controls.Add(Me.lblModalitaGas)
        Me.GroupBoxGas.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxGas.Name = "GroupBoxGas"
        Me.GroupBoxGas.Size = New System.Drawing.Size(480, 160)
        Me.GroupBoxGas.TabIndex = 0
        Me.GroupBoxGas.TabStop = False
        Me.GroupBoxGas.Text = "GAS"
        '
        'txtTokenGas
        '
        Me.txtTokenGas.Location = New System.Drawing.Point(140, 130)
        Me.txtTokenGas.Name = "txtTokenGas"
        Me.txtTokenGas.Size = New System.Drawing.Size(200, 22)
        Me.txtTokenGas.TabIndex = 7
        Me.txtTokenGas.UseSystemPasswordChar = True
        '
        'lblTokenGas
        '
        Me.lblTokenGas.AutoSize = True
        Me.lblTokenGas.Location = New System.Drawing.Point(18, 133)
        Me.lblTokenGas.Name = "lblTokenGas"
        Me.lblTokenGas.Size = New System.Drawing.Size(103, 16)
        Me.lblTokenGas.TabIndex = 6
        Me.lblTokenGas.Text = "Token/Password"
        '
        'txtUtenteGas
        '
        Me.txtUtenteGas.Location = New System.Drawing.Point(140, 96)
        Me.txtUtenteGas.Name = "txtUtenteGas"
        Me.txtUtenteGas.Size = New System.Drawing.Size(200, 22)
        Me.txtUtenteGas.TabIndex = 5
        '
        'lblUtenteGas
        '
        Me.lblUtenteGas.AutoSize = True
        Me.lblUtenteGas.Location = New System.Drawing.Point(18, 99)
        Me.lblUtenteGas.Name = "lblUtenteGas"
        Me.lblUtenteGas.Size = New System.Drawing.Size(53, 16)
        Me.lblUtenteGas.TabIndex = 4
        Me.lblUtenteGas.Text = "Utente"
        '
        'txtLinkGas
        '
        Me.txtLinkGas.Location = New System.Drawing.Point(140, 62)
        Me.txtLinkGas.Name = "txtLinkGas"
        Me.txtLinkGas.Size = New System.Drawing.Size(320, 22)
        Me.txtLinkGas.TabIndex = 3
        '
        'lblLinkGas
        '
        Me.lblLinkGas.AutoSize = True
        Me.lblLinkGas.Location = New System.Drawing.Point(18, 65)
        Me.lblLinkGas.Name = "lblLinkGas"
        Me.lblLinkGas.Size = New System.Drawing.Size(97, 16)
        Me.lblLinkGas.TabIndex = 2
        Me.lblLinkGas.Text = "Link WebDav"
        '
        'cmbModalitaGas
        '
        Me.cmbModalitaGas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModalitaGas.FormattingEnabled = True
        Me.cmbModalitaGas.Location = New System.Drawing.Point(140, 28)
        Me.cmbModalitaGas.Name = "cmbModalitaGas"
        Me.cmbModalitaGas.Size = New System.Drawing.Size(180, 24)
        Me.cmbModalitaGas.TabIndex = 1
        '
        'lblModalitaGas
        '
        Me.lblModalitaGas.AutoSize = True
        Me.lblModalitaGas.Location = New System.Drawing.Point(18, 31)
        Me.lblModalitaGas.Name = "lblModalitaGas"
        Me.lblModalitaGas.Size = New System.Drawing.Size(66, 16)
        Me.lblModalitaGas.TabIndex = 0
        Me.lblModalitaGas.Text = "Modalità"
        '
        'GroupBoxPower
        '
        Me.GroupBoxPower.Controls.Add(Me.txtTokenPower)
        Me.GroupBoxPower.Controls.Add(Me.lblTokenPower)
        Me.GroupBoxPower.Controls.Add(Me.txtUtentePower)
        Me.GroupBoxPower.Controls.Add(Me.lblUtentePower)
        Me.GroupBoxPower.Controls.Add(Me.txtLinkPower)
        Me.GroupBoxPower.Controls.Add(Me.lblLinkPower)
        Me.GroupBoxPower.Controls.Add(Me.cmbModalitaPower)
        Me.GroupBoxPower.Controls.Add(Me.lblModalitaPower)
        Me.GroupBoxPower.Location = New System.Drawing.Point(12, 184)
        Me.GroupBoxPower.Name = "GroupBoxPower"
        Me.GroupBoxPower.Size = New System.Drawing.Size(480, 160)
        Me.GroupBoxPower.TabIndex = 1
        Me.GroupBoxPower.TabStop = False
        Me.GroupBoxPower.Text = "POWER"
        '
        'txtTokenPower
        '
        Me.txtTokenPower.Location = New System.Drawing.Point(140, 130)
        Me.txtTokenPower.Name = "txtTokenPower"
        Me.txtTokenPower.Size = New System.Drawing.Size(200, 22)
        Me.txtTokenPower.TabIndex = 7
        Me.txtTokenPower.UseSystemPasswordChar = True
        '
        'lblTokenPower
        '
        Me.lblTokenPower.AutoSize = True
        Me.lblTokenPower.Location = New System.Drawing.Point(18, 133)
        Me.lblTokenPower.Name = "lblTokenPower"
        Me.lblTokenPower.Size = New System.Drawing.Size(103, 16)
        Me.lblTokenPower.TabIndex = 6
        Me.lblTokenPower.Text = "Token/Password"
        '
        'txtUtentePower
        '
        Me.txtUtentePower.Location = New System.Drawing.Point(140, 96)
        Me.txtUtentePower.Name = "txtUtentePower"
        Me.txtUtentePower.Size = New System.Drawing.Size(200, 22)
        Me.txtUtentePower.TabIndex = 5
        '
        'lblUtentePower
        '
        Me.lblUtentePower.AutoSize = True
        Me.lblUtentePower.Location = New System.Drawing.Point(18, 99)
        Me.lblUtentePower.Name = "lblUtentePower"
        Me.lblUtentePower.Size = New System.Drawing.Size(53, 16)
        Me.lblUtentePower.TabIndex = 4
        Me.lblUtentePower.Text = "Utente"
        '
        'txtLinkPower
        '
        Me.txtLinkPower.Location = New System.Drawing.Point(140, 62)
        Me.txtLinkPower.Name = "txtLinkPower"
        Me.txtLinkPower.Size = New System.Drawing.Size(320, 22)
        Me.txtLinkPower.TabIndex = 3
        '
        'lblLinkPower
        '
        Me.lblLinkPower.AutoSize = True
        Me.lblLinkPower.Location = New System.Drawing.Point(18, 65)
        Me.lblLinkPower.Name = "lblLinkPower"
        Me.lblLinkPower.Size = New System.Drawing.Size(97, 16)
        Me.lblLinkPower.TabIndex = 2
        Me.lblLinkPower.Text = "Link WebDav"
        '
        'cmbModalitaPower
        '
        Me.cmbModalitaPower.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModalitaPower.FormattingEnabled = True
        Me.cmbModalitaPower.Location = New System.Drawing.Point(140, 28)
        Me.cmbModalitaPower.Name = "cmbModalitaPower"
        Me.cmbModalitaPower.Size = New System.Drawing.Size(180, 24)
        Me.cmbModalitaPower.TabIndex = 1
        '
        'lblModalitaPower
        '
        Me.lblModalitaPower.AutoSize = True
        Me.lblModalitaPower.Location = New System.Drawing.Point(18, 31)
        Me.lblModalitaPower.Name = "lblModalitaPower"
        Me.lblModalitaPower.Size = New System.Drawing.Size(66, 16)
        Me.lblModalitaPower.TabIndex = 0
        Me.lblModalitaPower.Text = "Modalità"
        '
        'chkMostra
        '
        Me.chkMostra.AutoSize = True
        Me.chkMostra.Location = New System.Drawing.Point(18, 353)
        Me.chkMostra.Name = "chkMostra"
        Me.chkMostra.Size = New System.Drawing.Size(190, 20)
        Me.chkMostra.TabIndex = 2
        Me.chkMostra.Text = "Mostra Token/Password"
        Me.chkMostra.UseVisualStyleBackColor = True
        '
        'btnSalva
        '
        Me.btnSalva.Location = New System.Drawing.Point(268, 350)
        Me.btnSalva.Name = "btnSalva"
        Me.btnSalva.Size = New System.Drawing.Size(105, 32)
        Me.btnSalva.TabIndex = 3
        Me.btnSalva.Text = "Salva"
        Me.btnSalva.UseVisualStyleBackColor = True
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Location = New System.Drawing.Point(387, 350)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(105, 32)
        Me.btnAnnulla.TabIndex = 4
        Me.btnAnnulla.Text = "Annulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'frmSettaggio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 397)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.btnSalva)
        Me.Controls.Add(Me.chkMostra)
        Me.Controls.Add(Me.GroupBoxPower)
        Me.Controls.Add(Me.GroupBoxGas)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettaggio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settaggio - Modalità di gestione letture"
        Me.GroupBoxGas.ResumeLayout(False)
        Me.GroupBoxGas.PerformLayout()
        Me.GroupBoxPower.ResumeLayout(False)
        Me.GroupBoxPower.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBoxGas As GroupBox
    Friend WithEvents txtTokenGas As TextBox
    Friend WithEvents lblTokenGas As Label
    Friend WithEvents txtUtenteGas As TextBox
    Friend WithEvents lblUtenteGas As Label
    Friend WithEvents txtLinkGas As TextBox
    Friend WithEvents lblLinkGas As Label
    Friend WithEvents cmbModalitaGas As ComboBox
    Friend WithEvents lblModalitaGas As Label
    Friend WithEvents GroupBoxPower As GroupBox
    Friend WithEvents txtTokenPower As TextBox
    Friend WithEvents lblTokenPower As Label
    Friend WithEvents txtUtentePower As TextBox
    Friend WithEvents lblUtentePower As Label
    Friend WithEvents txtLinkPower As TextBox
    Friend WithEvents lblLinkPower As Label
    Friend WithEvents cmbModalitaPower As ComboBox
    Friend WithEvents lblModalitaPower As Label
    Friend WithEvents chkMostra As CheckBox
    Friend WithEvents btnSalva As Button
    Friend WithEvents btnAnnulla As Button
End Class
