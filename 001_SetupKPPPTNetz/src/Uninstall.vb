''' <summary>
''' Uninstalls the KPPPT database from a SQL Server. The user enters the database name, SQL user and
''' password from installation, which Eingabe_ok checks; those values are copied into the globals
''' gSQLDBNAme, gSQLUser and gSQLPasswort before a search or an uninstall runs. The server is either
''' typed in or found by FindSQLserversmitDatenbank, which fills MeineServer. Choosing or leaving a
''' server runs Felder_oeffnen, which enables the admin credential fields and the uninstall button.
''' Deinstallation then receives the server string and the admin credentials, after which the form
''' closes and the Setup form is updated.
''' </summary>
Public Class UnInstall

    Private Sub Uninstall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Me.Text = "Deinstallation der Anwendung KPPPT"
        Ueberschrift.Text = "Bitte geben Sie an, welchen Namen, welchen Benutzer und welches Passwort Sie bei der Installationfür die Datenbank der Anwendung KPPPT verwendet haben."
        Serversuche.Text = "Bitte geben Sie den Servernamen manuell ein oder lassen Sie nach Datenbanken mit den oben angegebenen Eigenschaften suchen"
        Label4.Text = "Bitte wählen Sie den Server aus, auf dem sich die KPPPT-Datenbank befindet und geben dann" _
                      & "Benutzername und Passwort eines Benutzers ein, der auf diesem Server administrative Rechte hat."

        gLogW.WriteLine("[" & Date.Now.ToString & "] Starte Deinstallation...")


        Meldung.Visible = False
        Fortschritt.Visible = False

        ' The form is shown and painted through DoEvents while disabled, so clicks queued during
        ' that pass are ignored.
        Me.Enabled = False
        Me.Show()
        Application.DoEvents()
        Me.Enabled = True

    End Sub


    Private Sub UnInstallDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnInstallDB.Click

        If Eingabe_ok() Then
            gSQLDBNAme = DBName.Text
            gSQLUser = DBBenutzer.Text
            gSQLPasswort = DBPasswort.Text
            ' Admin user and password are required only when integrated security is off.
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

            Fortschritt.Minimum = 0
            Fortschritt.Maximum = 100
            Fortschritt.Visible = True
            Meldung.Visible = True

            Dim Servername As String
            ' A port is appended after a comma, so server "db01" with port "1433" becomes "db01,
            ' 1433".
            If Portnummer.Text = "" Then
                Servername = MeineServer.Text
            Else
                Servername = MeineServer.Text & ", " & Portnummer.Text
            End If
            Deinstallation(Servername, txtUserID.Text, txtPwd.Text)

            ' After the form closes, the Setup form's uninstall button is disabled and its cancel
            ' button is relabelled, since the uninstall has run.
            Me.Close()
            Setup.Deinstallieren.Enabled = False
            Setup.Abbrechen.Text = "Fertig!"
        End If

    End Sub


    Private Sub chkIntSec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIntSec.CheckedChanged
        ' Integrated security uses the Windows login, so the SQL credential fields are disabled
        ' while it is checked.
        If chkIntSec.Checked Then
            txtPwd.Enabled = False
            txtUserID.Enabled = False
        Else
            txtPwd.Enabled = True
            txtUserID.Enabled = True
        End If
    End Sub


    Private Sub MeineServer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MeineServer.Leave
        Felder_oeffnen()
    End Sub


    ''' <summary>
    ''' Shared by the Leave and SelectedIndexChanged handlers, so typed and selected server names
    ''' enable the controls the same way.
    ''' </summary>
    Sub Felder_oeffnen()
        ' When data displays in the text box set appropriate
        ' input aid data
        If MeineServer.Text <> "" Then
            ' Enabling follows the checkbox so integrated security keeps the credential fields
            ' off.
            txtUserID.Enabled = Not chkIntSec.Checked
            txtPwd.Enabled = Not chkIntSec.Checked
            chkIntSec.Enabled = True

            FindInstance(MeineServer.Text)

            UnInstallDB.Enabled = True
        Else
            txtUserID.Enabled = False
            txtPwd.Enabled = False
            chkIntSec.Enabled = False
            UnInstallDB.Enabled = False
        End If
    End Sub


    Private Sub Abbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Abbruch.Click
        ' Errors are skipped so a failing log write still lets the form close.
        On Error Resume Next
        gLogW.WriteLine("[" & Date.Now.ToString & "] KPPPT-Deinstallation abgebrochen.")
        Me.Close()
    End Sub


    Private Sub MeineServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeineServer.SelectedIndexChanged
        Felder_oeffnen()
    End Sub


    Private Sub Suche_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Suche.Click
        If Eingabe_ok() Then
            gSQLDBNAme = DBName.Text
            gSQLUser = DBBenutzer.Text
            gSQLPasswort = DBPasswort.Text

            MeineServer.Items.Clear()
            FindSQLserversmitDatenbank()
            ' Only a single hit is selected automatically. With none or several, the fields stay
            ' disabled until the user picks a server, which then runs Felder_oeffnen.
            If MeineServer.Items.Count = 1 Then
                MeineServer.SelectedItem = MeineServer.Items.Item(0)
                txtUserID.Enabled = Not chkIntSec.Checked
                txtPwd.Enabled = Not chkIntSec.Checked
                chkIntSec.Enabled = True
                UnInstallDB.Enabled = True
            Else
                txtUserID.Enabled = False
                txtPwd.Enabled = False
                chkIntSec.Enabled = False
                UnInstallDB.Enabled = False
            End If

        End If

    End Sub


    Private Function Eingabe_ok() As Boolean
        ' Fields are checked in order. The first empty one is reported and focused, and True is
        ' returned only when all three have text.
        Eingabe_ok = False
        If DBName.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für die Datenbank an.")
            DBName.Focus()
        ElseIf DBBenutzer.Text = "" Then
            MsgBox("Bitte geben Sie den gewünschten Namen für den SQL-Benutzer an.")
            DBBenutzer.Focus()
        ElseIf DBPasswort.Text = "" Then
            MsgBox("Bitte geben Sie das gewünschte Passwort für den SQL-Benutzer an.")
            DBPasswort.Focus()
        Else
            Eingabe_ok = True
        End If

    End Function

End Class
