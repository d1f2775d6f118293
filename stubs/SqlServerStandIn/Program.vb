' Stand-in for SQL Server, which this machine lacks: a small server that speaks TDS over TCP
' (SQL logins only), answers the SQL Server Browser's UDP queries, records its instance in the
' registry as SQL Server's setup does, and carries out for real the statements and procedure
' calls that the two setup programs send. Settings: App.config, or Key=Value arguments.
Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32

Module Program

    Public Setting As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Const ProductVersion As String = "15.0.2000.5"
    Public ReadOnly MachineName As String = Environment.MachineName

    Function Main(args As String()) As Integer
        For Each key As String In ConfigurationManager.AppSettings.AllKeys
            Setting(key) = ConfigurationManager.AppSettings(key)
        Next
        For Each arg In args
            Dim pos As Integer = arg.IndexOf("="c)
            If pos > 0 Then Setting(arg.Substring(0, pos)) = arg.Substring(pos + 1)
        Next

        Dim dataFolder As String = Setting("DataFolder")
        Directory.CreateDirectory(Path.Combine(dataFolder, "DATA"))
        Directory.CreateDirectory(Path.Combine(dataFolder, "Log"))
        RecordInstance(dataFolder)
        Server.Load(Path.Combine(dataFolder, "master.txt"))

        Dim listener As TcpListener = TcpListener.Create(CInt(Setting("Port")))
        listener.Start()
        Dim browserThread As New Thread(AddressOf Browser.Run) With {.IsBackground = True}
        browserThread.Start()
        Console.WriteLine("SQL Server stand-in " & MachineName & "\" & Setting("Instance") & " listening on TCP " & Setting("Port"))

        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function

    ''' <summary>
    ''' Writes the keys that SQL Server's setup leaves: the instance's id under Instance Names\SQL,
    ''' its default data and log folders, and its data root.
    ''' </summary>
    Private Sub RecordInstance(dataFolder As String)
        Dim instance As String = Setting("Instance")
        Dim instanceId As String = "MSSQL15." & instance
        Const root As String = "SOFTWARE\Microsoft\Microsoft SQL Server\"
        Using key = Registry.LocalMachine.CreateSubKey(root & "Instance Names\SQL")
            key.SetValue(instance, instanceId)
        End Using
        Using key = Registry.LocalMachine.CreateSubKey(root & instanceId & "\MSSQLServer")
            key.SetValue("DefaultData", Path.Combine(dataFolder, "DATA"))
            key.SetValue("DefaultLog", Path.Combine(dataFolder, "Log"))
        End Using
        Using key = Registry.LocalMachine.CreateSubKey(root & instanceId & "\Setup")
            key.SetValue("SQLDataRoot", dataFolder)
        End Using
    End Sub

End Module

''' <summary> The SQL Server Browser: answers the instance list and an instance's TCP port. </summary>
Module Browser

    Private Const ClntBcastEx As Byte = 2, ClntUcastEx As Byte = 3, ClntUcastInst As Byte = 4, SvrResp As Byte = 5

    Public Sub Run()
        Dim udp As New UdpClient(CInt(Setting("BrowserPort")))
        Do
            Dim remote As New IPEndPoint(IPAddress.Any, 0)
            Dim request As Byte() = udp.Receive(remote)
            If request.Length = 0 Then Continue Do
            Dim instance As String = Setting("Instance")
            Dim answer As Boolean = request(0) = ClntBcastEx OrElse request(0) = ClntUcastEx
            If request(0) = ClntUcastInst Then
                Dim asked As String = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0))
                answer = String.Equals(asked, instance, StringComparison.OrdinalIgnoreCase)
            End If
            If Not answer Then Continue Do
            Dim data As Byte() = Encoding.ASCII.GetBytes("ServerName;" & MachineName & ";InstanceName;" & instance &
                ";IsClustered;No;Version;" & ProductVersion & ";tcp;" & Setting("Port") & ";;")
            Dim response(data.Length + 2) As Byte
            response(0) = SvrResp
            BitConverter.GetBytes(CUShort(data.Length)).CopyTo(response, 1)
            data.CopyTo(response, 3)
            udp.Send(response, response.Length, remote)
        Loop
    End Sub

End Module
