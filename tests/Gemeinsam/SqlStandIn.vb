Imports System.Data.SqlClient
Imports System.IO

' Test helper: starts the SQL Server stand-in once per test run, with a fresh data folder, and
' puts the setup media (KPPPT606, SQLCLient) beside the running test host, where the programs
' look for them (Application.ExecutablePath).
Public Module SqlStandIn

    Public Const AdminLogin As String = "sa"
    Public Const AdminPasswort As String = "Test!Admin1"
    Public ReadOnly Instanz As String = Environment.MachineName & "\SQLEXPRESS"
    Private mDatenordner As String
    Private mProzess As Process

    ''' <summary> The data folder of the running stand-in (its registry defaults lie below it). </summary>
    Public Function Datenordner() As String
        Return mDatenordner
    End Function

    Public Sub Beenden()
        mProzess.Kill()
        mProzess.WaitForExit()
    End Sub

    Public Sub Starten()
        mDatenordner = NeuerOrdner()
        Dim info As New ProcessStartInfo("mono", """" & Projektdatei("stubs", "bin", "SqlServerStandIn.exe") & """ DataFolder=" & mDatenordner & " AdminPassword=" & AdminPasswort) With
            {.UseShellExecute = False, .RedirectStandardOutput = True}
        mProzess = Process.Start(info)
        Dim zeile As String = mProzess.StandardOutput.ReadLine()
        If zeile Is Nothing OrElse Not zeile.Contains("listening") Then Throw New InvalidOperationException("SQL Server stand-in did not start: " & zeile)
        MedienBereitstellen()
    End Sub

    ''' <summary> The setup media beside the running program, as the build leaves them. </summary>
    Public Sub MedienBereitstellen()
        Dim programmOrdner As String = Path.GetDirectoryName(Application.ExecutablePath)
        For Each medium In {"KPPPT606", "SQLCLient"}
            Dim link As String = Path.Combine(programmOrdner, medium)
            If File.Exists(link) OrElse Directory.Exists(link) Then Process.Start("rm", "-f " & link).WaitForExit()
            Dim quelle As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, medium)
            If Directory.Exists(quelle) Then Process.Start("ln", "-s " & quelle & " " & link).WaitForExit()
        Next
    End Sub

    ''' <summary> A file of this repository, found upwards from the tests' folder. </summary>
    Public Function Projektdatei(ParamArray pTeile As String()) As String
        Dim ordner As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine({ordner}.Concat(pTeile).ToArray()))
            ordner = Path.GetDirectoryName(ordner.TrimEnd("/"c))
        Loop
        Return Path.Combine({ordner}.Concat(pTeile).ToArray())
    End Function

    ''' <summary> Starts the database setup, opens SQLAnbindung (KPPPT-Datenbank erstellen) and fills it in. </summary>
    Public Function AnbindungAusfuellen(pDatenbank As String, pBenutzer As String, pPasswort As String) As SetupKPPPT_Netz.SQLAnbindung
        Dim formulare = SetupKPPPT_Netz.My.MyProject.Forms
        formulare.Setup.Show()
        formulare.Setup.KPPDB.PerformClick()
        With formulare.SQLAnbindung
            .txtUserID.Text = AdminLogin
            .txtPwd.Text = AdminPasswort
            .DBName.Text = pDatenbank
            .DBBenutzer.Text = pBenutzer
            .DBPasswort.Text = pPasswort
            .DBPasswortWiederholung.Text = pPasswort
        End With
        Return formulare.SQLAnbindung
    End Function

    ''' <summary> Opens a connection to the stand-in; Nothing when the login is refused. </summary>
    Public Function Verbinden(pBenutzer As String, pPasswort As String, Optional pDatenbank As String = "") As SqlConnection
        Dim verbindung As New SqlConnection("Data Source=" & Instanz & ";User ID=" & pBenutzer & ";Password=" & pPasswort & ";Pooling=false" &
                                            If(pDatenbank = "", "", ";Initial Catalog=" & pDatenbank))
        Try
            verbindung.Open()
            Return verbindung
        Catch ex As SqlException
            Return Nothing
        End Try
    End Function

    ''' <summary> The rows of a table in a database file of the stand-in, as tab-separated lines. </summary>
    Public Function Zeilen(pDatei As String) As String()
        Return File.ReadAllLines(pDatei).Where(Function(z) z.StartsWith("Row" & vbTab)).ToArray()
    End Function

End Module

''' <summary> A test class that needs the stand-in gets its own, running while the class runs. </summary>
Public Class SqlStandInFixture
    Implements IDisposable

    Public Sub New()
        Starten()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Beenden()
    End Sub

End Class
