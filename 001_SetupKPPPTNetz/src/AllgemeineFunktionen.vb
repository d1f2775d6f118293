' Installer helpers: they write a timestamped install log, find SQL Server instances on this
' computer, restore the program database from a backup, set up its login, owner and licence, and
' remove the database and login again on uninstall. Nearly every routine writes to gLogW, so
' LogDatei_Bereitstellen has to run first. The install forms (Setup, SQLAnbindung, UnInstall) are
' read and updated directly while the work runs on the UI thread, and Application.DoEvents keeps
' them repainting. State passes between routines through the module globals: gAlleServer and the
' LocalServers list come from Server_Vorhanden, and the login, password and database name are set
' by DB_Anhaengen_SQL and read later by the check and delete routines. gFehler counts failures
' across steps that otherwise keep going.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Module AllgemeineFunktionen

#Region "Globale Konstanten"

    ''' <summary>
    ''' gAlleServer holds the servers that Server_Vorhanden found, each preceded by a line break, or
    ''' "" when none were found. gUpdatepfad is the setup folder next to the executable and is set
    ''' during the restore.
    ''' </summary>
    Public gAlleServer, gUpdatepfad As String
    ''' <summary>
    ''' Failure counter. Steps that fail without stopping the run add 1. Deinstallation resets it to
    ''' 0 before it checks the result.
    ''' </summary>
    Public gFehler As Integer
    Public gProvider As String
    Public gProviderODBC As String
    Public gLogdatei As String
    ''' <summary>
    ''' The file stream and writer opened by LogDatei_Bereitstellen. Every log line in this module
    ''' goes through gLogW, so it must not be Nothing when any other routine runs.
    ''' </summary>
    Public gLogFS As FileStream
    Public gLogW As StreamWriter
    ''' <summary>
    ''' Program login, database name and login password. DB_Anhaengen_SQL copies them from the
    ''' SQLAnbindung form. ProgrammDBVorhanden and DB_Loeschen_SQL read them later, so they must be
    ''' filled before those run.
    ''' </summary>
    Public gSQLUser As String
    Public gSQLDBNAme As String
    Public gSQLPasswort As String
    Public gServerVersion, gAccessPfad As String

    ''' <summary> Standard-Installationsort </summary>
    Public Const gInstallationsOrdner = "\KPPPT606\"
    ''' <summary>
    ''' Used as the log file name prefix and in log texts.
    ''' </summary>
    Public Const gProgrammkuerzel = "KPPPT"
    ''' <summary>
    ''' Relative to gUpdatepfad. With the MusterDB option the backup restored is gUpdatepfad &amp;
    ''' this path, for example "C:\Setup\KPPPT606\SQLDB\KPPPTLeer606.bak" when the executable is in
    ''' C:\Setup.
    ''' </summary>
    Public Const gBAKDateiname = "SQLDB\KPPPTLeer606.bak"
    Public Const gVersion = "6.06"
    Public Const gSetupversion = " - Setupversion 6.06 vom 16.01.2023"
    Public Const gInstArt = "(Netzwerkinstallation Datenbank)"
    Public Const gKeyPathAT = "SOFTWARE\LORDAVEX\KPPPTSQL"
    Public Const gLinkName = "KPP Prüfungstool SQL"
#End Region

#Region "Logdatei bereitstellen"
    ''' <summary>
    ''' Opens the log file in the temp folder and writes its header line. It must run before any
    ''' other routine here, because all of them write through gLogW without checking it.
    ''' </summary>
    Public Sub LogDatei_Bereitstellen()

        ' Beginnt einen neuen Abschnitt
        'aktuelle Zeit holen
        Dim vDatum As String = DateTime.Today.Day & DateTime.Today.Month & DateTime.Today.Year & "_" _
                     & DateTime.Now.Hour.ToString & DateTime.Now.Minute.ToString & DateTime.Now.Second.ToString

        ' The date and time parts are joined without zero padding, so the suffix varies in length,
        ' e.g. hour 9, minute 5, second 7 gives "957".
        gLogdatei = Environment.GetEnvironmentVariable("Tmp") & "\" & gProgrammkuerzel & "InstallLog_" & vDatum & ".txt"

        'Dateistream
        gLogFS = New FileStream(gLogdatei, FileMode.OpenOrCreate, FileAccess.Write)
        ' FileMode.OpenOrCreate does not truncate: if the name already exists, writing starts at
        ' the beginning and overwrites the old content.
        gLogW = New StreamWriter(gLogFS)

        ' Each WriteLine reaches the file at once, so the log stays complete even if setup ends
        ' abruptly.
        gLogW.AutoFlush = True

        gLogW.WriteLine("Installationsprotokoll " & gProgrammkuerzel & " " & gVersion & " " & gInstArt & " Installationsstart: " & DateTime.Now)

    End Sub
#End Region

#Region "Prüfen, ob 64-Bit oder 32 Bit-OS vorhanden ist"
    ''' <summary>
    ''' Returns "Wow6432Node\" when a SysWOW64 folder exists under C:\WINDOWS (a 64-bit Windows) and
    ''' "" otherwise. Callers put it into registry paths.
    ''' </summary>
    Public Function GetOS() As String
        Dim vOS As String
        'Ermitteln welche Registry genutzt werden soll und Pfade setzen
        If Directory.Exists("C:\WINDOWS\SysWOW64") = True Then
            'Hier wird der Unterschlüssel "Wow6432Node\" für 32bit Anwendungen benötigt
            vOS = "Wow6432Node\"
        Else
            'Hier wird nichts benötigt
            vOS = ""
        End If



        ' The check uses the fixed path C:\WINDOWS, not the actual system folder.
        Return vOS
    End Function
#End Region

#Region "Funktion holt Datenpfade aus Registry"
    ''' <summary>
    ''' Finds a SQL Server folder setting for the instance pInstanzname. It first reads the value
    ''' pWas from the instance's MSSQLSERVER key. If that gives nothing, it takes SQLDataRoot from
    ''' the Setup key and adds "\DATA\". The process's default registry view is tried first, then
    ''' the 64-bit view. Returns "" when no source gives a value.
    ''' </summary>
    Public Function GetDataRoot(ByRef pInstanzname As String, ByVal pWas As String) As String
        Dim vInstanz As String = String.Empty
        Dim vErg As String = String.Empty

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry 32 Bit...")
        'Auslesen aus Registry32
        Dim regKey As RegistryKey
        ' Maps the instance name to the folder-like registry name that the following key paths
        ' need.
        Dim regKeyname = "SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"
        ' OpenSubKey returns Nothing when the key is absent, so each lookup checks for Nothing
        ' before reading.
        regKey = Registry.LocalMachine.OpenSubKey(regKeyname)
        If Not regKey Is Nothing Then
            vInstanz = regKey.GetValue(pInstanzname) & "\"
        Else
            vInstanz = ""
        End If
        ' If the instance-name key is missing, vInstanz stays "" and the key path without an
        ' instance folder is read.
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" & vInstanz & "MSSQLSERVER")
        If Not regKey Is Nothing Then
            vErg = regKey.GetValue(pWas)
        End If
        ' An empty string here means either no MSSQLSERVER key or no value pWas in it. Both fall
        ' back to the Setup key.
        If vErg = "" Then
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" & vInstanz & "Setup")
            If Not regKey Is Nothing Then
                vErg = regKey.GetValue("SQLDataRoot")
                ' The data root is the parent of the DATA folder, e.g. "X:\Root" becomes
                ' "X:\Root\DATA\". An empty root stays "" so the 64-bit pass still runs.
                If vErg <> "" Then vErg = vErg & "\DATA\"
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry32 erfolgreich: " & vErg)
            Else
                vErg = ""
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry32 nicht erfolgreich.")
            End If
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry32 erfolgreich: " & vErg)
        End If

        'Auslesen aus Registry64
        If vErg = "" Then
            ' The second pass repeats the same three lookups. It runs only when the first left
            ' vErg empty and uses an explicit Registry64 view of HKLM.
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry 64 Bit...")
            regKeyname = "SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"
            Dim regKey64 As RegistryKey
            ' OpenBaseKey with RegistryView.Registry64 reaches the 64-bit hive even from a 32-bit
            ' process.
            regKey64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            regKey = regKey64.OpenSubKey(regKeyname)
            If Not regKey Is Nothing Then
                vInstanz = regKey.GetValue(pInstanzname) & "\"
            Else
                vInstanz = ""
            End If
            regKey = regKey64.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" & vInstanz & "MSSQLSERVER")
            If Not regKey Is Nothing Then
                vErg = regKey.GetValue(pWas)
            End If
            If vErg = "" Then
                regKey = regKey64.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" & vInstanz & "Setup")
                If Not regKey Is Nothing Then
                    vErg = regKey.GetValue("SQLDataRoot")
                    If vErg <> "" Then vErg = vErg & "\DATA\"
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry64 erfolgreich: " & vErg)
                Else
                    vErg = ""
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry64 nicht erfolgreich.")
                End If
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Auslesen " & pWas & " SQL Server aus Registry64 erfolgreich: " & vErg)
            End If
        End If

        Return vErg
    End Function
#End Region

#Region "Datenbank installieren  SQL"

    ''' <summary>
    ''' Installs the program database on the chosen server in order: connect, create the login, give
    ''' it dbcreator, restore the backup, make the database the login's default, hand ownership to
    ''' the login, then write the licence. Only a failed connection or restore stops the run. The
    ''' other steps log their failure and go on. pPW and pUserID are used only when integrated
    ''' security is off.
    ''' </summary>
    Public Sub DB_Anhaengen_SQL(ByVal pServer As String, ByVal pPW As String, ByVal pUserID As String, Optional ByVal pPort As String = "")

        Dim vverbSQL As New SqlConnection
        Dim vSQLBefehl As New SqlCommand

        ' These globals are also read later by ProgrammDBVorhanden and DB_Loeschen_SQL, so they
        ' are set from the form before anything else.
        gSQLUser = SQLAnbindung.DBBenutzer.Text
        gSQLDBNAme = SQLAnbindung.DBName.Text
        gSQLPasswort = SQLAnbindung.DBPasswort.Text

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank wird an SQL Server " & pServer & " angehängt...")
        Dim vVerbStr As String
        Dim vDatenpfad As String, vLogdateipfad As String, vSicherungspfad As String


        vDatenpfad = SQLAnbindung.Datenpfad.Text
        ' A trailing backslash is enforced because the .mdf and .ldf names are appended directly
        ' below, and PruefeOrdner strips exactly one last character.
        If Microsoft.VisualBasic.Right(vDatenpfad, 1) <> "\" Then vDatenpfad = vDatenpfad & "\"
        ' A folder that cannot be created only raises gFehler. The restore is still tried and
        ' reports its own error.
        PruefeOrdner(vDatenpfad, "Datenpfad")

        vLogdateipfad = SQLAnbindung.LogFilePfad.Text
        If Microsoft.VisualBasic.Right(vLogdateipfad, 1) <> "\" Then vLogdateipfad = vLogdateipfad & "\"
        PruefeOrdner(vLogdateipfad, "Logfilepfad")

        Dim vServerPort As String

        ' SQL Server client syntax for an explicit port is server,port, e.g. "PC\SQLEXPRESS" with
        ' port "1433" becomes "PC\SQLEXPRESS,1433".
        If pPort <> "" Then
            vServerPort = pServer & "," & pPort
        Else
            vServerPort = pServer
        End If

        gUpdatepfad = New IO.FileInfo(Application.ExecutablePath).DirectoryName & gInstallationsOrdner

        ' MusterDB restores the empty database shipped with setup. Otherwise a user-chosen backup
        ' is restored, and the licence step below is skipped for it.
        If SQLAnbindung.MusterDB.Checked = True Then
            vSicherungspfad = gUpdatepfad & gBAKDateiname
        Else
            vSicherungspfad = SQLAnbindung.Sicherungpfad.Text
        End If

        SQLAnbindung.Meldung.Visible = True

        MeldungAnzeigenSQL("Verbindung zum Server herstellen...", 20)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server herstellen...")
        ' Both connection strings have no Initial Catalog, so the server-level commands run in the
        ' login's default database.
        If SQLAnbindung.chkIntSec.Checked Then
            vVerbStr = "Integrated Security=SSPI;Data Source=" & vServerPort
        Else
            vVerbStr = (New SqlConnectionStringBuilder With {.Password = pPW, .UserID = pUserID, .DataSource = vServerPort}).ConnectionString
        End If
        Try
            vverbSQL.ConnectionString = vVerbStr
            vverbSQL.Open()

            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server hergestellt.")
        Catch

            ' Only a failed connection shows this message and returns before anything on the
            ' server changes.
            MsgBox("Der ausgewählte Server oder die Datenbank existiert nicht oder ist nicht erreichbar. Bitte überprüfen Sie Ihre Angaben und versuchen Sie es erneut.")
            SQLAnbindung.Fortschritt.Value = 0
            SQLAnbindung.Fortschritt.Visible = False
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
            Exit Sub
        End Try
        'Benutzer an Server anlegen ------------------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("Benutzer " & gSQLUser & " anlegen...", 40)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzer " & gSQLUser & " wird angelegt...")


        ' One command object is reused for every statement. Only CommandText changes, and later
        ' the Connection after the reconnect.
        vSQLBefehl.CommandType = CommandType.Text
        vSQLBefehl.Connection = vverbSQL
        Try
            ' The login name is bracket-quoted and the password is quoted as a literal by the
            ' helpers at the end of the module. If the login already exists, the failure is only
            ' logged and the later steps use the existing login.
            vSQLBefehl.CommandText = "CREATE LOGIN " & fSQLName(gSQLUser) & " WITH PASSWORD=N'" & fSQLText(gSQLPasswort) & "', DEFAULT_LANGUAGE=[Deutsch], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF"
            vSQLBefehl.ExecuteNonQuery()
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzer " & gSQLUser & " wurde erfolgreich angelegt.")

        Catch
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzer " & gSQLUser & " konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
        End Try

        'Benutzer Rolle "dbcreator" geben ----------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("Benutzerrolle anlegen...", 50)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzerrolle wird angelegt...")
        Try
            ' dbcreator is a server role. The login is added as member by name through the system
            ' procedure.
            vSQLBefehl.CommandText = "EXEC sys.sp_addsrvrolemember @loginame = N'" & fSQLText(gSQLUser) & "', @rolename = N'dbcreator'"

            vSQLBefehl.ExecuteNonQuery()
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzerrolle wurde erfolgreich angelegt.")
        Catch
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Benutzerrolle konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
        End Try

        'Datenbank anlegen ------------------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("Datenbank " & gSQLDBNAme & " anlegen...", 60)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wird angelegt...")
        Try
            ' The backup's logical files 'KPPPT' and 'KPPPT_log' are moved to <data
            ' path><name>.mdf and <log path><name>.ldf. So the same backup can be restored under
            ' any database name without clashing with existing files.
            vSQLBefehl.CommandText = "RESTORE DATABASE " & fSQLName(gSQLDBNAme) & " FROM DISK = '" & fSQLText(vSicherungspfad) & "' WITH  Move 'KPPPT' TO '" & fSQLText(vDatenpfad & gSQLDBNAme & ".mdf") & "',  Move 'KPPPT_log' TO '" & fSQLText(vLogdateipfad & gSQLDBNAme & ".ldf") & "'"


            vSQLBefehl.ExecuteNonQuery()
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wurde erfolgreich angelegt.")

        Catch SQLEX As SqlException

            ' Wenn die FehlerNummer 3159 ist, d.h. sql error-code 3159 im englischen
            Select Case SQLEX.Number
                ' Only SqlException is caught here. The error number decides between asking to
                ' overwrite (3159, 3154) and stopping (3634 and any other number).
                Case 3159
                    'The tail of the log for the database has not been backed up.  
                    'Use BACKUP LOG WITH NO_TRUNCATE to backup the log if it is available.
                    'RESTORE DATABASE is terminating abnormally.

                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " konnte nicht angelegt werden. Fehler: " & SQLEX.ErrorCode.ToString & " " & SQLEX.Message)

                    ' On Cancel the install stops here, so the database already on the server
                    ' keeps its default database, owner and licence.
                    If MsgBox("Auf dem ausgewählten Server existiert bereits eine Datenbank mit dem Namen " & gSQLDBNAme & ". " &
                      "Wollen Sie diese Datenbank überschreiben? Alle Daten in der bestehenden Datenbank werden gelöscht!", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        Try
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wird ersetzt...")
                            vSQLBefehl.CommandText = "RESTORE DATABASE " & fSQLName(gSQLDBNAme) & " FROM DISK = '" & fSQLText(vSicherungspfad) & "' WITH REPLACE,  Move 'KPPPT' TO '" & fSQLText(vDatenpfad & gSQLDBNAme & ".mdf") & "',  Move 'KPPPT_log' TO '" & fSQLText(vLogdateipfad & gSQLDBNAme & ".ldf") & "'"
                            vSQLBefehl.ExecuteNonQuery()
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wurde erfolgreich ersetzt.")
                        Catch EXSQL As SqlException

                            MsgBox("Die Datenbank " & gSQLDBNAme & " konnte aufgrund Fehlers nicht angelegt werden, bitte kontrollieren Sie das Installationsprotokoll. " _
                                   & " Fehler: " & EXSQL.Message)
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " konnte nicht ersetzt werden. Fehler: " & EXSQL.ErrorCode.ToString & " " & EXSQL.Message)

                            gFehler = gFehler + 1
                            vverbSQL.Close()
                            vverbSQL = Nothing
                            MeldungAnzeigenSQL("Datenbank erstellen abgebrochen.", 100)
                            Exit Sub
                        End Try
                    Else
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wird nicht ersetzt, Datenbank erstellen abgebrochen.")
                        vverbSQL.Close()
                        vverbSQL = Nothing
                        MeldungAnzeigenSQL("Datenbank erstellen abgebrochen.", 100)
                        Exit Sub
                    End If

                ' Each stopping branch adds 1 to gFehler, closes the connection and returns before
                ' the login, owner and licence steps.
                Case 3634
                    'Cannot RESTORE DATABASE because the backup file does not exist.  Restore is terminating abnormally.

                    MsgBox("Die Datenbank " & gSQLDBNAme & " konnte nicht angelegt werden, da die Backup-Datei auf einem für den SQL Server nicht vertrauenwürdigen Pfad liegt. " _
                                 & " Fehler: " & SQLEX.Message)

                    gFehler = gFehler + 1
                    vverbSQL.Close()
                    vverbSQL = Nothing
                    MeldungAnzeigenSQL("Datenbank installieren abgebrochen.", 100)
                    Exit Sub

                ' 3154 means the existing database of this name is not the one the backup set came
                ' from. Here too, only the retry WITH REPLACE after confirmation overwrites it. On
                ' Cancel the install stops and the existing database stays as it is.
                Case 3154

                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " konnte nicht angelegt werden. Fehler: " & SQLEX.ErrorCode.ToString & " " & SQLEX.Message)

                    If MsgBox("Auf dem ausgewählten Server existiert bereits eine Datenbank mit dem Namen " & gSQLDBNAme & ". " &
                    "Der Sicherungssatz, den Sie installieren wollen, stammt nicht von dieser Datenbank." & vbNewLine & vbNewLine &
                      "Wollen Sie diese Datenbank überschreiben? Alle Daten in der bestehenden Datenbank werden gelöscht!", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        Try
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wird ersetzt...")
                            vSQLBefehl.CommandText = "RESTORE DATABASE " & fSQLName(gSQLDBNAme) & " FROM DISK = '" & fSQLText(vSicherungspfad) & "' WITH REPLACE,  Move 'KPPPT' TO '" & fSQLText(vDatenpfad & gSQLDBNAme & ".mdf") & "',  Move 'KPPPT_log' TO '" & fSQLText(vLogdateipfad & gSQLDBNAme & ".ldf") & "'"
                            vSQLBefehl.ExecuteNonQuery()
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wurde erfolgreich ersetzt.")
                        Catch EXSQL As SqlException

                            MsgBox("Die Datenbank " & gSQLDBNAme & " konnte aufgrund Fehlers nicht angelegt werden, bitte kontrollieren Sie das Installationsprotokoll. " _
                                   & " Fehler: " & EXSQL.Message)
                            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " konnte nicht ersetzt werden. Fehler: " & EXSQL.ErrorCode.ToString & " " & EXSQL.Message)

                            gFehler = gFehler + 1
                            vverbSQL.Close()
                            vverbSQL = Nothing
                            MeldungAnzeigenSQL("Datenbank erstellen abgebrochen.", 100)
                            Exit Sub
                        End Try
                    Else
                        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank " & gSQLDBNAme & " wird nicht ersetzt, Datenbank erstellen abgebrochen.")
                        vverbSQL.Close()
                        vverbSQL = Nothing
                        MeldungAnzeigenSQL("Datenbank erstellen abgebrochen.", 100)
                        Exit Sub
                    End If

                ' Any other restore error stops the install with the server's message shown to the
                ' user.
                Case Else
                    MsgBox("Die Datenbank " & gSQLDBNAme & " konnte aufgrund Fehlers nicht angelegt werden, bitte kontrollieren Sie das Installationsprotokoll. " _
                                   & " Fehler: " & SQLEX.Message)

                    gFehler = gFehler + 1
                    vverbSQL.Close()
                    vverbSQL = Nothing
                    MeldungAnzeigenSQL("Datenbank installieren abgebrochen.", 100)
                    Exit Sub
            End Select
        End Try
        ' Clears the Err object left set by the handled catch paths, so later Err checks do not
        ' see a stale error.
        Err.Clear()

        'Datenbank als standard für kpppt-benutzer festlegen -----------------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("StandardDB festlegen...", 70)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Standarddatenbank für KPPPT-Benutzer wird angelegt...")

        ' With the new database as the login's default, its connections open there without Initial
        ' Catalog.
        vSQLBefehl.CommandText = "EXEC sys.sp_defaultdb '" & fSQLText(gSQLUser) & "', '" & fSQLText(gSQLDBNAme) & "'"
        ' The restore has finished by now, so the database exists when the login's default is
        ' changed.
        Try
            vSQLBefehl.ExecuteNonQuery()
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Standarddatenbank für KPPPT-Benutzer wurde erfolgreich angelegt.")
        Catch
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Standarddatenbank für KPPPT-Benutzer konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
        End Try


        ' The connection is closed and reopened with Initial Catalog, because sp_changedbowner
        ' acts on the current database.
        vverbSQL.Close()

        'Besitz übernehmen --------------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("Besitz übernehmen...", 80)
        ' Both connection string forms end without a semicolon, so this appends a valid key/value
        ' pair.
        vVerbStr = vVerbStr & ";Initial Catalog=" & gSQLDBNAme
        vverbSQL.ConnectionString = vVerbStr

        vverbSQL.Open()

        vSQLBefehl.Connection = vverbSQL
        ' Makes the program login the database owner, so it has full rights inside the restored
        ' database. A failure is only shown and the install continues.
        vSQLBefehl.CommandText = "EXEC sp_changedbowner '" & fSQLText(gSQLUser) & "'"
        Try
            vSQLBefehl.ExecuteNonQuery()
        Catch EX As SqlClient.SqlException
            MsgBox(EX.Message)
            Err.Clear()
        End Try

        'Lizenzen eintragen ------------------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenSQL("Lizenz eintragen...", 95)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lizenz wird eingetragen...")
        ' The licence is written only for the shipped empty database. A restored user backup keeps
        ' the licence it already has.
        If SQLAnbindung.MusterDB.Checked = False Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lizenz wird nicht verändert, da keine Erstinstallation sondern Rücksicherung.")
        Else
            ' With no key entered, the key column is cleared and a trial end 60 days from now is
            ' stored, passed through fVS and quoted. The text form of that date depends on the
            ' current culture.
            If SQLAnbindung.vKey.Text = "" And SQLAnbindung.MusterDB.Checked = True Then
                'KEINE GÜLTIGE LIZENZ EINGETRAGEN-> Dann wird ein 60-Tage Testzeitraum eingetragen
                vSQLBefehl.CommandText = "Update dbo._tabVersion set DBK = NULL, DBD = '" & fSQLText(fVS(Date.Now.AddDays(60).ToString)) & "'"
                Try
                    vSQLBefehl.ExecuteNonQuery()
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Keine gültige Lizenz eingetragen, Testversion wurde aktiviert, gültig bis " & Date.Now.AddDays(60))
                Catch SqlEx As SqlClient.SqlException
                    MsgBox(SqlEx.Message)
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lizenz konnte nicht eingetragen werden. Fehler: " & SqlEx.ErrorCode & " " & SqlEx.Message)
                    gFehler = gFehler + 1
                    Err.Clear()
                End Try
            Else
                ' With a key, it is stored through fVS and the trial date is cleared. Only one of
                ' DBK and DBD is set at a time.
                vSQLBefehl.CommandText = "Update dbo._tabVersion set DBK = '" & fSQLText(fVS(SQLAnbindung.vKey.Text)) & "', DBD = NULL"
                Try
                    vSQLBefehl.ExecuteNonQuery()
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lizenz wurde erfolgreich eingetragen.")
                Catch EX As SqlClient.SqlException
                    MsgBox(EX.Message)
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] Lizenz konnte nicht eingetragen werden. Fehler: " & EX.ErrorCode & " " & EX.Message)
                    gFehler = gFehler + 1
                    Err.Clear()
                End Try
            End If
        End If


        vverbSQL.Close()

        vverbSQL = Nothing

        SQLAnbindung.Fortschritt.Value = 100
        ' The key field is replaced by its fVS form after it has been written, so the form no
        ' longer shows the typed key.
        SQLAnbindung.vKey.Text = fVS(SQLAnbindung.vKey.Text)
        SQLAnbindung.Meldung.Text = "Fertig!"
        ' Closing SQLAnbindung and enabling Deinstallieren mark the end of a full run. The early
        ' exits above leave both forms as they are.
        SQLAnbindung.Close()
        Setup.Deinstallieren.Enabled = True
        Setup.Abbrechen.Text = "&Fertig!"
    End Sub

    ''' <summary>
    ''' Makes sure the folder named by pPfad exists, creating it if needed. A failure is logged and
    ''' counted in gFehler but does not stop the caller. pPfad must end in one separator character,
    ''' because exactly one last character is dropped.
    ''' </summary>
    Public Sub PruefeOrdner(ByVal pPfad As String, ByVal pOrdnerArt As String)

        On Error Resume Next
        Dim vOrdner As String

        ' Drops the trailing backslash, e.g. "D:\Daten\" becomes "D:\Daten".
        vOrdner = Left(pPfad, Len(pPfad) - 1)

        ' CreateDirectory also creates missing parent folders, so a single call covers nested
        ' paths.
        If Directory.Exists(vOrdner) = False Then

            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & gProgrammkuerzel & " " & pOrdnerArt & " " & vOrdner & " ist nicht vorhanden, Ordner wird angelegt...")
            System.IO.Directory.CreateDirectory(vOrdner)

            ' On Error Resume Next turns a CreateDirectory exception into an Err value, which is
            ' checked here.
            If Err.Number <> 0 Then
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & gProgrammkuerzel & " " & pOrdnerArt & " " & vOrdner & " konnte nicht angelegt werden. Fehler: " & Err.Number & " " & Err.Description)
                gFehler = gFehler + 1
                Err.Clear()
            Else
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & gProgrammkuerzel & " " & pOrdnerArt & " " & vOrdner & " wurde angelegt.")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the install progress bar and status text. DoEvents lets the form repaint, because the
    ''' SQL work blocks the UI thread. Values used in this module run from 20 to 100.
    ''' </summary>
    Sub MeldungAnzeigenSQL(ByVal pText As String, ByVal pZahl As Integer)

        SQLAnbindung.Fortschritt.Value = pZahl
        SQLAnbindung.Meldung.Text = pText
        Call Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same as MeldungAnzeigenSQL but for the uninstall form.
    ''' </summary>
    Sub MeldungAnzeigenUninstall(ByVal pText As String, ByVal pZahl As Integer)

        UnInstall.Fortschritt.Value = pZahl
        UnInstall.Meldung.Text = pText
        Call Application.DoEvents()
    End Sub

#End Region

#Region "Prüfen, ob auf einem SQL Server die Datenbanken vorhanden sind"
    ''' <summary>
    ''' Returns True when the program login can open a connection to pServermitPort with the program
    ''' database as its catalog.
    ''' </summary>
    Public Function ProgrammDBVorhanden(ByVal pServermitPort As String) As Boolean

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Suche SQL Server mit KPPPT...")
        Dim verbsimp As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim vverbstr As String

        On Error Resume Next


        ' Only checks that the program login can connect with the stored password, and no query is
        ' run. With the database as Initial Catalog, SQL Server refuses the login if that database
        ' is missing. So a server counts only where the login and the database both exist.
        ' gSQLUser, gSQLPasswort and gSQLDBNAme must be set before this runs.
        vverbstr = (New SqlConnectionStringBuilder With {.Password = gSQLPasswort, .UserID = gSQLUser, .DataSource = pServermitPort, .InitialCatalog = gSQLDBNAme}).ConnectionString


        verbsimp.ConnectionString = vverbstr

        ' Under On Error Resume Next a failed Open does not throw. It leaves Err.Number non-zero,
        ' and the result is taken from that.
        verbsimp.Open()


        If Err.Number = 0 Then
            ProgrammDBVorhanden = True
        Else
            ProgrammDBVorhanden = False

        End If
        Err.Clear()

        ' If Open failed, Close still runs here and is ignored by the error mode above.
        verbsimp.Close()
        verbsimp = Nothing
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Suche SQL Server mit KPPPT abgeschlossen." & vbNewLine)
    End Function
    ''' <summary>
    ''' Builds the uninstall server list. Each server that Server_Vorhanden put into
    ''' Setup.LocalServers and whose program database passes ProgrammDBVorhanden is added to
    ''' UnInstall.MeineServer.
    ''' </summary>
    Public Sub FindSQLserversmitDatenbank()

        ' Items are added without clearing MeineServer first, so a second call adds entries again.
        For Each zeile In Setup.LocalServers.Items

            If ProgrammDBVorhanden(zeile.ToString) = True Then
                UnInstall.MeineServer.Items.Add(zeile.ToString)

            End If
        Next

        UnInstall.Text = "Verfügbare SQL-Server mit KPPPT-Datenbanken"
        Call Application.DoEvents()
        UnInstall.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Removes the program database and then the program login from pServer. The names come from
    ''' gSQLDBNAme and gSQLUser. Under On Error Resume Next, each step checks Err.Number itself.
    ''' Only a failed connection or a failed switch to single-user stops the run. A failed DROP is
    ''' reported and the login is still removed.
    ''' </summary>
    Public Sub DB_Loeschen_SQL(ByVal pServer As String, ByVal pPW As String, ByVal pUserID As String)

        On Error Resume Next
        Dim vverbSQL As New SqlConnection, vverbstr As String
        Dim vSQLBefehl As New SqlClient.SqlCommand

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank entfernen...")
        'Verbindung zum Server--------------------------------------------------------------------------------------------------------------------------------------
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server herstellen...")
        MeldungAnzeigenUninstall("Verbindung zum Server herstellen...", 20)

        ' Connects to master, because a database cannot be dropped by a session that is using it.
        If UnInstall.chkIntSec.Checked Then
            vverbstr = "Integrated Security=SSPI;Data Source=" & pServer & ";Initial Catalog=master"
        Else
            vverbstr = (New SqlConnectionStringBuilder With {.Password = pPW, .UserID = pUserID, .DataSource = pServer, .InitialCatalog = "master"}).ConnectionString
        End If
        vverbSQL.ConnectionString = vverbstr

        vverbSQL.Open()

        If Err.Number <> 0 Then
            MsgBox("Der ausgewählte Server existiert nicht oder ist nicht erreichbar. Bitte überprüfen Sie Ihre Angaben und versuchen Sie es erneut.")
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Verbindung zum Server fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
            UnInstall.Fortschritt.Value = 0
            UnInstall.Fortschritt.Visible = False
            Exit Sub
        End If
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Verbindung zum Server hergestellt.")
        'Datenbank löschen --------------------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenUninstall("Datenbank loeschen...", 50)
        'Set SINGLE_USER mode

        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Datenbankmodus auf Single User umstellen...")

        vSQLBefehl.Connection = vverbSQL
        vSQLBefehl.CommandType = CommandType.Text
        ' SINGLE_USER WITH ROLLBACK IMMEDIATE ends other sessions and rolls back their work, so
        ' the DROP that follows is not blocked by open connections.
        vSQLBefehl.CommandText = "ALTER DATABASE " & fSQLName(gSQLDBNAme) & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
        vSQLBefehl.ExecuteNonQuery()

        If Err.Number <> 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Datenbankmodus auf Single User umstellen fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
            vverbSQL.Close()
            UnInstall.Fortschritt.Value = 0
            UnInstall.Fortschritt.Visible = False
            Exit Sub
        End If
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbankmodus auf Single User umgestellt.")
        'Delete Database
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Datenbank löschen...")
        ' The bracket quoting keeps names with spaces or ] valid in the statement.
        vSQLBefehl.CommandText = "DROP DATABASE " & fSQLName(gSQLDBNAme)

        vSQLBefehl.ExecuteNonQuery()


        If Err.Number <> 0 Then
            MsgBox("Die Datenbank konnte nicht gelöscht werden. Grund: " & Err.Number & " " & Err.Description)
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Datenbank löschen fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            gFehler = gFehler + 1
            Err.Clear()
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Datenbank erfolgreich gelöscht.")
        End If

        'Datenbank Benutzer wie vorher löschen ------------------------------------------------------------------------------------------------------------
        MeldungAnzeigenUninstall("SQL-Benutzer entfernen...", 70)
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "SQL-Benutzer für KPPPT entfernen...")
        ' The login is dropped as a stored procedure call with a parameter, so no quoting is
        ' needed. The login name comes from gSQLUser, not from pUserID.
        vSQLBefehl.CommandType = CommandType.StoredProcedure
        vSQLBefehl.CommandText = "sys.sp_dropLogin"
        vSQLBefehl.Parameters.Clear()
        vSQLBefehl.Parameters.AddWithValue("@loginame", gSQLUser)

        vSQLBefehl.ExecuteNonQuery()

        If Err.Number <> 0 Then
            MsgBox("Der Benutzer konnte nicht gelöscht werden. Grund: " & Err.Number & " " & Err.Description)
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "SQL-Benutzer für KPPPT entfernen fehlgeschlagen. Fehler: " & Err.Number & " " & Err.Description)
            Err.Clear()
            gFehler = gFehler + 1
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "SQL-Benutzer für KPPPT erfolgreich entfernt.")
        End If

        vverbSQL.Close()

        MeldungAnzeigenUninstall("Fertig!", 100)
        UnInstall.Close()
        Setup.Abbrechen.Text = "Deinstalliert!"

    End Sub


    ''' <summary>
    ''' Lists the SQL Server instances that the network browse reports for this computer, apart from
    ''' those whose version starts with "9.". They go into Setup.LocalServers, with their versions
    ''' in Setup.LocalServerVersions at the same index. Returns the newline-joined list held in
    ''' gAlleServer, or "" when none qualify.
    ''' </summary>
    Public Function Server_Vorhanden() As String
        Dim rowTable As DataTable
        Dim instance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        Setup.LocalServers.Items.Clear()
        gAlleServer = ""

        Setup.LocalServerVersions.Items.Clear()

        SQLAnbindung.Cursor = Cursors.WaitCursor
        SQLAnbindung.InstallDB.Enabled = False
        Dim rowData As DataRow
        Dim vRueckgabe, vServerName, serverVersion As String
        Dim PCName As String = My.Computer.Name

        SQLAnbindung.Text = "Suche SQL-Server, bitte warten..."
        Call Application.DoEvents()
        ' SqlDataSourceEnumerator.GetDataSources returns columns ServerName, InstanceName,
        ' IsClustered and Version. The code below reads them by index 0, 1 and 3. The call blocks
        ' while it searches the network.
        rowTable = instance.GetDataSources()

        For Each rowData In rowTable.Rows

            ' Rows for other computers are skipped, so only local instances are offered.
            If PCName = rowData(0).ToString Then
                vServerName = rowData(0).ToString
                ' A named instance is shown as computer\instance, e.g. "WS01" and "SQLEXPRESS"
                ' give "WS01\SQLEXPRESS". The default instance has an empty InstanceName and stays
                ' "WS01".
                If rowData(1).ToString <> "" Then vServerName = vServerName & "\" & rowData(1).ToString
                serverVersion = rowData(3).ToString()

                ' Wenn die Server-Version keine Nummer liefert
                If Len(serverVersion) = 0 Then
                    serverVersion = "Version unbekannt"
                End If
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Server gefunden: " & vServerName)
                gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Version gefunden: " & serverVersion)
                ' Wenn die Version mit 9. beginnt, dann SQL Server 2005-Version

                If serverVersion.StartsWith("9.") Then
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Server nicht zu Auswahlliste hinzugefügt: " & vServerName)
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Version nicht zu Auswahlliste hinzugefügt: " & serverVersion)

                Else
                    ' Gefundenen Namen der Liste hinzufügen
                    gAlleServer = gAlleServer & vbNewLine & vServerName

                    ' The two lists are filled together, so index n in LocalServerVersions is the
                    ' version of server n in LocalServers.
                    Setup.LocalServers.Items.Add(vServerName)
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Server zu Auswahlliste hinzugefügt: " & vServerName)
                    Setup.LocalServerVersions.Items.Add(serverVersion)
                    gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Version zu Auswahlliste hinzugefügt: " & serverVersion)

                End If
            End If
        Next

        vRueckgabe = gAlleServer
        If vRueckgabe <> "" Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Erreichbare Microsoft SQL Server gefunden:" & gAlleServer)
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Keine erreichbaren Microsoft SQL Server gefunden")
        End If
        SQLAnbindung.Text = "Auf welchem SQL Server soll die Datenbank installiert werden?"
        SQLAnbindung.Cursor = Cursors.Default
        Call Application.DoEvents()
        Server_Vorhanden = vRueckgabe
    End Function



#End Region

#Region "Prüfen, ob ein gültiger Key an die Funktion übergeben wurde. Die Ziffernsumme 7-12 muss +10 und die Ziffernsumme 13-18 -10 zur Ziffernsumme 1-6 sein."
    ''' <summary>
    ''' Checks an 18-digit key by comparing three digit sums. The sum of digits 7–12 must be 10 more
    ''' than the sum of digits 1–6, and the sum of digits 13–18 must be 10 less. For example,
    ''' "222222444433110000" gives A=12, B=22, C=2, so it is valid. Characters after position 18 are
    ''' not read.
    ''' </summary>
    Public Function GueltigerKey(ByVal pKey As String) As Boolean
        Dim lGueltig As Boolean = False
        Dim A, B, C As Integer
        Dim I As Integer

        'Ziffernsumme 1-6
        For I = 1 To 6
            A = A + CInt(Mid(pKey, I, 1))
        Next I

        'Ziffernsumme 7-12
        For I = 7 To 12
            B = B + CInt(Mid(pKey, I, 1))
        Next I

        'Ziffernsumme 13-18
        For I = 13 To 18
            C = C + CInt(Mid(pKey, I, 1))
        Next I

        ' Because C cannot be negative, A must be at least 10 for a key to pass.
        If A + 10 = B And A - 10 = C Then
            lGueltig = True
        End If

        Return lGueltig
    End Function
#End Region


#Region "Namen der Instanz aus Servername, falls vorhanden, herauslesen"
    ''' <summary>
    ''' Returns the part after the first backslash, e.g. "PC\SQLEXPRESS" gives "SQLEXPRESS". A name
    ''' without a backslash gives "MSSQLSERVER", the name of the default instance.
    ''' </summary>
    Public Function FindInstance(ByVal pServer As String) As String
        Dim vPos As Integer, vInstanz As String
        vPos = InStr(1, pServer, "\")
        If vPos <> 0 Then
            ' Mid with a length longer than what is left returns the rest of the string, so Len -
            ' 1 always reaches the end.
            vInstanz = Mid(pServer, vPos + 1, Len(pServer) - 1)
        Else
            vInstanz = "MSSQLSERVER"
        End If

        Return vInstanz

    End Function
#End Region
#Region "Systemkonfiguration überprüfen"
    ''' <summary>
    ''' Shows the Setup form, locks it while Server_Vorhanden searches for local servers, then shows
    ''' advice based on whether any were found. It depends on gAlleServer having been filled by that
    ''' call.
    ''' </summary>
    Public Sub System_pruefen()
        'Systemkonfiguration überprüfen
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Systemprüfung...")
        Setup.Cursor = Cursors.WaitCursor
        Setup.Starttext.Text = "Systemkonfiguration wird überprüft, bitte warten...."
        Setup.Show()
        Call Application.DoEvents()
        ' The form is disabled during the search so that no clicks are handled while DoEvents
        ' runs.
        Setup.Enabled = False


        If Server_Vorhanden() <> "" Then
            Setup.OfficePfad.Text = "Es gibt erreichbare SQL Server auf Ihrem Computer: " & vbNewLine & gAlleServer & vbNewLine & vbNewLine _
                & "Wenn Sie KPPPT auf einem dieser Server installieren wollen," & vbNewLine _
                & "ist die Installation von SQL Server 2008 R2 Express nicht notwendig."
        Else
            Setup.OfficePfad.Text = "Es gibt keine erreichbaren SQL Server auf Ihrem Computer. " & vbNewLine _
                & "Bitte installieren Sie als erstes den SQL Server 2008 R2 Express."
        End If
        Setup.Starttext.Text = "Hinweise zur Installation:"
        Setup.Cursor = Cursors.Default
        Setup.Enabled = True
        gLogW.WriteLine("[" & DateTime.Now.ToString & "] " & "Systemprüfung abgeschlossen" & vbNewLine)
    End Sub

#End Region

#Region "Deinstallation"
    ''' <summary>
    ''' Runs the database removal and reports whether it went through without errors. The result
    ''' depends only on gFehler, which is reset here and raised by DB_Loeschen_SQL.
    ''' </summary>
    Public Sub Deinstallation(ByVal pServer As String, ByVal pBenutzer As String, ByVal pPW As String)
        'Wenn Datenbank, dann löschen

        On Error Resume Next

        gFehler = 0

        ' The parameter order differs: this routine takes (server, user, password) while
        ' DB_Loeschen_SQL takes (server, password, user).
        DB_Loeschen_SQL(pServer, pPW, pBenutzer)


        If gFehler > 0 Then
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Deinstallation wurde mit Fehlern abgeschlossen. Eventuell müssen Sie einige Dateien manuell entfernen.")
            MsgBox("Die Deinstallation der Anwendung KPP Auswahltool konnte nicht vollständig durchgeführt werden. Eventuell müssen Sie einige Dateien manuell entfernen.")
        Else
            gLogW.WriteLine("[" & DateTime.Now.ToString & "] Deinstallation wurde vollständig abgeschlossen.")
            MsgBox("Die Deinstallation der Anwendung KPPPT wurde vollständig durchfgeführt.")
        End If

    End Sub
#End Region

    Public Function fVS(ByVal strText As String) As String
        On Error Resume Next
        Dim intTemp As Integer, i As Integer, strHelp As String, strRet As String
        strRet = ""
        For i = 1 To Len(strText)
            strHelp = Mid(strText, i, 1)
            intTemp = Asc(strHelp)
            If i Mod 2 = 0 Then
                intTemp = intTemp + 1
            Else
                intTemp = intTemp - 1
            End If
            ' Wrap-around keeps the result inside 1–255, e.g. 256 becomes 1 and 0 becomes 255.
            If intTemp > 255 Then
                intTemp = intTemp - 255
            End If
            If intTemp < 1 Then
                intTemp = 255 + intTemp
            End If

            strRet = strRet & Chr(intTemp)
        Next i
        fVS = strRet
    End Function

    Public Function fES(ByVal strText As String) As String
        On Error Resume Next
        Dim intTemp As Integer, i As Integer, strHelp As String, strRet As String
        strRet = ""
        For i = 1 To Len(strText)
            strHelp = Mid(strText, i, 1)
            intTemp = Asc(strHelp)
            If i Mod 2 <> 0 Then
                intTemp = intTemp + 1
            Else
                intTemp = intTemp - 1
            End If
            If intTemp > 255 Then
                intTemp = intTemp - 255
            End If
            If intTemp < 1 Then
                intTemp = 255 + intTemp
            End If

            strRet = strRet & Chr(intTemp)
        Next i
        fES = strRet
    End Function

    'Text für ein SQL-Literal in Hochkommas maskieren
    Private Function fSQLText(ByVal pText As String) As String
        ' Doubles each single quote so the text can sit inside '...', e.g. O'Neil becomes O''Neil.
        Return Replace(pText, "'", "''")
    End Function

    'Namen für SQL in eckige Klammern setzen
    Private Function fSQLName(ByVal pName As String) As String
        ' Puts brackets around a name and doubles any ], e.g. a]b becomes [a]]b].
        Return "[" & Replace(pName, "]", "]]") & "]"
    End Function

End Module
