' A setup form installs a client front end on this computer. It collects the database name, SQL
' user, password, server and optional port, and confirms that a connection to that server
' succeeds. It then writes an install-location registry value through WMI, creates folders and
' sets their permissions, and copies program files and optionally logos and templates. Finally it
' creates shortcuts and writes an ini file. The install click handler drives these steps in order,
' reports progress through MeldungAnzeigen and logs each stage to gLogW, while global variables
' carry the entered values to helpers called later in the same handler.
Imports ADODB
Public Class FrontendInstallieren
    ''' <summary>
    ''' Holds the server name, with ",port" appended when a port is entered; it is built in
    ''' Eingabepruefung and copied to gServermitPort only after the connection test succeeds.
    ''' </summary>
    Dim strServer As String

    Private Sub Folderpath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Folderpath.Click

        ' Only an OK result replaces the path, so cancelling keeps the previous text, including
        ' the Program Files default set on load.
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Installationspfad.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub

    Private Sub InstallKPPAT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallKPPAT.Click

        Dim strRegServer As String
        Dim strFolder As String
        Dim objReg As Object
        Dim strexportfolder As String
        Dim Logospfad As String
        Dim Vorlagenpfad As String
        Dim Programmpfad As String

        ' From here on a failing statement falls through to the next one; Err is read after the
        ' registry write (earlier errors, including GetObject, are counted there as well), after
        ' the templates and after the ini file.
        On Error Resume Next
        'Prüfungen

        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank  an.")
            DBName.Focus()
            Exit Sub
        End If
        If DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
            Exit Sub
        End If
        If DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
            Exit Sub
        End If
        ' The three entries are stored globally before the connection test and the ini step, both
        ' of which run later in this handler.
        gSQLDBNAme = DBName.Text
        gSQLPasswort = DBPasswort.Text
        gSQLUser = DBBenutzer.Text

        ' The error counter starts at zero for each install attempt. Each failure block below adds
        ' one, and any nonzero total switches the closing message to the failure text.
        gFehler = 0
        'Minimum und Maximum des Fortschrittsbalkens
        Fortschritt.Minimum = 0
        ' The 0 to 100 range matches the percentages passed to MeldungAnzeigen, which rise from 5
        ' to 100 across the steps.
        Fortschritt.Maximum = 100

        Fortschritt.Visible = True
        Meldung.Visible = True
        'Prüfungen
        MeldungAnzeigen("Überprüfe Eingaben...", 5)
        ' Validation runs before anything is logged, written or copied, so a failed check leaves
        ' registry and disk untouched.
        If Eingabepruefung() = False Then
            Exit Sub
        End If
        gLogW.WriteLine(vbCrLf & "[" & System.DateTime.Now().ToString() & "] KPPPT-Frontendinstallation...")

        ' DirectoryName returns the folder of the running setup without a trailing backslash, and
        ' Logos\ and Vorlagen\ are appended directly to the result, so all source files are taken
        ' relative to the setup executable.
        Programmpfad = New System.IO.FileInfo(Application.ExecutablePath).DirectoryName() & gInstallationsOrdner
        Logospfad = Programmpfad & "Logos\"
        Vorlagenpfad = Programmpfad & "Vorlagen\"

        ' "." addresses the local machine in the WMI moniker, so the registry value is written on
        ' the computer running the setup.
        strRegServer = "."
        strFolder = "InstallLocation"
        gInstallPfad = Installationspfad.Text
        ' For example, C:\Programme becomes C:\Programme\ before gProgrammordner is appended,
        ' while a path that already ends in a backslash, such as D:\, is not doubled.
        If Strings.Right(gInstallPfad, 1) <> "\" Then gInstallPfad = gInstallPfad & "\"
        gInstallPfad = gInstallPfad & gProgrammordner

        strexportfolder = Exportpfad.Text
        ' An empty export field becomes just "\". The check before PruefeOrdner below treats that
        ' as no export folder, and gExportPfad then also receives "\".
        If Strings.Right(strexportfolder, 1) <> "\" Then strexportfolder = strexportfolder & "\"

        Meldung.Visible = True
        MeldungAnzeigen("Lege KPPPT-Registry-Objekte an...", 10)
        gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] KPPPT-Registry-Objekte anlegen...")
        ' objReg is late bound, so CreateKey and SetStringValue are resolved at run time against
        ' the WMI StdRegProv object.
        objReg = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" _
            & strRegServer & "\root\default:StdRegProv")

        'Registry für Autoupdate/ Setup aktualisieren

        'Key anlegen (HKEY_LOCAL_MACHINE)
        MeldungAnzeigen("Installationskey anlegen...", 20)
        objReg.CreateKey(HKEY_LOCAL_MACHINE, gRegKeyPath)
        'Stringvalue eintragen
        With objReg
            ' The value named InstallLocation receives the full install path, including
            ' gProgrammordner.
            .SetStringValue(HKEY_LOCAL_MACHINE, gRegKeyPath, strFolder, gInstallPfad)
        End With
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] KPPPT-Registry-Objekte konnten nicht angelegt werden, Fehler: " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
        Else
            gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] KPPPT-Registry-Objekte angelegt.")
        End If

        ' The folder, permission and copy calls below have no Err check of their own. An error
        ' raised in them stays in Err and is counted at the next check, which is the template
        ' check when templates are copied and otherwise the ini check.
        MeldungAnzeigen("Ordner anlegen...", 30)
        '' Ordnerstruktur kopieren
        PruefeOrdner(gInstallPfad, "Installationsordner")
        'Ordner Benutzerdaten für das Frontend ermitteln und setzen der NTFS-Berechtigungen
        RechteVergebenOrdner(gInstallPfad)
        'Exportordner für die Erstellung der Prüfberichte und Workpapers PDFs
        If strexportfolder <> "\" Then PruefeOrdner(strexportfolder, "Exportordner")
        MeldungAnzeigen("Dateien kopieren...", 40)
        'Dateien kopieren
        'Accdbs
        DateiKopieren(Programmpfad, gInstallPfad, "KPPPT.accde")
        'Favicon
        DateiKopieren(Programmpfad, gInstallPfad, "KPPPT.ico")
        'Dot-Dateien kopieren
        DateiKopieren(Programmpfad, gInstallPfad, "KPPPT.dot")
        DateiKopieren(Programmpfad, gInstallPfad, "UnZip32.dll")
        DateiKopieren(Programmpfad, gInstallPfad, "Zip32.dll")
        'Anlegen der Strukturen für die Prüfungsvorlagen

        PruefeOrdner(gInstallPfad & "Kundenvorlagen\Prüfungsebene\", "Kundenvorlagen")
        ' Both template subfolders are created whether or not the template option is checked.
        PruefeOrdner(gInstallPfad & "Kundenvorlagen\Prüfungsfallebene\", "Kundenvorlagen")

        If VorlagenLogosKopieren.Checked = True Then
            'Logodateien
            DateiKopieren(Logospfad, gInstallPfad, "LogoPT.bmp")
            DateiKopieren(Logospfad, gInstallPfad, "AktivPT.bmp")
            'Vorlagen
            Dim TDir As New System.IO.DirectoryInfo(Vorlagenpfad)
            Dim f As System.IO.FileInfo
            ' GetFiles returns only the top-level files of Vorlagen\, and each one is copied to
            ' the root of the install folder rather than into the Kundenvorlagen subfolders.
            For Each f In TDir.GetFiles()
                DateiKopieren(Vorlagenpfad, gInstallPfad, f.Name)
            Next f
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] Vorlagen konnten nicht kopiert werden, Fehler: " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            End If
        End If

        MeldungAnzeigen("Shell-Objekte anlegen...", 50)

        ' Wenn eine Verknüpfung erstellt werden soll.
        If (Verknuepfung.Checked) Then
            MeldungAnzeigen("Desktop-Verknüpfungen erstellen...", 60)
            VerknuepfungenAnlegen("Desktop")
        End If
        ' Wenn eine Verknüpfung im Startmenü erstellt werden soll.
        If (Startmenue.Checked) Then
            MeldungAnzeigen("Startmenu-Verknüpfungen erstellen...", 70)
            VerknuepfungenAnlegen("Startmenu")
        End If

        ' The export path is assigned before IniDateiSchreiben runs, so it is in place for the ini
        ' step.
        gExportPfad = strexportfolder


        ' Both progress messages are shown immediately before the single ini call.
        MeldungAnzeigen("Ini-Datei anlegen...", 80)

        MeldungAnzeigen("Verbindung zur Datenbank eintragen...", 90)

        IniDateiSchreiben()
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] INI-Datei konnte nicht erstellt werden, Fehler: " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
        End If
        'Aufräumen !!!
        objReg = Nothing
        MeldungAnzeigen("Fertig!", 100)
        ' A nonzero count only changes the message; steps that already succeeded are kept.
        If gFehler > 0 Then
            MsgBox("Die Installation der Anwendung KPPPT 6.06 ist fehlerhaft, bitte überprüfen Sie das Installationsprotokoll, das beim Schließen des Setups angezeigt wird.")
        Else
            MsgBox("Die Anwendung KPPPT 6.06 wurde installiert.")
        End If
        gLogW.WriteLine("[" & System.DateTime.Now().ToString() & "] KPPPT-Frontendinstallation beendet...")
        ' The form closes first, and then the caption of the cancel button on the Setup form
        ' changes to "Fertig".
        Me.Close()
        Setup.Abbrechen.Text = "Fertig"

    End Sub
    ''' <summary>
    ''' Returns True only when the install path and server are filled and the connection test
    ''' passes. For example, server "SRV\SQL" with port 1433 is tested as "SRV\SQL,1433", which is
    ''' SQL Server's host,port form.
    ''' </summary>
    Private Function Eingabepruefung() As Boolean
        '<Summary>
        'Aufruf vor dem Installationsvorgang und Prüfung der Eingaben.
        '</Summary>
        Eingabepruefung = True
        If Installationspfad.Text = "" Then
            MsgBox("Bitte geben Sie den Installationsordner an.")
            Installationspfad.Focus()
            ' An empty install path skips the server checks because they sit in the Else branch.
            Eingabepruefung = False
        Else


            If MeineServer.Text = "" Then
                MsgBox("Bitte geben Sie den Servernamen an.")
                MeineServer.Focus()
                Eingabepruefung = False
                Exit Function
            Else
                MeldungAnzeigen("Überprüfe Eingaben...", 10)
                'Prüfen, ob der ausgewählte Server tatsächlich über die KPPPT-Datenbank verfügt.
                strServer = MeineServer.Text
                If Len(Portnummer.Text) <> 0 Then strServer = strServer & "," & Portnummer.Text
                ' On failure the progress bar and message are hidden again, which returns the form
                ' to its input state.
                If Verbindung_pruefen(strServer, gProvider) = False Then
                    MsgBox("Der ausgewählte Server oder die Datenbank existiert nicht" & vbCrLf _
                          & "oder ist nicht erreichbar." & vbCrLf _
                          & "Bitte korrigieren Sie Ihre Eingabe.")
                    MeineServer.Focus()
                    Eingabepruefung = False
                    Meldung.Visible = False
                    Fortschritt.Visible = False

                Else
                    gServermitPort = strServer
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The same dialog instance is used for the install path, so its SelectedPath carries over from
    ''' the previous choice.
    ''' </summary>
    Private Sub Exportauswahl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exportauswahl.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Exportpfad.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Abbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Abbruch.Click
        Me.Close()
    End Sub

    Private Sub FrontendInstallieren_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Fortschritt.Visible = False
        Meldung.Visible = False
        ' The defaults are that templates and logos are copied and the install path is Program
        ' Files (x86); on 32-bit Windows this folder call returns the plain Program Files folder.
        VorlagenLogosKopieren.Checked = True
        Installationspfad.Text = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)

        Me.Text = "Installationsassistent KPP Prüfungstool SQL 6.06 (Netzwerkinstallation Client)"
        Ueberschrift.Text = "Bitte geben Sie die Informationen ein, die zum Erstellen der Ini-Datei notwendig sind." & vbCrLf & _
                            "Datenbankname, Benutzer und Passwort sind frei wählbar."
        Serversuche.Text = "in der Form SERVERNAME\INSTANZNAME bzw. IP-ADRESSE\INSTANZNAME manuell ein oder lassen Sie nach Datenbanken mit den oben angegebenen Eigenschaften suchen"

    End Sub

    Private Sub Server_suchen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Server_suchen.Click

        Dim SQLServer As String

        ' The same three fields are required here as for the install, and they are stored globally
        ' before Server_Vorhanden searches for servers.
        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank der Anwendung KPPPT an.")
            DBName.Focus()
            Exit Sub
        End If
        If DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
            Exit Sub
        End If
        If DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
            Exit Sub
        End If
        gSQLDBNAme = DBName.Text
        gSQLPasswort = DBPasswort.Text
        gSQLUser = DBBenutzer.Text

        Me.Cursor = Cursors.WaitCursor

        'Befüllung der Combobox mit SQL Servern im lokalen Netzwerk.
        SQLServer = Server_Vorhanden()

        ' An empty result means no server was found; the cursor is restored on this path and on
        ' the success path below.
        If SQLServer = "" Then
            MsgBox("Es wurde keine KPPPT-Datenbank auf erreichbaren SQL Servern gefunden. " & vbCrLf _
            & "Bitte stellen Sie sicher, dass die Installation der KPPPT-Datenbank-Komponente erfolgreich durchgeführt wurde." & vbCrLf & vbCrLf _
            & "Sollte dies sichergestellt sein und die Datenbank wurde dennoch nicht gefunden, so kann das daran liegen, " & vbCrLf _
            & "dass zur Verbindung auf den entsprechenden Server zusätzlich zu Servername und Instanzname eine Portangabe notwendig ist." & vbCrLf _
            & "Für diesen Fall können Sie später den kompletten Verbindungsstring auch manuell angeben.")
            Me.Cursor = Cursors.Default
            Exit Sub

        End If

        Me.Cursor = Cursors.Default
        ' A single match is selected automatically, while several matches open the list so the
        ' user can choose one.
        If MeineServer.Items.Count = 1 Then
            MeineServer.SelectedItem = MeineServer.Items(0)
        Else
            MeineServer.Focus()
            MeineServer.DroppedDown = True
        End If

    End Sub

    Private Sub VorlagenLogosKopieren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VorlagenLogosKopieren.CheckedChanged

    End Sub
End Class
