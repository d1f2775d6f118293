' Stand-in for ADODB (a COM library not to be had here): the members the client calls.
' Open connects for real through System.Data.SqlClient for the providers MSOLEDBSQL and
' SQLOLEDB; any other or an empty provider fails as ADO does.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
End Enum

Public Enum ConnectModeEnum
    adModeUnknown = 0
    adModeReadWrite = 3
End Enum

Public Class Connection

    Private mVerbindung As SqlConnection

    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
    Public Property Mode As ConnectModeEnum = ConnectModeEnum.adModeUnknown

    Public Sub Open(ByVal ConnectionString As String)
        Dim teile As New DbConnectionStringBuilder()
        teile.ConnectionString = ConnectionString
        Dim provider As String = ""
        If teile.ContainsKey("Provider") Then provider = CStr(teile("Provider"))
        provider = provider.Split("."c)(0).Trim().ToUpperInvariant()
        If provider <> "MSOLEDBSQL" AndAlso provider <> "SQLOLEDB" Then
            ' adErrProviderNotFound
            Throw New COMException("Provider cannot be found. It may not be properly installed.", &H800A0E7A)
        End If
        teile.Remove("Provider")
        Try
            mVerbindung = New SqlConnection(teile.ConnectionString)
            mVerbindung.Open()
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is ArgumentException
            mVerbindung = Nothing
            Throw New COMException(ex.Message, &H80004005)
        End Try
    End Sub

    Public Sub Close()
        If mVerbindung IsNot Nothing Then mVerbindung.Close()
        mVerbindung = Nothing
    End Sub

End Class
