Imports System.IO
Imports Microsoft.Win32

''' <summary> The database setup through its own forms and module. </summary>
Public Class DatenbankTests
    Implements IDisposable, IClassFixture(Of SqlStandInFixture)

    ''' <summary>
    ''' Every test uses this password for the program login. It fills the form with it and later
    ''' checks whether that login can or cannot connect.
    ''' </summary>
    Private Const Passwort As String = "Geheim1"

    Public Sub New()
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
    End Sub

    ''' <summary>
    ''' Runs after each test. It closes what the test left open and disposes gLogW when one was
    ''' created, so the next test does not inherit this test's writer.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AllesSchliessen()
        If gLogW IsNot Nothing Then gLogW.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the connection form and clicks InstallDB. With a backup path, MusterDB is unchecked
    ''' first and Sicherungpfad is set to that file. The empty default leaves the form as
    ''' AnbindungAusfuellen filled it.
    ''' </summary>
    Private Sub Installieren(pDatenbank As String, pBenutzer As String, Optional pSicherung As String = "")
        Ausfuehren(Sub()
                       Dim f As SQLAnbindung = AnbindungAusfuellen(pDatenbank, pBenutzer, Passwort)
                       If pSicherung <> "" Then
                           f.MusterDB.Checked = False
                           f.Sicherungpfad.Text = pSicherung
                       End If
                       f.InstallDB.PerformClick()
                   End Sub)
    End Sub

    Private Function Datei(pDatenbank As String) As String
        Return Path.Combine(Datenordner(), "DATA", pDatenbank & ".mdf")
    End Function

    ''' <summary> A backup of another database, with a licence row and a second table. </summary>
    Private Function FremdeSicherung() As String
        Dim pfad As String = Path.Combine(NeuerOrdner(), "Kunde.bak")
        File.WriteAllLines(pfad, {"SQL Server stand-in backup", "Database" & vbTab & "KPPPT", "BackupSetId" & vbTab & Guid.NewGuid().ToString(),
            "File" & vbTab & "KPPPT" & vbTab & "D", "File" & vbTab & "KPPPT_log" & vbTab & "L",
            "Table" & vbTab & "_tabVersion" & vbTab & "DBK" & vbTab & "DBD", "Row" & vbTab & "Lizenz" & vbTab & "Datum",
            "Table" & vbTab & "Kunden" & vbTab & "Name", "Row" & vbTab & "Kunde 1"})
        Return pfad
    End Function

    <Fact>
    Public Sub Start_listet_SQL_Server_dieses_Rechners()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetupKPPPTNetz.exe")
        Dim protokoll As String = StartenBisProtokoll(exe, NeuerOrdner(), "Systemprüfung abgeschlossen")

        Assert.Contains("Server zu Auswahlliste hinzugefügt: " & Instanz, protokoll)
    End Sub

    <Fact>
    Public Sub legt_Datenbank_mit_Testzeitraum_an()
        Ausfuehren(Sub()
                       Dim f As SQLAnbindung = AnbindungAusfuellen("KPPA2", "kppa2", Passwort)
                       Assert.Contains(Instanz, SetupKPPPT_Netz.My.MyProject.Forms.Setup.OfficePfad.Text)
                       Assert.Equal(Instanz, f.MeineServer.Text)
                       Assert.Equal(Path.Combine(Datenordner(), "DATA"), f.Datenpfad.Text)
                       f.InstallDB.PerformClick()
                       Assert.Equal("Fertig!", f.Meldung.Text)
                   End Sub)

        ' Single throws unless the new database holds exactly one row. Splitting a line
        ' "Row<tab>\N<tab>value" by tab gives zeile(0) = "Row", zeile(1) = "\N" and zeile(2) = the
        ' value passed to fES.
        Dim zeile As String() = Zeilen(Datei("KPPA2")).Single().Split(CChar(vbTab))
        Assert.Equal("\N", zeile(1))
        ' Only the date parts are compared: the value must fall on today plus 60 days.
        Assert.Equal(Date.Now.AddDays(60).Date, CDate(fES(zeile(2))).Date)
        Assert.True(File.Exists(Path.Combine(Datenordner(), "Log", "KPPA2.ldf")))
        ' Verbinden names no database here, so the login lands in KPPA2 only if the setup made it
        ' the login's default database.
        Using verbindung = Verbinden("kppa2", Passwort)
            Assert.Equal("KPPA2", verbindung.Database)
        End Using
        Assert.Empty(Meldungen)
    End Sub

    <Fact>
    Public Sub Datenordner_ohne_DefaultData_aus_SQLDataRoot()
        Const schluessel As String = "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL15.SQLEXPRESS\MSSQLServer"
        ' Keeps the old value so the Finally block can restore it; otherwise later tests would
        ' meet a registry with DefaultData missing.
        Dim vorher As Object = Registry.LocalMachine.OpenSubKey(schluessel).GetValue("DefaultData")
        Registry.LocalMachine.OpenSubKey(schluessel, True).DeleteValue("DefaultData")
        Try
            LogDatei_Bereitstellen()
            Assert.Equal(Datenordner() & "\DATA\", GetDataRoot("SQLEXPRESS", "DefaultData"))
            Assert.Equal(Path.Combine(Datenordner(), "Log"), GetDataRoot("SQLEXPRESS", "DefaultLog"))
        Finally
            Registry.LocalMachine.OpenSubKey(schluessel, True).SetValue("DefaultData", vorher)
        End Try
    End Sub

    <Fact>
    Public Sub weist_falsche_Schluessel_ab()
        ' Two rejected inputs: first four filled but wrong values, then only the first value set
        ' and the other three empty. Each pass runs separately and closes the form, so one message
        ' per pass is expected.
        For Each schluessel In {({"11111", "1111", "111111", "111"}), ({"123", "", "", ""})}
            Ausfuehren(Sub()
                           Dim f As SQLAnbindung = AnbindungAusfuellen("KPPKEY", "kppkey", Passwort)
                           f.T1.Text = schluessel(0)
                           f.T2.Text = schluessel(1)
                           f.T3.Text = schluessel(2)
                           f.T4.Text = schluessel(3)
                           f.InstallDB.PerformClick()
                           f.Close()
                       End Sub)
        Next

        ' Both messages are the licence-key refusal. Neither the data file nor the login may exist
        ' afterwards; Verbinden returns Nothing because the login is refused.
        Assert.Equal(2, Meldungen.Count)
        Assert.All(Meldungen, Sub(m) Assert.StartsWith("Sie haben keinen gültigen Lizenzschlüssel eingegeben", m))
        Assert.False(File.Exists(Datei("KPPKEY")))
        Assert.Null(Verbinden("kppkey", Passwort))
    End Sub

    <Fact>
    Public Sub prueft_Eingaben_und_Anmeldung()
        Ausfuehren(Sub()
                       ' Three clicks, each breaking one input after the previous one is put
                       ' right: the password repeat, then the database name, then the admin
                       ' password. Meldungen keeps their order, so indexes 0 to 2 match the
                       ' clicks.
                       Dim f As SQLAnbindung = AnbindungAusfuellen("KPPIN", "kppin", Passwort)
                       f.DBPasswortWiederholung.Text = "anders"
                       f.InstallDB.PerformClick()
                       f.DBPasswortWiederholung.Text = Passwort
                       f.DBName.Text = ""
                       f.InstallDB.PerformClick()
                       f.DBName.Text = "KPPIN"
                       f.txtPwd.Text = "falsch"
                       f.InstallDB.PerformClick()
                       f.Close()
                   End Sub)

        Assert.StartsWith("Die eingegebenen Passwörter stimmen nicht überein", Meldungen(0))
        Assert.Equal("Bitte geben Sie den gewünschten Namen für die Datenbank an.", Meldungen(1))
        ' A wrong admin password is reported with the same message as an unreachable server or
        ' database.
        Assert.StartsWith("Der ausgewählte Server oder die Datenbank existiert nicht oder ist nicht erreichbar", Meldungen(2))
        Assert.False(File.Exists(Datei("KPPIN")))
        Assert.Null(Verbinden("kppin", Passwort))
    End Sub

    <Fact>
    Public Sub ersetzt_vorhandene_Datenbank_nach_Rueckfrage()
        Installieren("KPPA3", "kppa3")
        ' Appends a Marker table line, so the test can tell a replaced database from a kept one.
        File.AppendAllText(Datei("KPPA3"), "Table" & vbTab & "Marker" & vbTab & "X" & vbLf)
        ' The answer is set before the second install, so the question about the existing KPPA3
        ' gets OK.
        Antworte(DialogResult.OK)
        Installieren("KPPA3", "kppa3")

        Assert.Contains("existiert bereits eine Datenbank mit dem Namen KPPA3", Meldungen.Single())
        ' Marker is gone and the single row again carries a date 60 days ahead, so the second
        ' install really replaced the file.
        Assert.DoesNotContain("Marker", File.ReadAllText(Datei("KPPA3")))
        Assert.Equal(Date.Now.AddDays(60).Date, CDate(fES(Zeilen(Datei("KPPA3")).Single().Split(CChar(vbTab))(2))).Date)
    End Sub

    <Fact>
    Public Sub Abbrechen_bei_fremder_Sicherung_behaelt_Datenbank()
        ' The first install restores the foreign backup. The second, plain install then asks about
        ' that backup, and Cancel keeps the database as restored.
        Installieren("KPPA3B", "kppa3b", FremdeSicherung())
        Antworte(DialogResult.Cancel)
        Installieren("KPPA3B", "kppa3b")

        Assert.Contains("stammt nicht von dieser Datenbank", Meldungen.Single())
        ' The kept database keeps its licence: no trial is written into it.
        Assert.Equal({"Row" & vbTab & "Lizenz" & vbTab & "Datum", "Row" & vbTab & "Kunde 1"}, Zeilen(Datei("KPPA3B")))
    End Sub

    <Fact>
    Public Sub stellt_gewaehlte_Sicherung_mit_ihrer_Lizenz_her()
        ' Restoring the foreign backup under a new name brings both of its rows across unchanged
        ' and adds no trial row. The program login can connect, and no message comes up.
        Installieren("KPPA4", "kppa4", FremdeSicherung())

        Assert.Equal({"Row" & vbTab & "Lizenz" & vbTab & "Datum", "Row" & vbTab & "Kunde 1"}, Zeilen(Datei("KPPA4")))
        Assert.NotNull(Verbinden("kppa4", Passwort))
        Assert.Empty(Meldungen)
    End Sub

    <Fact>
    Public Sub sucht_und_entfernt_Datenbank_und_Benutzer()
        Installieren("KPPA5", "kppa5")
        Ausfuehren(Sub()
                       SetupKPPPT_Netz.My.MyProject.Forms.Setup.Deinstallieren.PerformClick()
                       Dim u As UnInstall = SetupKPPPT_Netz.My.MyProject.Forms.UnInstall
                       u.DBName.Text = "KPPA5"
                       u.DBBenutzer.Text = "kppa5"
                       u.DBPasswort.Text = "falsch"
                       u.Suche.PerformClick()
                       Assert.Equal(0, u.MeineServer.Items.Count)
                       u.DBPasswort.Text = Passwort
                       u.Suche.PerformClick()
                       Assert.Equal(Instanz, u.MeineServer.Text)
                       u.txtUserID.Text = AdminLogin
                       u.txtPwd.Text = AdminPasswort
                       u.UnInstallDB.PerformClick()
                   End Sub)

        Assert.Equal("Die Deinstallation der Anwendung KPPPT wurde vollständig durchfgeführt.", Meldungen.Single())
        Assert.False(File.Exists(Datei("KPPA5")))
        Assert.False(File.Exists(Path.Combine(Datenordner(), "Log", "KPPA5.ldf")))
        Assert.Null(Verbinden("kppa5", Passwort))
        ' A Using block accepts Nothing. The admin is refused on KPPA5, so the database itself is
        ' gone, not only the program login.
        Using admin = Verbinden(AdminLogin, AdminPasswort, "KPPA5")
            Assert.Null(admin)
        End Using
    End Sub

End Class

''' <summary> Abbrechen closes the log, offers to show it and closes the window. </summary>
Public Class AbbrechenTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        AllesSchliessen()
    End Sub

    <Fact>
    Public Sub Abbrechen_zeigt_Protokoll_und_schliesst()
        ' Sets Tmp here because this class has no constructor that does it.
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        Ausfuehren(Sub()
                       SetupKPPPT_Netz.My.MyProject.Forms.Setup.Show()
                       ' The answer is queued before the click so the question Abbrechen raises
                       ' gets Yes. When PerformClick returns, no form may remain open.
                       Antworte(DialogResult.Yes)
                       SetupKPPPT_Netz.My.MyProject.Forms.Setup.Abbrechen.PerformClick()
                       Assert.Equal(0, Application.OpenForms.Count)
                   End Sub)

        Assert.Equal("Installationsprotokoll ansehen?", Meldungen.Single())
        ' Abbrechen closed the writer, so writing throws. Answering Yes started notepad.exe with
        ' gLogdatei.
        Assert.Throws(Of ObjectDisposedException)(Sub() gLogW.WriteLine())
        Assert.True(Gestartet("notepad.exe", gLogdatei))
    End Sub

End Class
