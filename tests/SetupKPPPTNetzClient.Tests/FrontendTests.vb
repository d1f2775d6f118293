Imports System.IO
Imports Microsoft.Win32

''' <summary> Installing and removing the frontend through the client's forms. </summary>
Public Class FrontendTests
    Implements IDisposable, IClassFixture(Of SqlStandInFixture)

    ''' <summary>
    ''' The program login's password, both when creating the database and when filling the client
    ''' form.
    ''' </summary>
    Private Const Passwort As String = "Geheim1"
    ''' <summary>
    ''' A fresh target folder for each test instance. It is the install path, and its Export
    ''' subfolder is the export path.
    ''' </summary>
    Private ReadOnly mZiel As String = NeuerOrdner()

    Public Sub New()
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        ' Creates the OLE DB driver's CurrentVersion key so the client finds the driver. The False
        ' argument to DeleteSubKeyTree means no error when gRegKeyPath does not exist yet.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Microsoft OLE DB Driver for SQL Server\CurrentVersion").Close()
        Registry.LocalMachine.DeleteSubKeyTree(gRegKeyPath, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AllesSchliessen()
        If gLogW IsNot Nothing Then gLogW.Dispose()
        ' Removes the install entry again, so a later test never starts with one left behind.
        Registry.LocalMachine.DeleteSubKeyTree(gRegKeyPath, False)
    End Sub

    ''' <summary> The program login and its database on the stand-in as the database setup makes them. </summary>
    Private Shared Sub DatenbankAnlegen(pDatenbank As String, pBenutzer As String)
        ' Creates the database with the database setup's own forms under a Tmp folder of its own.
        ' Afterwards it disposes that setup's log writer and restores the test's Tmp for the
        ' client steps.
        Dim tmp As String = Environment.GetEnvironmentVariable("Tmp")
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        Ausfuehren(Sub()
                       AnbindungAusfuellen(pDatenbank, pBenutzer, Passwort).InstallDB.PerformClick()
                       SetupKPPPT_Netz.My.MyProject.Forms.Setup.Close()
                   End Sub)
        SetupKPPPT_Netz.AllgemeineFunktionen.gLogW.Dispose()
        Environment.SetEnvironmentVariable("Tmp", tmp)
    End Sub

    ''' <summary> Starts Setup, opens FrontendInstallieren and fills it in. </summary>
    Private Function Frontend(pDatenbank As String, pBenutzer As String) As FrontendInstallieren
        ' Reaches FrontendInstallieren through Frontend_Installation on the shown Setup.
        ' MeineServer is left untouched, so callers either click Server_suchen or set it
        ' themselves.
        Dim formulare = SetupKPPPT_Netz_Client.My.MyProject.Forms
        formulare.Setup.Show()
        formulare.Setup.Frontend_Installation.PerformClick()
        With formulare.FrontendInstallieren
            .DBName.Text = pDatenbank
            .DBBenutzer.Text = pBenutzer
            .DBPasswort.Text = Passwort
            .Installationspfad.Text = mZiel
            .Exportpfad.Text = Path.Combine(mZiel, "Export")
        End With
        Return formulare.FrontendInstallieren
    End Function

    Private Sub Installieren(pDatenbank As String, pBenutzer As String)
        Ausfuehren(Sub()
                       Dim f As FrontendInstallieren = Frontend(pDatenbank, pBenutzer)
                       f.Server_suchen.PerformClick()
                       Assert.Equal(Instanz, f.MeineServer.Text)
                       f.InstallKPPAT.PerformClick()
                   End Sub)
    End Sub

    <Fact>
    Public Sub installiert_Frontend()
        DatenbankAnlegen("KPPB4", "kppb4")
        Installieren("KPPB4", "kppb4")

        Assert.Equal("Die Anwendung KPPPT 6.06 wurde installiert.", Meldungen.Single())
        Dim programm As String = Path.Combine(mZiel, "KPPPTSQL")
        ' The install entry records the program folder with a trailing backslash plus two shortcut
        ' files. Each shortcut must target KPPPT.accde there, and each is deleted afterwards.
        Using schluessel = Registry.LocalMachine.OpenSubKey(gRegKeyPath)
            Assert.Equal(mZiel & "\KPPPTSQL\", schluessel.GetValue("InstallLocation"))
            For Each link In {"DesktopLink", "StartmenuLink"}
                Assert.Contains("TargetPath=" & mZiel & "\KPPPTSQL\KPPPT.accde", File.ReadAllLines(CStr(schluessel.GetValue(link))))
                File.Delete(CStr(schluessel.GetValue(link)))
            Next
        End Using
        ' Ordinal ordering makes the comparison independent of culture and of the order the file
        ' system lists files. Exactly these nine files must be present.
        Assert.Equal({"AktivPT.bmp", "KPPPT.accde", "KPPPT.dot", "KPPPT.ico", "KPPPT.ini", "LogoPT.bmp", "Pruefbericht.dot", "UnZip32.dll", "Zip32.dll"},
                     Directory.GetFiles(programm).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d, StringComparer.Ordinal))
        Assert.True(Directory.Exists(Path.Combine(programm, "Kundenvorlagen", "Prüfungsfallebene")))
        Assert.True(Directory.Exists(Path.Combine(mZiel, "Export")))
        ' Read in code page 1252, the same encoding INIDateiTests checks.
        Dim ini As String() = File.ReadAllLines(Path.Combine(programm, "KPPPT.ini"), Text.Encoding.GetEncoding(1252))
        Assert.Equal("[KPPPT]", ini(0))
        Assert.Contains("ExportPfad=" & Path.Combine(mZiel, "Export") & "\", ini)
        Assert.Contains("[Verbindungen]", ini)
        Assert.Contains("SQLServer1=" & Instanz, ini)
        Assert.Contains("VerbindungOLEDB1=Provider=MSOLEDBSQL;Persist Security Info=True;User ID=kppb4;Initial Catalog=KPPB4;Data Source=" & Instanz & ";Current Language=German", ini)
        ' The stored password is fVS of the password, followed by seven # characters.
        Assert.Contains("SQLPW1=" & fVS(Passwort) & "#######", ini)
        ' Fixing the count at 14 lines makes extra or missing keys fail the test even where every
        ' Contains check passes.
        Assert.Equal(14, ini.Length)
    End Sub

    <Fact>
    Public Sub installiert_nichts_ohne_gueltige_Verbindung()
        DatenbankAnlegen("KPPB4F", "kppb4f")
        ' Three failing clicks. The first has no server. The second has the server but a wrong
        ' password. The third has the right password but gProvider emptied, and it also ends in
        ' the unreachable message, so that message is counted twice after the first.
        Ausfuehren(Sub()
                       Dim f As FrontendInstallieren = Frontend("KPPB4F", "kppb4f")
                       f.InstallKPPAT.PerformClick()
                       f.MeineServer.Text = Instanz
                       f.DBPasswort.Text = "falsch"
                       f.InstallKPPAT.PerformClick()
                       f.DBPasswort.Text = Passwort
                       gProvider = ""
                       f.InstallKPPAT.PerformClick()
                   End Sub)

        Assert.Equal("Bitte geben Sie den Servernamen an.", Meldungen(0))
        Assert.Equal(2, Meldungen.Skip(1).Count(Function(m) m.StartsWith("Der ausgewählte Server oder die Datenbank existiert nicht")))
        Assert.False(Directory.Exists(Path.Combine(mZiel, "KPPPTSQL")))
        ' Nothing was installed: no program folder and no registry entry.
        Assert.Null(Registry.LocalMachine.OpenSubKey(gRegKeyPath))
    End Sub

    <Fact>
    Public Sub entfernt_Frontend()
        DatenbankAnlegen("KPPB5", "kppb5")
        Installieren("KPPB5", "kppb5")
        ' Reads the shortcut paths before closing everything and disposing gLogW. A new Tmp and a
        ' fresh Setup then uninstall through the entry the install left.
        Dim links As String()
        Using schluessel = Registry.LocalMachine.OpenSubKey(gRegKeyPath)
            links = {CStr(schluessel.GetValue("DesktopLink")), CStr(schluessel.GetValue("StartmenuLink"))}
        End Using
        AllesSchliessen()
        gLogW.Dispose()

        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        Ausfuehren(Sub()
                       SetupKPPPT_Netz_Client.My.MyProject.Forms.Setup.Show()
                       ' Deinstallieren is enabled once gRegKeyPath exists. Afterwards the folder,
                       ' both shortcuts and the entry must be gone.
                       Assert.True(SetupKPPPT_Netz_Client.My.MyProject.Forms.Setup.Deinstallieren.Enabled)
                       SetupKPPPT_Netz_Client.My.MyProject.Forms.Setup.Deinstallieren.PerformClick()
                   End Sub)

        Assert.Equal("Die Deinstallation der Anwendung KPP Prüfungstool SQL wurde vollständig durchfgeführt.", Meldungen.Single())
        Assert.False(Directory.Exists(Path.Combine(mZiel, "KPPPTSQL")))
        Assert.All(links, Sub(l) Assert.False(File.Exists(l)))
        Assert.Null(Registry.LocalMachine.OpenSubKey(gRegKeyPath))
    End Sub

End Class

''' <summary> The rules of INIDatei that KPPPT.ini rests on. </summary>
Public Class INIDateiTests

    <Fact>
    Public Sub WertSchreiben_ersetzt_Schluessel_und_ergaenzt_seinen_Abschnitt()
        Dim pfad As String = Path.Combine(NeuerOrdner(), "KPPPT.ini")
        Dim ini As New INIDatei(pfad)
        ' Section and key names match regardless of case. "kpppt"/"resize" replaces Resize=False
        ' in place, keeping the [KPPPT] header but taking the new key spelling. Zoom is inserted
        ' before [Verbindungen], and values may contain "=".
        ini.WertSchreiben("KPPPT", "Resize", "False")
        ini.WertSchreiben("Verbindungen", "DBName1", "A")
        ini.WertSchreiben("kpppt", "resize", "True")
        ini.WertSchreiben("KPPPT", "Zoom", "9")
        ini.WertSchreiben("Verbindungen", "VerbindungOLEDB1", "Provider=X;User ID=u")

        Assert.Equal({"[KPPPT]", "resize=True", "Zoom=9", "[Verbindungen]", "DBName1=A", "VerbindungOLEDB1=Provider=X;User ID=u"},
                     File.ReadAllLines(pfad, Text.Encoding.GetEncoding(1252)))
    End Sub

End Class
