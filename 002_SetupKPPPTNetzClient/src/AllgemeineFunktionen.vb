Imports ADODB
Imports System.IO
Imports System
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports Microsoft.Win32


Module AllgemeineFunktionen

    ''' <summary>
    ''' gAlleServer is rebuilt by Server_Vorhanden as a list of reachable servers, each entry
    ''' preceded by vbCrLf. It stays empty when no server passes ProgrammDBVorhanden.
    ''' </summary>
    Public gAlleServer, gUpdatepfad As String
    ''' <summary>
    ''' Shared error counter. Most helpers here add 1 to it when a step fails instead of throwing,
    ''' so callers read it after a sequence of steps to see whether anything went wrong.
    ''' Deinstallation resets it to 0 before it starts.
    ''' </summary>
    Public gFehler As Integer
    Public gProvider, gProviderODBC, gLogdatei, gAccesspfad As String
    ''' <summary>
    ''' gLogFS and gLogW are opened only by LogDatei_Bereitstellen, and nearly every method here
    ''' writes to gLogW. LogDatei_Bereitstellen must therefore run before any other method in this
    ''' module.
    ''' </summary>
    Public gLogFS As FileStream
    Public gLogW As StreamWriter
    ''' <summary>
    ''' These values are concatenated straight into connection strings and file paths. gInstallPfad
    ''' is used with a file name appended directly (gInstallPfad &amp; "KPPPT.ini"), so it must end
    ''' with a backslash. gSQLUser, gSQLPasswort and gSQLDBNAme must be set before Server_Vorhanden,
    ''' ProgrammDBVorhanden or Verbindung_pruefen run.
    ''' </summary>
    Public gSQLUser, gSQLDBNAme, gSQLPasswort, gSicherungspfad, gExportPfad, gInstallPfad, gServermitPort As String

    ''' <summary>
    ''' IniDateiSchreiben declares a local variable with this same name, so writing the INI file
    ''' never assigns this module-level field.
    ''' </summary>
    Public myINIDatei As INIDatei

    Public Const gInstallationsOrdner As String = "\KPPPT606\" 'Default-Installationsordner
    Public Const gProgrammkuerzel As String = "KPPPT"
    Public Const gBAKDateiname As String = "SQLDB\KPPPTLeer606.bak"
    Public Const gVersion As String = "6.06"
    Public Const gSetupversion As String = " - Setupversion 6.06 vom 16.01.2023"
    Public Const gInstArt As String = "(Netzwerkinstallation Client)"
    Public Const gRegKeyPath As String = "SOFTWARE\LORDAVEX\KPPPTSQL"
    Public Const gProgrammordner As String = "KPPPTSQL\"
    Public Const gLinkName As String = "KPP Prüfungstool SQL"
    ''' <summary>
    ''' Handle value for the HKEY_LOCAL_MACHINE hive, in the form the WMI StdRegProv methods expect
    ''' as their first argument in VerknuepfungenAnlegen.
    ''' </summary>
    Public Const HKEY_LOCAL_MACHINE As Integer = -2147483646


    ''' <summary>
    ''' Reads the default value of HKEY_CLASSES_ROOT\Access.Application\CurVer and reports its third
    ''' dot-separated part. For example, "Access.Application.16" splits into three parts and yields
    ''' "MS Access Version 16 gefunden". The value must have at least three parts.
    ''' </summary>
    Public Function GetMSAccessInformation() As String
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche installierte Access Version")
        Dim str As String = ""
        Dim s As String
        Dim sp As String()
        Dim strKeyPath As String = "Access.Application\CurVer"
        Using rk As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey(strKeyPath)
            If Not rk Is Nothing Then
                s = rk.GetValue("")
                sp = s.Split(".")
                str = "MS Access Version " & sp(2) & " gefunden"
            End If
        End Using
        ' An empty result means the key is missing. The returned text then starts with "Fehler",
        ' which System_pruefen detects with Contains("Fehler").
        If str = "" Then
            str = "Fehler: Keine passende MS Access Version gefunden"
            gFehler = gFehler + 1
        End If

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & str)
        Return str
    End Function

    ''' <summary>
    ''' Returns "MSOLEDBSQL" when the OLE DB driver key exists and an empty string otherwise. Each
    ''' driver's install control on the Setup form is enabled exactly when that driver is missing.
    ''' The ODBC check only toggles its control and never changes the return value.
    ''' </summary>
    Public Function Provider_Bestimmen() As String
        Dim ProviderEinsetzen As String = ""

        If MSOLEDBSQLNichtInstalliert() = False Then
            ProviderEinsetzen = "MSOLEDBSQL"
            Setup.MSSQLOLEDB.Enabled = False
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider " & ProviderEinsetzen & " wird zur Verbindungsherstellung benutzt.")
        Else
            Setup.MSSQLOLEDB.Enabled = True
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider MSOLEDBSQL konnte nicht gefunden werden, muss ggf. installiert werden.")
        End If

        If MSODBCSQLNichtInstalliert() = False Then
            Setup.MSSQLODBC.Enabled = False
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider MSODBCSQL ist installiert")
        Else
            Setup.MSSQLODBC.Enabled = True
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Provider MSODBCSQL konnte nicht gefunden werden, muss ggf. installiert werden.")
        End If
        Return ProviderEinsetzen
    End Function
    ''' <summary>
    ''' Returns the inverse of key presence: True means the OLE DB driver registry key could not be
    ''' opened under HKEY_LOCAL_MACHINE, which this code treats as not installed.
    ''' </summary>
    Public Function MSOLEDBSQLNichtInstalliert() As Boolean
        Dim strKeyPath As String = "SOFTWARE\Microsoft\Microsoft OLE DB Driver for SQL Server\Currentversion"
        Using rk As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(strKeyPath)
            If Not rk Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Using
    End Function
    Public Function MSODBCSQLNichtInstalliert() As Boolean
        ' Only "ODBC Driver 17" is probed. Other ODBC driver versions count as not installed,
        ' which matches the driver name hard-coded in the connection string written by
        ' IniDateiSchreiben.
        Dim strKeyPath As String = "SOFTWARE\Microsoft\Microsoft ODBC Driver 17 for SQL Server\Currentversion"
        Using rk As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(strKeyPath)
            If Not rk Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Using
    End Function
    Public Sub LogDatei_Bereitstellen()

        ' The date and time parts are joined without zero padding. For example, hour 9, minute 7
        ' and second 3 give "_973", so different moments can produce the same name.
        Dim zeitstempel As String = Date.Today.Day & Date.Today.Month & Date.Today.Year & "_" & Date.Now.Hour.ToString & Date.Now.Minute.ToString & Date.Now.Second.ToString

        gLogdatei = Environment.GetEnvironmentVariable("Tmp") & "\KPPPTInstallLog_" & zeitstempel & ".txt"
        ' With OpenOrCreate, an existing file of the same name is reused and written from its
        ' start.
        gLogFS = New System.IO.FileStream(gLogdatei, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
        gLogW = New System.IO.StreamWriter(gLogFS)
        ' AutoFlush pushes each line to disk at once, so the log stays complete if setup stops
        ' unexpectedly.
        gLogW.AutoFlush = True
        gLogW.WriteLine("Installationsprotokoll KPPPT 6.06 (Netzwerkinstallation Client) Installationsstart: " & Date.Now)
    End Sub

    ''' <summary>
    ''' Writes the client configuration file into gInstallPfad. It must run after gInstallPfad,
    ''' gSQLUser, gSQLDBNAme, gServermitPort, gExportPfad and gSQLPasswort are filled in.
    ''' </summary>
    Public Sub IniDateiSchreiben()

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Erstelle INI-Datei KPPPT.ini in Ordner " & gInstallPfad & "...")

        Dim myINIDatei As INIDatei = New INIDatei(gInstallPfad & "KPPPT.ini")
        ' gSQLDBNAme is written under the program section as "SQLServer" and again as DBName1 and
        ' SQLDBName1. The server address itself goes only into the Verbindungen section.
        myINIDatei.WertSchreiben(gProgrammkuerzel, "SQLServer", gSQLDBNAme)
        myINIDatei.WertSchreiben(gProgrammkuerzel, "ExportPfad", gExportPfad)
        myINIDatei.WertSchreiben(gProgrammkuerzel, "Resize", "False")
        myINIDatei.WertSchreiben(gProgrammkuerzel, "Zoomschriftgroesse", "9")
        myINIDatei.WertSchreiben(gProgrammkuerzel, "VersionFuerUpdate", gVersion)
        myINIDatei.WertSchreiben("Verbindungen", "DBName1", gSQLDBNAme)
        ' Neither connection string contains the password. It is stored separately in SQLPW1.
        myINIDatei.WertSchreiben("Verbindungen", "VerbindungOLEDB1", "Provider=MSOLEDBSQL;Persist Security Info=True;User ID=" & gSQLUser & ";Initial Catalog=" & gSQLDBNAme & ";Data Source=" & gServermitPort & ";Current Language=German")
        myINIDatei.WertSchreiben("Verbindungen", "VerbindungODBC1", "ODBC;DRIVER={ODBC Driver 17 for SQL Server};SERVER=" & gServermitPort & ";DATABASE=" & gSQLDBNAme & ";UID=" & gSQLUser & ";REGIONAL=NO")
        myINIDatei.WertSchreiben("Verbindungen", "SQLDBName1", gSQLDBNAme)
        myINIDatei.WertSchreiben("Verbindungen", "SQLServer1", gServermitPort)
        ' The password is stored only after the character shift performed by fVS, followed by a
        ' fixed suffix.
        myINIDatei.WertSchreiben("Verbindungen", "SQLPW1", fVS(gSQLPasswort) & "#######")
        myINIDatei.WertSchreiben("Verbindungen", "Freigegeben1", "wahr")

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] INI-Datei erstellt.")
    End Sub

    ''' <summary>
    ''' Returns False when the file does not exist or when changing its attributes throws. Both
    ''' cases also add 1 to gFehler. Returns True when the file was not read-only or the flag was
    ''' cleared.
    ''' </summary>
    Public Function RemoveWriteProtection(sFile As String) As Boolean

        Dim bReturn As Boolean = True
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eventuellen Schreibschutz von Datei " & sFile & " entfernen.")
        Dim di As System.IO.FileInfo
        If Not System.IO.File.Exists(sFile) Then
            bReturn = False
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " existiert nicht")
            gFehler = gFehler + 1
        Else
            di = New System.IO.FileInfo(sFile)
            With di
                Try
                    If (.Attributes And System.IO.FileAttributes.ReadOnly) Then
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " ist schreibgeschützt...")
                        ' Xor only runs inside the branch where ReadOnly is set, so here it always
                        ' clears the flag and leaves every other attribute bit unchanged.
                        .Attributes = .Attributes Xor System.IO.FileAttributes.ReadOnly
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Schreibschutz von Datei " & sFile & " entfernt.")
                    Else
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datei " & sFile & " ist nicht schreibgeschützt.")
                    End If
                Catch
                    bReturn = False
                    ' Inside a Catch block, Visual Basic fills the Err object from the caught
                    ' exception, so Err.Number and Err.Description describe that exception.
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Schreibschutz von Datei " & sFile & " konnte nicht entfernt werden. Fehler: " & Err.Number & " " & Err.Description)
                    gFehler = gFehler + 1
                End Try
            End With
        End If
        Return bReturn
    End Function
    ''' <summary>
    ''' Updates the progress bar and status text on the FrontendInstallieren form.
    ''' Application.DoEvents lets the form repaint while the install runs on the UI thread. pZahl
    ''' must lie within the progress bar's Minimum..Maximum range, or setting Value throws.
    ''' </summary>
    Public Sub MeldungAnzeigen(pText As String, pZahl As Integer)
        FrontendInstallieren.Fortschritt.Value = pZahl
        FrontendInstallieren.Meldung.Text = pText
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' pWoher and pWohin are joined directly with pDatei, so both must end with a path separator.
    ''' An existing target file is overwritten.
    ''' </summary>
    Public Sub DateiKopieren(pWoher As String, pWohin As String, pDatei As String)
        On Error Resume Next
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Kopiere Datei " & pWoher & pDatei & " nach " & pWohin & pDatei & "...")
        Dim nachDatei As String = pWohin & pDatei
        Dim vonDatei As String = pWoher & pDatei
        System.IO.File.Copy(vonDatei, nachDatei, True)

        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Fehler beim Kopieren von Datei " & pDatei & " Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Kopiere Datei " & pDatei & " abgeschlossen.")
        End If
        ' Err is cleared so the copy's error state is not carried into later code.
        Err.Clear()

        ' This also runs after a failed copy. If the target file then does not exist,
        ' RemoveWriteProtection logs that and adds a second error to gFehler.
        RemoveWriteProtection(nachDatei)

    End Sub

    ''' <summary>
    ''' Creates the folder when it is missing, including any missing parent folders. Failures are
    ''' logged and counted in gFehler rather than thrown.
    ''' </summary>
    Public Sub PruefeOrdner(pPfad As String, pOrdnerArt As String)
        On Error Resume Next
        ' Drops the last character, expecting a trailing backslash. For example, "C:\KPPPT606\"
        ' becomes "C:\KPPPT606".
        Dim lPfad As String = Left(pPfad, Len(pPfad) - 1)
        If Not System.IO.Directory.Exists(lPfad) Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] KPPPT " & pOrdnerArt & " " & lPfad & " ist nicht vorhanden, Ordner wird angelegt...")
            System.IO.Directory.CreateDirectory(lPfad)
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] KPPPT " & pOrdnerArt & " " & lPfad & " konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] KPPPT " & pOrdnerArt & " " & lPfad & " wurde angelegt.")
            End If
        End If
    End Sub

    Public Sub RechteVergebenOrdner(pPfad As String)
        'Recht "Ändern" (kein Vollzugriff) auf "jeder" nur für den Programmordner selbst setzen:
        'Dateien anlegen ja, vorhandene Programmdateien löschen, ersetzen oder Rechte ändern nein
        Dim sid As New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)
        Dim lPfad As String = Left(pPfad, Len(pPfad) - 1)
        ' This constructor sets no inheritance flags, so the rule covers the folder itself and not
        ' existing files, matching the note above.
        Dim accessRule As FileSystemAccessRule = New FileSystemAccessRule(sid, FileSystemRights.Modify, AccessControlType.Allow)
        ' Only the Group section of the existing descriptor is loaded. The new Allow rule is added
        ' to it and written back.
        Dim dSecurity As New DirectorySecurity(lPfad, AccessControlSections.Group)
        dSecurity.AddAccessRule(accessRule)
        IO.Directory.SetAccessControl(lPfad, dSecurity)
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] KPPPT Auf " & lPfad & " konnte das Recht Ändern nicht gewährt werden. Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] KPPPT Auf " & lPfad & " wurde das Recht Ändern gewährt.")
        End If
    End Sub

    ''' <summary>
    ''' Creates one shortcut to KPPPT.accde in the folder chosen by pWas and records its path in the
    ''' registry under the value pWas &amp; "Link". Returns 0 on success. Any runtime error jumps to
    ''' Fehlerbehandlung, which closes the key, counts the error and returns 2.
    ''' </summary>
    Public Function VerknuepfungenAnlegen(pWas As String) As Integer 'pWas enthält "Desktop" für Desktopverknüpfung sonst Startmenü
        On Error GoTo Fehlerbehandlung
        Dim ObRegProv, objShell, objLink As Object
        Dim targetDir, targetPath As String
        ' The key is opened read-only before the WMI write, only to read the stored value back
        ' into the log. If the key does not exist yet, myKey is Nothing and the ?. operator logs
        ' an empty value.
        Dim myKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(gRegKeyPath)
        Dim rueckgabe As Integer = 0
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Frontendsuche...")
        targetPath = gInstallPfad & "KPPPT.accde"

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung anlegen...")

        ObRegProv = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")
        objShell = CreateObject("WScript.Shell")

        Select Case pWas
            Case "Desktop"
                targetDir = objShell.SpecialFolders("AllUsersDesktop").ToString
            Case "UserDesktop"
                targetDir = objShell.SpecialFolders("Desktop").ToString
            Case "Startmenu"
                targetDir = objShell.SpecialFolders("AllUsersStartmenu").ToString
            Case "UserStartmenu"
                targetDir = objShell.SpecialFolders("Startmenu").ToString
            ' Any other value of pWas leaves targetDir empty, so the shortcut path becomes "\KPP
            ' Prüfungstool SQL.lnk".
            Case Else
                targetDir = ""
        End Select

        objLink = objShell.CreateShortcut(targetDir & "\KPP Prüfungstool SQL.lnk")
        objLink.TargetPath = targetPath
        ' In the WScript shortcut model, WindowStyle 3 starts the target maximized.
        objLink.WindowStyle = 3
        objLink.IconLocation = gInstallPfad & "KPPPT.ico"
        objLink.Description = gLinkName
        objLink.Save

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung wurde angelegt.")

        ' The value name depends on pWas, for example "DesktopLink" or "UserStartmenuLink".
        ' Deinstallation reads back only "DesktopLink" and "StartmenuLink".
        ObRegProv.SetStringValue(HKEY_LOCAL_MACHINE, gRegKeyPath, pWas & "Link", targetDir & "\KPP Prüfungstool SQL.lnk")
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Eintrag in Registry für " & pWas & "Link: " & myKey?.GetValue(pWas & "Link"))
        If Not myKey Is Nothing Then myKey.Close()

        Desktop_aktualisieren.WinApi.RefreshDesktop()

        ' Returning here keeps the success path from falling through into the error handler below.
        Return rueckgabe

Fehlerbehandlung: If Not myKey Is Nothing Then myKey.Close()
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & pWas & "-Verknüpfung konnte nicht angelegt werden, Fehler: " & Err.Number & " " & Err.Description)
        gFehler = gFehler + 1
        Return 2

    End Function

    ''' <summary>
    ''' Lists SQL Server instances that answer the network enumeration. It keeps only those where
    ''' ProgrammDBVorhanden can open gSQLDBNAme with the current credentials. The kept names fill
    ''' the MeineServer list and gAlleServer, and the function returns gAlleServer: an empty string
    ''' when none match, otherwise a string like vbCrLf &amp; "SRV1" &amp; vbCrLf &amp;
    ''' "SRV2\SQLEXPRESS".
    ''' </summary>
    Public Function Server_Vorhanden() As String
        Dim dt As DataTable
        Dim enumerator As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
        dt = enumerator.GetDataSources()
        gAlleServer = ""
        FrontendInstallieren.MeineServer.Items.Clear()
        For Each row As DataRow In dt.Rows
            ' Clears any Err state left by the previous row before this row is checked.
            Err.Clear()
            Dim strServer, strVersion As String
            ' The enumerator's columns are ServerName (0), InstanceName (1) and Version (3). For
            ' example, a named instance "SQLEXPRESS" on "SRV2" becomes "SRV2\SQLEXPRESS", and a
            ' default instance keeps just "SRV2".
            If row.Item(1).ToString <> "" Then
                strServer = row.Item(0).ToString & "\" & row.Item(1).ToString
            Else
                strServer = row.Item(0).ToString
            End If
            strVersion = row.Item(3).ToString
            ' The version is only logged. It does not affect which servers are kept.
            If Len(strVersion) = 0 Then strVersion = "Version unbekannt"
            If ProgrammDBVorhanden(strServer) = True Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Server gefunden: " & strServer)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version gefunden: " & strVersion)
                gAlleServer = gAlleServer & vbCrLf & strServer
                FrontendInstallieren.MeineServer.Items.Add(strServer)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Server zu Auswahlliste hinzugefügt: " & strServer)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Version zu Auswahlliste hinzugefügt: " & strVersion)
            End If
        Next
        Server_Vorhanden = gAlleServer

        If gAlleServer <> "" Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Erreichbare Microsoft SQL Server gefunden:" & gAlleServer)
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Keine erreichbaren Microsoft SQL Server gefunden")
        End If

    End Function

    ''' <summary>
    ''' Reports whether a SQL-authenticated connection to gSQLDBNAme on the given server opens
    ''' without error. The server is reached, and the database and credentials are accepted, in one
    ''' step. On Error Resume Next turns any failure into False instead of an exception.
    ''' </summary>
    Public Function ProgrammDBVorhanden(pServermitPort As String) As Boolean
        Dim sqlCN As SqlConnection
        Dim strCon As String
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche SQL Server mit KPPPT...")
        sqlCN = New SqlConnection

        On Error Resume Next

        strCon = (New SqlConnectionStringBuilder With {.Password = gSQLPasswort, .UserID = gSQLUser, .DataSource = pServermitPort, .InitialCatalog = gSQLDBNAme}).ConnectionString
        sqlCN.ConnectionString = strCon
        sqlCN.Open()
        If Err.Number = 0 Then
            ProgrammDBVorhanden = True
        Else
            ProgrammDBVorhanden = False
        End If

        Err.Clear()
        ' Close runs on both paths so a successful test connection is not left open.
        sqlCN.Close()
        sqlCN = Nothing
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Suche SQL Server mit KPPPT abgeschlossen." & vbCrLf)
    End Function

    ''' <summary>
    ''' Returns the part after the first backslash as the instance name, or "MSSQLSERVER" when there
    ''' is none. For "SRV\SQLEXPRESS", intPos is 4 and Mid starts at 5, giving "SQLEXPRESS". Mid
    ''' stops at the end of the string, so the oversized length argument is harmless.
    ''' </summary>
    Public Function FindInstance(pServer As String) As String
        Dim strI As String
        Dim intPos As Integer
        intPos = InStr(1, pServer, "\")
        If intPos <> 0 Then
            strI = Mid(pServer, intPos + 1, Len(pServer) - 1)
            FindInstance = strI
        Else
            FindInstance = "MSSQLSERVER"
        End If

    End Function

    Public Sub System_pruefen()
        Dim StrOffice As String

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Systemprüfung...")

        ' The form is shown and DoEvents is called before disabling it, so the wait text is
        ' visible while the checks run.
        Setup.Cursor = Cursors.WaitCursor
        Setup.Starttext.Text = "Systemkonfiguration wird überprüft, bitte warten...."
        Setup.Show()
        Application.DoEvents()
        Setup.Enabled = False

        StrOffice = GetMSAccessInformation()
        If StrOffice.Contains("Fehler") Then
            Setup.OfficePfad.Text = Setup.OfficePfad.Text & vbCrLf & vbCrLf & "Keine passende Access-Version gefunden, " & vbCrLf & "bitte installieren Sie die Runtime-Version."
        End If

        ' The uninstall control is enabled only when the program's HKEY_LOCAL_MACHINE key already
        ' exists.
        Setup.Deinstallieren.Enabled = KPPAT_Regkey()

        Setup.Starttext.Text = "Hinweise zur Installation:"
        Setup.Cursor = Cursors.Default
        Setup.Enabled = True
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Systemprüfung abgeschlossen" & vbCrLf)

    End Sub

    ''' <summary>
    ''' Shifts each character code by one, using 1-based positions: odd positions go down by 1 and
    ''' even positions go up by 1. Codes are wrapped into 1..255. For example, "ab" gives 97-1=96
    ''' and 98+1=99, which is "`c". fES applies the opposite shift.
    ''' </summary>
    Public Function fVS(ByVal strText As String) As String
        'Verschlüsselungsfunktion Version 2
        On Error Resume Next
        Dim strTemp As String
        Dim intASC, intCount, intLen As Integer
        Dim strVS As String = ""
        intLen = Len(strText)
        For intCount = 1 To intLen
            strTemp = Mid(strText, intCount, 1)
            intASC = Asc(strTemp)
            If intCount Mod 2 = 0 Then
                intASC = intASC + 1
            Else
                intASC = intASC - 1
            End If
            If intASC > 255 Then intASC = intASC - 255
            ' Wraps underflow. For example, code 1 at an odd position becomes 0 and then 255. fES
            ' turns 255 at that position back into 256 and then 1.
            If intASC < 1 Then intASC = 255 + intASC
            strVS = strVS & Chr(intASC)
        Next
        fVS = strVS
    End Function

    ''' <summary>
    ''' Inverse of fVS: odd positions go up by 1 and even positions go down by 1, with the same wrap
    ''' rules. For example, "`c" gives 96+1=97 and 99-1=98, which is "ab".
    ''' </summary>
    Public Function fES(ByVal strText As String) As String
        'Entschlüsselungsfunktion Version 2
        On Error Resume Next
        Dim strTemp As String
        Dim intASC, intCount, intLen As Integer
        Dim strES As String = ""
        intLen = Len(strText)
        For intCount = 1 To intLen
            strTemp = Mid(strText, intCount, 1)
            intASC = Asc(strTemp)
            If intCount Mod 2 <> 0 Then
                intASC = intASC + 1
            Else
                intASC = intASC - 1
            End If
            If intASC > 255 Then intASC = intASC - 255
            If intASC < 1 Then intASC = 255 + intASC
            strES = strES & Chr(intASC)
        Next
        fES = strES
    End Function

    ''' <summary>
    ''' Opens an ADO connection using the given provider name followed by a SQL Server connection
    ''' string built from the shared credentials. Returns True only if Open raises no error. A
    ''' failure is logged, counted in gFehler and returned as False.
    ''' </summary>
    Public Function Verbindung_pruefen(pServer As String, pProvider As String) As Boolean
        On Error Resume Next
        Dim cnTestCon As ADODB.Connection
        cnTestCon = New ADODB.Connection
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Testverbindung zum Server herstellen...")
        Dim strConn As String = "Provider=" & pProvider & ";" & (New SqlConnectionStringBuilder With {.Password = gSQLPasswort, .PersistSecurityInfo = True, .UserID = gSQLUser, .InitialCatalog = gSQLDBNAme, .DataSource = pServer}).ConnectionString
        ' A copy of the connection string with the password masked, used only for the failure log.
        Dim strConnLog As String = "Provider=" & pProvider & ";Password=*****;Persist Security Info=True;User ID=" & gSQLUser & ";Initial Catalog=" & gSQLDBNAme & ";Data Source=" & pServer
        cnTestCon.CursorLocation = CursorLocationEnum.adUseClient
        cnTestCon.Mode = ADODB.ConnectModeEnum.adModeReadWrite
        cnTestCon.Open(strConn)

        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindungsfolge:" & strConnLog)
            Verbindung_pruefen = False
            gFehler = gFehler + 1
            Err.Clear()
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server hergestellt.")
            Verbindung_pruefen = True
        End If

        ' Close runs on both paths, and any error it raises is absorbed by On Error Resume Next.
        cnTestCon.Close()

        cnTestCon = Nothing
    End Function

    ''' <summary>
    ''' Removes, in order, the install folder, both shortcuts, the program's HKEY_LOCAL_MACHINE key
    ''' and its HKEY_CURRENT_USER key. Each step logs and counts its own failure and the next step
    ''' still runs. At the end one message box reports a full or partial uninstall based on gFehler.
    ''' </summary>
    Public Sub Deinstallation()
        On Error Resume Next
        gFehler = 0
        Dim myKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(gRegKeyPath)
        Dim pfad, verknuepfung, verknuepfung2 As String

        If Not myKey Is Nothing Then
            ' A missing registry value comes back as Nothing, and Visual Basic compares Nothing as
            ' equal to "", so the matching delete step below is skipped.
            pfad = myKey.GetValue("InstallLocation")
            verknuepfung = myKey.GetValue("DesktopLink")
            verknuepfung2 = myKey.GetValue("StartmenuLink")
        Else
            pfad = ""
            verknuepfung = ""
            verknuepfung2 = ""
            gFehler = gFehler + 1
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Installationspfad in Registry nicht gefunden.")
        End If

        ' Ordner löschen
        If pfad <> "" Then
            If Right(pfad, 1) <> "\" Then pfad = pfad & "\"
            ' The recursive delete removes the folder with all files and subfolders.
            Directory.Delete(pfad, True)
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Programmordner konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Programmordner wurde gelöscht.")
            End If
        End If

        'Desktop-Verknüpfung löschen
        If verknuepfung <> "" Then
            File.Delete(verknuepfung)

            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Desktop-Verknüpfung konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Desktop-Verknüpfung wurde gelöscht.")
            End If
        End If

        'Startmenü-Verknüpfung löschen
        If verknuepfung2 <> "" Then
            File.Delete(verknuepfung2)

            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Startmenü-Verknüpfung konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Startmenü-Verknüpfung wurde gelöscht.")
            End If
        End If

        myKey.Close()

        'Registry löschen
        Registry.LocalMachine.DeleteSubKeyTree(gRegKeyPath)
        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Registry-Eintrag SOFTWARE\LORDAVEX\KPPPTSQL im Zweig LocalMachine konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Registry-Eintrag SOFTWARE\LORDAVEX\KPPPTSQL im Zweig LocalMachine wurde gelöscht.")
        End If
        Registry.CurrentUser.DeleteSubKeyTree(gRegKeyPath)
        If Err.Number <> 0 Then
            ' Visual Basic maps the ArgumentException that DeleteSubKeyTree throws for a missing
            ' key to Err 5. A missing key is therefore logged as deleted and not counted as an
            ' error.
            If Err.Number <> 5 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Registry-Eintrag SOFTWARE\LORDAVEX\KPPPTSQL im Zweig CurrentUser konnte nicht gelöscht werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] Registry-Eintrag SOFTWARE\LORDAVEX\KPPPTSQL im Zweig CurrentUser wurde gelöscht.")
            End If

        End If

        If gFehler > 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Deinstallation wurde mit Fehlern abgeschlossen. Eventuell müssen Sie einige Dateien manuell entfernen.")
            MsgBox("Die Deinstallation der Anwendung KPP Prüfungstool SQL konnte nicht vollständig durchgeführt werden. Eventuell müssen Sie einige Dateien manuell entfernen.")
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Deinstallation wurde vollständig abgeschlossen.")
            MsgBox("Die Deinstallation der Anwendung KPP Prüfungstool SQL wurde vollständig durchfgeführt.")
        End If
    End Sub

    ''' <summary>
    ''' Returns whether the program's registry key exists under HKEY_LOCAL_MACHINE. The key is
    ''' closed straight away because only its presence matters.
    ''' </summary>
    Public Function KPPAT_Regkey() As Boolean

        Dim rk As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(gRegKeyPath)
        If Not rk Is Nothing Then
            rk.Close()
            Return True
        Else
            Return False
        End If

    End Function

End Module
