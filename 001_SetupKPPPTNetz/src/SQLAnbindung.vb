' Collects the settings for installing the backend database on a SQL Server and hands them to
' DB_Anhaengen_SQL. On load the server list is copied from Setup.LocalServers; picking a server or
' leaving the server box runs Felder_oeffnen, which unlocks the login fields and fills the data
' and log folders. The checkboxes switch between SQL login and integrated security, and between
' the sample database and a backup file. T1 to T4 together form an 18-character license key and
' move focus on their own. InstallDB_Click checks the inputs in a fixed order and stops at the
' first gap before starting the install.
Imports Microsoft.Win32

Public Class SQLAnbindung

#Region "Form"

    Private Sub SQLAnbindung_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Fortschritt.Visible = False
        Meldung.Visible = False
        ' The form is shown and disabled, and DoEvents lets it paint, so the user sees it while
        ' the server list is filled.
        Me.Show()
        Me.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        'Alle verfuegbaren SQL-Server in die Combobox einlesen

        Dim server As Object
        For Each server In Setup.LocalServers.Items

            MeineServer.Items.Add(server)
        Next

        ' A single server is preselected, which raises SelectedIndexChanged and so runs
        ' Felder_oeffnen. With zero or several servers the login fields and the install button
        ' stay locked until a server is chosen.
        If MeineServer.Items.Count = 1 Then
            MeineServer.SelectedItem = MeineServer.Items.Item(0)
        Else
            txtUserID.Enabled = False
            txtPwd.Enabled = False
            chkIntSec.Enabled = False
            InstallDB.Enabled = False
        End If
        ' The sample database is the default. If this changes the checkbox state,
        ' MusterDB_CheckedChanged locks and clears the backup-file fields.
        MusterDB.Checked = True
        Me.Enabled = True

    End Sub


    ''' <summary>
    ''' Typing a server name does not change SelectedIndex, so leaving the box also refreshes the
    ''' fields.
    ''' </summary>
    Private Sub MeineServer_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeineServer.Leave
        Felder_oeffnen()
    End Sub


    Private Sub Abbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Abbruch.Click
        'Abbruch == nur schreiben, dass benutzer abgebrochen
        On Error Resume Next
        gLogW.WriteLine("[" & Date.Now.ToString & "] KPPPT-Backendinstallation abgebrochen." & vbCrLf)
        Me.Close()
    End Sub

    Sub Felder_oeffnen()

        Dim Instance As String

        ' Any non-empty server text counts, including a name typed by hand.
        If MeineServer.Text <> "" Then
            InstallDB.Enabled = True
            ' The login boxes start out following the integrated-security checkbox, just as
            ' chkIntSec_CheckedChanged does later.
            txtUserID.Enabled = Not chkIntSec.Checked
            txtPwd.Enabled = Not chkIntSec.Checked
            chkIntSec.Enabled = True
            InstallDB.Enabled = True
            ' The instance from FindInstance is passed to GetDataRoot under "DefaultData" and
            ' "DefaultLog" to prefill both paths. The user can still overwrite them through
            ' DataPath and LogPath.
            Instance = FindInstance(MeineServer.Text)
            Datenpfad.Text = GetDataRoot(Instance, "DefaultData")
            LogFilePfad.Text = GetDataRoot(Instance, "DefaultLog")
        Else
            InstallDB.Enabled = False
            txtUserID.Enabled = False
            txtPwd.Enabled = False
            chkIntSec.Enabled = False
            InstallDB.Enabled = False
            Instance = ""
            Datenpfad.Text = ""
            LogFilePfad.Text = ""
        End If
    End Sub

    Private Sub MeineServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeineServer.SelectedIndexChanged
        Felder_oeffnen()

    End Sub
#End Region

#Region "Checkboxen"


    Private Sub chkIntSec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIntSec.CheckedChanged

        ' With integrated security the SQL user and password are not asked for, and
        ' InstallDB_Click skips their checks.
        If chkIntSec.Checked Then
            txtPwd.Enabled = False
            txtUserID.Enabled = False
        Else
            txtPwd.Enabled = True
            txtUserID.Enabled = True
        End If
    End Sub

    Private Sub MusterDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MusterDB.CheckedChanged
        ' Clearing Sicherungpfad keeps an earlier backup choice from surviving after switching
        ' back to the sample database.
        If MusterDB.Checked Then
            Sicherungpfad.Enabled = False
            BackupPath.Enabled = False
            Sicherungpfad.Text = ""
        Else
            Sicherungpfad.Enabled = True
            BackupPath.Enabled = True
        End If
    End Sub

#End Region

    Private Sub T1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T1.TextChanged
        ' Each key box hands focus to the next tab stop once it is full, without wrapping. The
        ' lengths are 5, 4, 6 and 3.
        If Len(T1.Text) = 5 Then
            Me.SelectNextControl(T1, True, True, False, False)
        End If

    End Sub

    Private Sub T2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T2.TextChanged
        If Len(T2.Text) = 4 Then
            Me.SelectNextControl(T2, True, True, False, False)
        End If
    End Sub

    Private Sub T3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T3.TextChanged
        If Len(T3.Text) = 6 Then
            Me.SelectNextControl(T3, True, True, False, False)
        End If
    End Sub

    Private Sub T4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T4.TextChanged
        If Len(T4.Text) = 3 Then
            Me.SelectNextControl(T4, True, True, False, False)
        End If
    End Sub

    Private Sub InstallDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallDB.Click

        'Namen prüfen
        If Not chkIntSec.Checked Then
            If txtUserID.Text = "" Then
                MsgBox("Bitte geben Sie den SQL-Benutzer an.")
                txtUserID.Focus()
                Exit Sub
            End If

            If txtPwd.Text = "" Then
                MsgBox("Bitte geben Sie das Passwort an.")
                txtPwd.Focus()
                Exit Sub
            End If
        End If

        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank an.")
            DBName.Focus()
            Exit Sub
        End If

        If DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
            Exit Sub
        End If

        'Pwd prüfen
        If DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
            Exit Sub
        End If
        If DBPasswortWiederholung.Text = "" Then
            MsgBox("Bitte wiederholen Sie das gewünschte Passwort für den SQL-Benutzer.")
            DBPasswortWiederholung.Focus()
            Exit Sub
        End If
        ' Both password boxes are already known to be non-empty here, so this catches only a
        ' mismatch.
        If DBPasswort.Text <> DBPasswortWiederholung.Text Then
            MsgBox("Die eingegebenen Passwörter stimmen nicht überein, bitte korrigieren Sie Ihre Eingabe.")
            DBPasswort.Focus()
            Exit Sub
        End If
        'Pfadeingaben pruefen
        If Datenpfad.Text = "" Then
            MsgBox("Bitte geben Sie den Pfad, an dem die Datendatei liegen soll.")
            Datenpfad.Focus()
            Exit Sub
        End If
        If LogFilePfad.Text = "" Then
            MsgBox("Bitte geben Sie den Pfad, an dem die Logfile liegen soll.")
            LogFilePfad.Focus()
            Exit Sub
        End If

        ' A backup file is required only when restoring instead of using the sample database.
        If Not MusterDB.Checked Then
            If Sicherungpfad.Text = "" Then
                MsgBox("Bitte wählen Sie die Sicherungsdatei aus, die Sie verwenden wollen.")
                BackupPath.Focus()
                Exit Sub
            End If
        End If

        If MusterDB.Checked Then
            ' The four parts give 5+4+6+3 = 18 characters when every box is full. The key is read
            ' only for the sample database.
            vKey.Text = T1.Text & T2.Text & T3.Text & T4.Text

            ' An empty key is accepted, and per the message below a trial version is installed.
            If Len(vKey.Text) > 0 Then
                ' A partly filled key, for example 17 characters, is rejected before GueltigerKey
                ' is called.
                If Len(vKey.Text) <> 18 Then
                    'Mitteilung, dass Key ungueltig
                    MsgBox("Sie haben keinen gültigen Lizenzschlüssel eingegeben," & vbCrLf &
                        "bitte überprüfen Sie Ihre Eingabe oder " & vbCrLf & "lassen Sie den Lizenzschlüssel leer. " _
                         & vbCrLf & "In diesem Fall wird eine Testversion installiert," & vbCrLf _
                         & "deren Gültigkeit auf 60 Tage begrenzt ist.", , "KPP Auswahltool")
                    Exit Sub
                End If
                If GueltigerKey(vKey.Text) = False Then
                    'Mitteilung, dass Key ungueltig
                    MsgBox("Sie haben keinen gültigen Lizenzschlüssel eingegeben," & vbCrLf &
                        "bitte überprüfen Sie Ihre Eingabe oder " & vbCrLf & "lassen Sie den Lizenzschlüssel leer. " _
                        & vbCrLf & "In diesem Fall wird eine Testversion installiert," & vbCrLf _
                        & "deren Gültigkeit auf 60 Tage begrenzt ist.", , "KPP Auswahltool")
                    Exit Sub
                End If

            End If
        End If
        ' The bar is shown with a range of 0 to 100 just before the install starts.
        Fortschritt.Minimum = 0
        Fortschritt.Maximum = 100
        Fortschritt.Visible = True

        ' The server, password, user ID and port are taken straight from the form fields.
        DB_Anhaengen_SQL(MeineServer.Text, txtPwd.Text, txtUserID.Text, Portnummer.Text)

        ' This line is written once DB_Anhaengen_SQL returns.
        gLogW.WriteLine("[" & Date.Now.ToString & "] KPPPT-Backendinstallation beendet.")
    End Sub


    Private Sub DataPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataPath.Click
        ' One folder dialog serves both the data-path and the log-path buttons. Cancelling keeps
        ' the current text.
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Datenpfad.Text = FolderBrowserDialog1.SelectedPath
        End If


    End Sub

    Private Sub LogPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogPath.Click
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            LogFilePfad.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub


    Private Sub BackupPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackupPath.Click
        ' BackupPath is enabled only while MusterDB is unchecked, so a file is picked only for the
        ' restore case.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Sicherungpfad.Text = OpenFileDialog1.FileName
        End If
    End Sub
End Class
