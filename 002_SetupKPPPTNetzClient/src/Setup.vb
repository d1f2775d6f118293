''' <summary>
''' Client-side network setup window for the checklist application. On load it sets the captions,
''' prepares the install log, stores the provider in gProvider and runs the system check. The driver
''' buttons run msiexec on the SQL Server OLE DB or ODBC client package from the SQLCLient folder
''' beside the executable, then log the outcome. When both buttons end up disabled, the system check
''' runs again. Cancel closes the log and offers to open it in Notepad before the form closes.
''' </summary>
Public Class Setup

    ''' <summary>
    ''' Folder of the running executable with a trailing backslash, so package names can be appended
    ''' directly, giving for example "&lt;folder&gt;\SQLCLient\msoledbsql.msi".
    ''' </summary>
    Dim strSetupPfad As String = New System.IO.FileInfo(Application.ExecutablePath).DirectoryName & "\" 'Ablageort des Setups
    Dim strSetup As String 'Bezeichnung des Hauptsetup-Programms

    Private Sub Frontend_Installation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Frontend_Installation.Click
        FrontendInstallieren.Show()
    End Sub

    Private Sub Setup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Frontend_Installation.Text = "Checklisten &Version 6.06"
        Willkommen.Text = "Willkommen bei der Installation der Checklisten Version 6.06 (Netzwerkinstallation Client)"
        Me.Text = "Setup KPPPT 6.06 (Netzwerkinstallation Client) - Setupversion 6.06 vom 16.01.2023"

        ' Installationsprotokoll initialisieren
        LogDatei_Bereitstellen()

        gProvider = Provider_Bestimmen()

        'Teste, welcher Datenbankprovider bzw. Treiber installiert ist
        System_pruefen()

    End Sub


    Private Sub Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Abbrechen.Click
        ' Errors raised while closing the log are ignored, so the prompt and Close still run.
        On Error Resume Next

        ' Installationsprotokoll abschließen
        gLogW.Close()

        gLogFS.Close()

        If MsgBox("Installationsprotokoll ansehen?", MsgBoxStyle.YesNo, "KPPPT-Installation") = MsgBoxResult.Yes Then
            Shell("notepad.exe " & gLogdatei, AppWinStyle.MaximizedFocus)
        End If

        Close()
    End Sub

    Private Sub AccessRuntime_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("Die Access-Runtime-Umgebung steht kostenlos im Microsoft-Download-Bereich zur Verfügung.", vbOKOnly)
    End Sub


    Private Sub MSSQLOLEDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MSSQLOLEDB.Click
        gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server OLEDB Client...")
        ' The Wait argument True blocks until msiexec exits, so the check below sees the finished
        ' installation. The quotes keep paths with spaces intact.
        Shell("Msiexec.exe /i """ & strSetupPfad & "SQLCLient\msoledbsql.msi""", AppWinStyle.NormalFocus, True)

        ' On failure the button stays enabled so the user can retry. It is disabled only once the
        ' driver is detected.
        If MSOLEDBSQLNichtInstalliert() = True Then
            MSSQLOLEDB.Enabled = True
            gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server OLEDB fehlgeschlagen")
        Else
            MSSQLOLEDB.Enabled = False
            gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server OLEDB abgeschlossen.")
        End If

        ' The system check runs again only when neither driver button is enabled, meaning both
        ' clients are installed.
        If MSSQLOLEDB.Enabled = False And MSSQLODBC.Enabled = False Then
            System_pruefen()
        End If

    End Sub

    Private Sub MSSQLODBC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MSSQLODBC.Click
        gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server ODBC Client...")
        Shell("Msiexec.exe /i """ & strSetupPfad & "SQLCLient\msodbcsql.msi""", AppWinStyle.NormalFocus, True)

        If MSODBCSQLNichtInstalliert() = True Then
            MSSQLODBC.Enabled = True
            gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server ODBC fehlgeschlagen")
        Else
            MSSQLODBC.Enabled = False
            gLogW.WriteLine("[" & Date.Now.ToString() & "] " & "Installation SQL Server ODBC abgeschlossen.")
        End If

        If MSSQLOLEDB.Enabled = False And MSSQLODBC.Enabled = False Then
            System_pruefen()
        End If

    End Sub

    Private Sub Deinstallieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Deinstallieren.Click
        Deinstallation()
    End Sub
End Class
