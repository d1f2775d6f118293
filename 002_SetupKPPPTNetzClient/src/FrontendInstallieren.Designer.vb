<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrontendInstallieren
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrontendInstallieren))
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Folderpath = New System.Windows.Forms.Button()
        Me.Installationspfad = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Verknuepfung = New System.Windows.Forms.CheckBox()
        Me.Startmenue = New System.Windows.Forms.CheckBox()
        Me.Exportauswahl = New System.Windows.Forms.Button()
        Me.Exportpfad = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.VorlagenLogosKopieren = New System.Windows.Forms.CheckBox()
        Me.DBBenutzer = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.DBPasswort = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Ueberschrift = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DBName = New System.Windows.Forms.TextBox()
        Me.Server_suchen = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Portnummer = New System.Windows.Forms.TextBox()
        Me.MeineServer = New System.Windows.Forms.ComboBox()
        Me.Serversuche = New System.Windows.Forms.Label()
        Me.Meldung = New System.Windows.Forms.Label()
        Me.Fortschritt = New System.Windows.Forms.ProgressBar()
        Me.Abbruch = New System.Windows.Forms.Button()
        Me.InstallKPPAT = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Folderpath
        '
        Me.Folderpath.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Folderpath.Location = New System.Drawing.Point(705, 33)
        Me.Folderpath.Name = "Folderpath"
        Me.Folderpath.Size = New System.Drawing.Size(139, 27)
        Me.Folderpath.TabIndex = 2
        Me.Folderpath.Text = "&Ordner auswählen"
        Me.Folderpath.UseVisualStyleBackColor = True
        '
        'Installationspfad
        '
        Me.Installationspfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Installationspfad.Location = New System.Drawing.Point(10, 35)
        Me.Installationspfad.Name = "Installationspfad"
        Me.Installationspfad.Size = New System.Drawing.Size(596, 23)
        Me.Installationspfad.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(488, 17)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Bitte geben Sie den Ordner an, in den die Anwendung installiert werden soll."
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(29, 204)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(598, 32)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 65)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(477, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Bitte geben Sie den Ordner an, in dem die Exportdateien entstehen sollen."
        '
        'Verknuepfung
        '
        Me.Verknuepfung.AutoSize = True
        Me.Verknuepfung.Checked = True
        Me.Verknuepfung.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Verknuepfung.Cursor = System.Windows.Forms.Cursors.No
        Me.Verknuepfung.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Verknuepfung.Location = New System.Drawing.Point(10, 126)
        Me.Verknuepfung.Name = "Verknuepfung"
        Me.Verknuepfung.Size = New System.Drawing.Size(381, 21)
        Me.Verknuepfung.TabIndex = 5
        Me.Verknuepfung.Text = "Soll eine Verknüpfung auf dem &Desktop erstellt werden?"
        Me.Verknuepfung.UseVisualStyleBackColor = True
        '
        'Startmenue
        '
        Me.Startmenue.AutoSize = True
        Me.Startmenue.Checked = True
        Me.Startmenue.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Startmenue.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Startmenue.Location = New System.Drawing.Point(10, 153)
        Me.Startmenue.Name = "Startmenue"
        Me.Startmenue.Size = New System.Drawing.Size(357, 21)
        Me.Startmenue.TabIndex = 6
        Me.Startmenue.Text = "Soll eine Verknüpfung im &Startmenü erstellt werden?"
        Me.Startmenue.UseVisualStyleBackColor = True
        '
        'Exportauswahl
        '
        Me.Exportauswahl.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Exportauswahl.Location = New System.Drawing.Point(705, 85)
        Me.Exportauswahl.Name = "Exportauswahl"
        Me.Exportauswahl.Size = New System.Drawing.Size(139, 27)
        Me.Exportauswahl.TabIndex = 4
        Me.Exportauswahl.Text = "O&rdner auswählen"
        Me.Exportauswahl.UseVisualStyleBackColor = True
        '
        'Exportpfad
        '
        Me.Exportpfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Exportpfad.Location = New System.Drawing.Point(10, 87)
        Me.Exportpfad.Name = "Exportpfad"
        Me.Exportpfad.Size = New System.Drawing.Size(596, 23)
        Me.Exportpfad.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(605, 36)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 17)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "\KPPPTSQL"
        '
        'VorlagenLogosKopieren
        '
        Me.VorlagenLogosKopieren.AutoSize = True
        Me.VorlagenLogosKopieren.Checked = True
        Me.VorlagenLogosKopieren.CheckState = System.Windows.Forms.CheckState.Checked
        Me.VorlagenLogosKopieren.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VorlagenLogosKopieren.Location = New System.Drawing.Point(10, 180)
        Me.VorlagenLogosKopieren.Name = "VorlagenLogosKopieren"
        Me.VorlagenLogosKopieren.Size = New System.Drawing.Size(508, 21)
        Me.VorlagenLogosKopieren.TabIndex = 69
        Me.VorlagenLogosKopieren.Text = "Sollen die Vorlagen und Logos ins Anwendungsverzeichnis kopiert werden? "
        Me.VorlagenLogosKopieren.UseVisualStyleBackColor = True
        '
        'DBBenutzer
        '
        Me.DBBenutzer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DBBenutzer.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBBenutzer.Location = New System.Drawing.Point(161, 318)
        Me.DBBenutzer.Name = "DBBenutzer"
        Me.DBBenutzer.Size = New System.Drawing.Size(447, 24)
        Me.DBBenutzer.TabIndex = 71
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(12, 349)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(69, 17)
        Me.Label12.TabIndex = 85
        Me.Label12.Text = "Passwort "
        '
        'DBPasswort
        '
        Me.DBPasswort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DBPasswort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBPasswort.Location = New System.Drawing.Point(161, 345)
        Me.DBPasswort.Name = "DBPasswort"
        Me.DBPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.DBPasswort.Size = New System.Drawing.Size(447, 24)
        Me.DBPasswort.TabIndex = 72
        Me.DBPasswort.UseSystemPasswordChar = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 323)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(102, 17)
        Me.Label11.TabIndex = 84
        Me.Label11.Text = "SQL-Benutzer "
        '
        'Ueberschrift
        '
        Me.Ueberschrift.AutoSize = True
        Me.Ueberschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ueberschrift.Location = New System.Drawing.Point(12, 252)
        Me.Ueberschrift.Name = "Ueberschrift"
        Me.Ueberschrift.Size = New System.Drawing.Size(89, 17)
        Me.Ueberschrift.TabIndex = 83
        Me.Ueberschrift.Text = "Frei wählbar:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(12, 296)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 17)
        Me.Label10.TabIndex = 82
        Me.Label10.Text = "Datenbankname"
        '
        'DBName
        '
        Me.DBName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DBName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBName.Location = New System.Drawing.Point(161, 291)
        Me.DBName.Name = "DBName"
        Me.DBName.Size = New System.Drawing.Size(447, 24)
        Me.DBName.TabIndex = 70
        '
        'Server_suchen
        '
        Me.Server_suchen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Server_suchen.Location = New System.Drawing.Point(703, 339)
        Me.Server_suchen.Name = "Server_suchen"
        Me.Server_suchen.Size = New System.Drawing.Size(142, 27)
        Me.Server_suchen.TabIndex = 75
        Me.Server_suchen.Text = "Server s&uchen"
        Me.Server_suchen.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(533, 459)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 17)
        Me.Label7.TabIndex = 81
        Me.Label7.Text = "Portnummer"
        '
        'Portnummer
        '
        Me.Portnummer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Portnummer.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Portnummer.Location = New System.Drawing.Point(624, 456)
        Me.Portnummer.Name = "Portnummer"
        Me.Portnummer.Size = New System.Drawing.Size(51, 24)
        Me.Portnummer.TabIndex = 74
        '
        'MeineServer
        '
        Me.MeineServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.MeineServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MeineServer.FormattingEnabled = True
        Me.MeineServer.Location = New System.Drawing.Point(12, 456)
        Me.MeineServer.Name = "MeineServer"
        Me.MeineServer.Size = New System.Drawing.Size(512, 24)
        Me.MeineServer.TabIndex = 73
        '
        'Serversuche
        '
        Me.Serversuche.AutoEllipsis = True
        Me.Serversuche.CausesValidation = False
        Me.Serversuche.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Serversuche.Location = New System.Drawing.Point(12, 397)
        Me.Serversuche.Name = "Serversuche"
        Me.Serversuche.Size = New System.Drawing.Size(596, 56)
        Me.Serversuche.TabIndex = 80
        Me.Serversuche.Text = resources.GetString("Serversuche.Text")
        '
        'Meldung
        '
        Me.Meldung.AutoSize = True
        Me.Meldung.BackColor = System.Drawing.Color.Transparent
        Me.Meldung.Location = New System.Drawing.Point(14, 531)
        Me.Meldung.Name = "Meldung"
        Me.Meldung.Size = New System.Drawing.Size(39, 13)
        Me.Meldung.TabIndex = 79
        Me.Meldung.Text = "Label3"
        '
        'Fortschritt
        '
        Me.Fortschritt.Location = New System.Drawing.Point(12, 507)
        Me.Fortschritt.Name = "Fortschritt"
        Me.Fortschritt.Size = New System.Drawing.Size(661, 19)
        Me.Fortschritt.TabIndex = 78
        '
        'Abbruch
        '
        Me.Abbruch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abbruch.Location = New System.Drawing.Point(514, 565)
        Me.Abbruch.Name = "Abbruch"
        Me.Abbruch.Size = New System.Drawing.Size(162, 31)
        Me.Abbruch.TabIndex = 77
        Me.Abbruch.Text = "Später &installieren"
        Me.Abbruch.UseVisualStyleBackColor = True
        '
        'InstallKPPAT
        '
        Me.InstallKPPAT.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstallKPPAT.Location = New System.Drawing.Point(188, 565)
        Me.InstallKPPAT.Name = "InstallKPPAT"
        Me.InstallKPPAT.Size = New System.Drawing.Size(162, 31)
        Me.InstallKPPAT.TabIndex = 76
        Me.InstallKPPAT.Text = "&Weiter"
        Me.InstallKPPAT.UseVisualStyleBackColor = True
        '
        'FrontendInstallieren
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(865, 619)
        Me.Controls.Add(Me.DBBenutzer)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.DBPasswort)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Ueberschrift)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.DBName)
        Me.Controls.Add(Me.Server_suchen)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Portnummer)
        Me.Controls.Add(Me.MeineServer)
        Me.Controls.Add(Me.Serversuche)
        Me.Controls.Add(Me.Meldung)
        Me.Controls.Add(Me.Fortschritt)
        Me.Controls.Add(Me.Abbruch)
        Me.Controls.Add(Me.InstallKPPAT)
        Me.Controls.Add(Me.VorlagenLogosKopieren)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Exportpfad)
        Me.Controls.Add(Me.Exportauswahl)
        Me.Controls.Add(Me.Startmenue)
        Me.Controls.Add(Me.Verknuepfung)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Installationspfad)
        Me.Controls.Add(Me.Folderpath)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrontendInstallieren"
        Me.Text = "Installationsassistent KPP Auswahltool 5.02 (Netzwerkinstallation Client)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Folderpath As System.Windows.Forms.Button
    Friend WithEvents Installationspfad As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Verknuepfung As System.Windows.Forms.CheckBox
    Friend WithEvents Startmenue As System.Windows.Forms.CheckBox
    Friend WithEvents Exportauswahl As System.Windows.Forms.Button
    Friend WithEvents Exportpfad As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents VorlagenLogosKopieren As System.Windows.Forms.CheckBox
    Friend WithEvents DBBenutzer As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents DBPasswort As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Ueberschrift As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DBName As System.Windows.Forms.TextBox
    Friend WithEvents Server_suchen As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Portnummer As System.Windows.Forms.TextBox
    Friend WithEvents MeineServer As System.Windows.Forms.ComboBox
    Friend WithEvents Serversuche As System.Windows.Forms.Label
    Friend WithEvents Meldung As System.Windows.Forms.Label
    Friend WithEvents Fortschritt As System.Windows.Forms.ProgressBar
    Friend WithEvents Abbruch As System.Windows.Forms.Button
    Friend WithEvents InstallKPPAT As System.Windows.Forms.Button

End Class
