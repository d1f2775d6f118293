' Stand-in for System.Data.Sql.SqlDataSourceEnumerator, whose GetDataSources throws
' NotImplementedException under Mono. Compiled into both programs, it shadows Mono's class by the
' same full name. It asks the SQL Server Browser of one host (environment variable
' SQLBROWSER_HOST; default this machine) over UDP 1434 and fills the same columns.
Imports System.Data
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Global.System.Data.Sql

    Public NotInheritable Class SqlDataSourceEnumerator

        Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator()

        Private Sub New()
        End Sub

        Public Function GetDataSources() As DataTable
            Dim table As New DataTable("SqlDataSources")
            table.Columns.Add("ServerName", GetType(String))
            table.Columns.Add("InstanceName", GetType(String))
            table.Columns.Add("IsClustered", GetType(String))
            table.Columns.Add("Version", GetType(String))
            Dim host As String = Environment.GetEnvironmentVariable("SQLBROWSER_HOST")
            If String.IsNullOrEmpty(host) Then host = Environment.MachineName

            Using udp As New UdpClient()
                udp.Client.ReceiveTimeout = 2000
                ' CLNT_UCAST_EX: every instance of the host
                udp.Send(New Byte() {3}, 1, host, 1434)
                Dim response As Byte()
                Try
                    Dim remote As New IPEndPoint(IPAddress.Any, 0)
                    response = udp.Receive(remote)
                Catch ex As SocketException
                    Return table
                End Try
                If response.Length < 3 OrElse response(0) <> 5 Then Return table
                ' SVR_RESP: "ServerName;A;InstanceName;B;IsClustered;No;Version;V;tcp;1433;;" per instance
                Dim text As String = Encoding.ASCII.GetString(response, 3, Math.Min(BitConverter.ToUInt16(response, 1), response.Length - 3))
                For Each entry In text.Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim parts As String() = entry.Split(";"c)
                    Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For i = 0 To parts.Length - 2 Step 2
                        values(parts(i)) = parts(i + 1)
                    Next
                    If values.ContainsKey("ServerName") Then
                        table.Rows.Add(values("ServerName"), Value(values, "InstanceName"), Value(values, "IsClustered"), Value(values, "Version"))
                    End If
                Next
            End Using
            Return table
        End Function

        Private Shared Function Value(values As Dictionary(Of String, String), key As String) As String
            Return If(values.ContainsKey(key), values(key), "")
        End Function

    End Class

End Namespace
