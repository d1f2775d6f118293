Imports System.IO
Imports Microsoft.Win32

''' <summary> The client's Setup window. </summary>
Public Class SetupTests
    Implements IDisposable

    ''' <summary>
    ''' Registry keys whose CurrentVersion subkey stands for an installed OLE DB or ODBC driver.
    ''' </summary>
    Private Const OLEDB As String = "SOFTWARE\Microsoft\Microsoft OLE DB Driver for SQL Server"
    Private Const ODBC As String = "SOFTWARE\Microsoft\Microsoft ODBC Driver 17 for SQL Server"

    Public Sub New()
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        MedienBereitstellen()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AllesSchliessen()
        If gLogW IsNot Nothing Then gLogW.Dispose()
    End Sub

    ''' <summary> Sets which drivers this machine has, as their setups leave them in the registry. </summary>
    Private Shared Sub Treiber(pOLEDB As Boolean, pODBC As Boolean)
        ' True creates the driver's CurrentVersion subkey, and False removes its whole key tree
        ' without failing when it is absent. For example, (True, False) leaves OLE DB present and
        ' ODBC missing.
        For Each t In {(OLEDB, pOLEDB), (ODBC, pODBC)}
            If t.Item2 Then
                Registry.LocalMachine.CreateSubKey(t.Item1 & "\CurrentVersion").Close()
            Else
                Registry.LocalMachine.DeleteSubKeyTree(t.Item1, False)
            End If
        Next
    End Sub

    Private Shared Function Formular() As Setup
        ' The default Setup instance; after a test closes it, the next access yields a new one.
        Return SetupKPPPT_Netz_Client.My.MyProject.Forms.Setup
    End Function

    <Fact>
    Public Sub Start_oeffnet_Protokoll_und_prueft_System()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetupKPPPTNetzClient.exe")
        ' Runs the built client until its log reports the finished system check, then checks the
        ' log's heading and the Access search.
        Dim protokoll As String = StartenBisProtokoll(exe, NeuerOrdner(), "Systemprüfung abgeschlossen")

        Assert.StartsWith("Installationsprotokoll KPPPT 6.06 (Netzwerkinstallation Client)", protokoll)
        Assert.Contains("Suche installierte Access Version", protokoll)
    End Sub

    <Fact>
    Public Sub Systempruefung_gibt_nur_Fehlendes_an()
        ' First pass with no drivers and no Access: both driver buttons stay enabled, OfficePfad
        ' asks for the runtime, and gProvider stays empty.
        Treiber(False, False)
        Ausfuehren(Sub()
                       Formular().Show()
                       Assert.True(Formular().MSSQLOLEDB.Enabled)
                       Assert.True(Formular().MSSQLODBC.Enabled)
                       Assert.Contains("bitte installieren Sie die Runtime-Version", Formular().OfficePfad.Text)
                       Formular().Close()
                   End Sub)
        Assert.Equal("", gProvider)
        ' The writer is disposed and Tmp renewed, so the second pass starts from a new folder.
        gLogW.Dispose()

        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
        Treiber(True, True)
        ' The CurVer default value carries the Access version. The Finally block removes
        ' Access.Application so later tests find no Access.
        Using access = Registry.ClassesRoot.CreateSubKey("Access.Application\CurVer")
            access.SetValue("", "Access.Application.16")
        End Using
        Try
            Ausfuehren(Sub()
                           Formular().Show()
                           Assert.False(Formular().MSSQLOLEDB.Enabled)
                           Assert.False(Formular().MSSQLODBC.Enabled)
                           Assert.DoesNotContain("Runtime-Version", Formular().OfficePfad.Text)
                       End Sub)
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree("Access.Application", False)
        End Try
        ' With both drivers present, gProvider is MSOLEDBSQL and the log names Access version 16.
        Assert.Equal("MSOLEDBSQL", gProvider)
        gLogW.Dispose()
        Assert.Contains("MS Access Version 16 gefunden", File.ReadAllText(gLogdatei))
    End Sub

    <Fact>
    Public Sub installiert_OLEDB_Treiber()
        Treiber(False, False)
        Ausfuehren(Sub()
                       Formular().Show()
                       ' After installing, only the OLE DB button is disabled, and
                       ' MSOLEDBSQLNichtInstalliert reports the driver as present.
                       Formular().MSSQLOLEDB.PerformClick()
                       Assert.False(Formular().MSSQLOLEDB.Enabled)
                       Assert.True(Formular().MSSQLODBC.Enabled)
                   End Sub)

        Assert.False(MSOLEDBSQLNichtInstalliert())
        ' The writer is disposed before the log file is read.
        gLogW.Dispose()
        Assert.Contains("Installation SQL Server OLEDB abgeschlossen.", File.ReadAllText(gLogdatei))
    End Sub

    <Fact>
    Public Sub installiert_ODBC_Treiber_und_prueft_System_erneut()
        ' OLE DB present, ODBC missing. Installing ODBC triggers a second system check, so the log
        ' holds the finished-check line twice: splitting on it gives three parts, and three minus
        ' one is two.
        Treiber(True, False)
        Ausfuehren(Sub()
                       Formular().Show()
                       Formular().MSSQLODBC.PerformClick()
                       Assert.False(Formular().MSSQLODBC.Enabled)
                   End Sub)

        Assert.False(MSODBCSQLNichtInstalliert())
        gLogW.Dispose()
        Dim protokoll As String = File.ReadAllText(gLogdatei)
        Assert.Contains("Installation SQL Server ODBC abgeschlossen.", protokoll)
        Assert.Equal(2, protokoll.Split({"Systemprüfung abgeschlossen"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub Abbrechen_zeigt_Protokoll_und_schliesst()
        ' Tmp comes from the constructor here. The Yes answer is queued before Abbrechen, which
        ' must leave no form open, close gLogW and start notepad.exe with the log.
        Ausfuehren(Sub()
                       Formular().Show()
                       Antworte(DialogResult.Yes)
                       Formular().Abbrechen.PerformClick()
                       Assert.Equal(0, Application.OpenForms.Count)
                   End Sub)

        Assert.Equal("Installationsprotokoll ansehen?", Meldungen.Single())
        Assert.Throws(Of ObjectDisposedException)(Sub() gLogW.WriteLine())
        Assert.True(Gestartet("notepad.exe", gLogdatei))
    End Sub

End Class
