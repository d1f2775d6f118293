' Network database setup form: on load it sets its German captions, then calls
' LogDatei_Bereitstellen and System_pruefen in that order. Its buttons open SQLAnbindung or
' UnInstall, and cancelling closes the shared log and offers to show it in Notepad.
Imports System
Imports System.text.StringBuilder
Imports System.Security.AccessControl
Imports System.Security.Principal

Public Class Setup
    Dim strSetupPfad As String
    Dim strSetup As String

    Private Sub Setup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        KPPDB.Text = "KPPPT-&Datenbank erstellen"
        Willkommen.Text = "Willkommen bei der Installation der KPPPT Version 6.06 (Netzwerkinstallation Datenbank)"
        Me.Text = "Setup KPPPT 6.06 (Netzwerkinstallation Datenbank) - Setupversion 6.06 vom 16.01.2023"
        Deinstallieren_Label.Text = "Entfernen Sie die Datenbank KPPPT vom ausgewählten Server"

        ' Prepares the log before anything else, since KPPDB_Click later writes to gLogW.
        LogDatei_Bereitstellen()

        System_pruefen()
    End Sub

    Private Sub Abbrechen_Click(sender As Object, e As EventArgs) Handles Abbrechen.Click
        ' Errors are ignored so an already closed log cannot stop the form from closing.
        On Error Resume Next

        ' The writer is closed before its stream so its buffered lines are flushed first.
        gLogW.Close()
        gLogFS.Close()

        If MsgBox("Installationsprotokoll ansehen?", MsgBoxStyle.YesNo, "KPPPT Installation") = MsgBoxResult.Yes Then
            Shell("notepad.exe " & gLogdatei, AppWinStyle.MaximizedFocus)
        End If

        Me.Close()
    End Sub

    Private Sub KPPDB_Click(sender As Object, e As EventArgs) Handles KPPDB.Click
        ' A leading newline separates this section from earlier log entries.
        gLogW.WriteLine(vbNewLine & "[" & Date.Now.ToString & "] " & "KPPPT-Backendinstallation...")
        SQLAnbindung.Show()
    End Sub


    Private Sub Deinstallieren_Click(sender As Object, e As EventArgs) Handles Deinstallieren.Click
        UnInstall.Show()
    End Sub
End Class
