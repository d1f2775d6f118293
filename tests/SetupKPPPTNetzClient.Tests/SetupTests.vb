Imports System.IO
Imports Microsoft.Win32



''' <summary> Jobs B1 to B3 and B6: the client's Setup window. </summary>
Public Class SetupTests
    Implements IDisposable

    Public Sub New()
        Environment.SetEnvironmentVariable("Tmp", NeuerOrdner())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AllesSchliessen()
        If gLogW IsNot Nothing Then gLogW.Dispose()
    End Sub

    <Fact>
    Public Sub B1_Start_oeffnet_Protokoll_und_prueft_System()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetupKPPPTNetzClient.exe")
        Dim protokoll As String = StartenBisProtokoll(exe, NeuerOrdner(), "Systemprüfung abgeschlossen")

        Assert.StartsWith("Installationsprotokoll KPPPT 6.06 (Netzwerkinstallation Client)", protokoll)
        Assert.Contains("Suche installierte Access Version", protokoll)
    End Sub

End Class
