Imports System.Collections.Concurrent
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Threading

' Test helper: runs all WinForms work of the tests on one thread (the forms' default instances
' belong to the thread that made them) and answers the program's message boxes from a timer.
Public Module Oberflaeche

    Private ReadOnly Auftraege As New BlockingCollection(Of Action)
    Private ReadOnly Antworten As New ConcurrentQueue(Of DialogResult)
    ''' <summary> Text of every message box the program showed, in order. </summary>
    Public ReadOnly Meldungen As New List(Of String)
    Private mFaden As Thread

    ''' <summary> The next message boxes get these answers; any others get OK. </summary>
    Public Sub Antworte(ParamArray pAntworten As DialogResult())
        For Each a In pAntworten
            Antworten.Enqueue(a)
        Next
    End Sub

    Public Sub Ausfuehren(pAuftrag As Action)
        If mFaden Is Nothing Then
            mFaden = New Thread(AddressOf Schleife) With {.IsBackground = True}
            mFaden.SetApartmentState(ApartmentState.STA)
            mFaden.Start()
        End If
        Dim fertig As New ManualResetEventSlim()
        Dim fehler As Exception = Nothing
        Auftraege.Add(Sub()
                          Try
                              pAuftrag()
                          Catch ex As Exception
                              fehler = ex
                          Finally
                              fertig.Set()
                          End Try
                      End Sub)
        If Not fertig.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("Oberfläche antwortet nicht")
        If fehler IsNot Nothing Then ExceptionDispatchInfo.Capture(fehler).Throw()
    End Sub

    Private Sub Schleife()
        Dim uhr As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler uhr.Tick, AddressOf MeldungBeantworten
        uhr.Start()
        For Each auftrag In Auftraege.GetConsumingEnumerable()
            auftrag()
        Next
    End Sub

    Private Sub MeldungBeantworten(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Meldungen.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                Dim antwort As DialogResult = DialogResult.OK
                Antworten.TryDequeue(antwort)
                f.DialogResult = antwort
                f.Close()
            End If
        Next
    End Sub

    ''' <summary> Closes every window the test left open. </summary>
    Public Sub AllesSchliessen()
        Ausfuehren(Sub()
                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                           f.Close()
                       Next
                   End Sub)
        Meldungen.Clear()
        Dim rest As DialogResult
        While Antworten.TryDequeue(rest)
        End While
    End Sub

    ''' <summary> A fresh folder under the system's temp folder. </summary>
    Public Function NeuerOrdner() As String
        Dim pfad As String = Path.Combine(Path.GetTempPath(), "kpppt-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pfad)
        Return pfad
    End Function

End Module

' Test helper: starts a program the README's way (mono, MONO_IOMAP=all, Tmp set) and waits
' until its install log holds a text.
Public Module Programmstart

    Public Function StartenBisProtokoll(pExe As String, pTmp As String, pText As String) As String
        Dim info As New ProcessStartInfo("mono", """" & pExe & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("Tmp") = pTmp
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            Dim bis As Date = Date.Now.AddSeconds(60)
            Try
                Do While Date.Now < bis
                    For Each datei In Directory.GetFiles(pTmp, "*InstallLog_*.txt")
                        Dim inhalt As String = LeseGeteilt(datei)
                        If inhalt.Contains(pText) Then Return inhalt
                    Next
                    Threading.Thread.Sleep(250)
                Loop
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' True when a program was started with the argument within 10 seconds; the process is ended.
    ''' </summary>
    Public Function Gestartet(pProgramm As String, pArgument As String) As Boolean
        Dim bis As Date = Date.Now.AddSeconds(10)
        Do While Date.Now < bis
            For Each ordner In Directory.GetDirectories("/proc")
                Dim befehl As String = ""
                Try
                    befehl = File.ReadAllText(Path.Combine(ordner, "cmdline"))
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
                If befehl.Contains(pProgramm) AndAlso befehl.Contains(pArgument) Then
                    Process.GetProcessById(CInt(Path.GetFileName(ordner))).Kill()
                    Return True
                End If
            Next
            Threading.Thread.Sleep(200)
        Loop
        Return False
    End Function

    ''' <summary> Reads a file that another writer may still hold open. </summary>
    Public Function LeseGeteilt(pDatei As String) As String
        Using s As New FileStream(pDatei, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using r As New StreamReader(s)
                Return r.ReadToEnd()
            End Using
        End Using
    End Function

End Module
