' Part of the SQL Server stand-in (see Program.vb): logins, databases and sessions, and the
' statements and procedures it carries out. State is kept in master.txt in the data folder; a
' database's table rows are kept in its data file, in the stand-in's own text format.
Imports System.Security.Cryptography

Public Class SqlError
    Public Number As Integer
    Public Severity As Byte
    Public Message As String
End Class

Public Class Result
    Public ReadOnly Errors As New List(Of SqlError)
    Public RowCount As Long = -1

    Public Sub Fail(number As Integer, message As String, Optional severity As Byte = 16)
        Errors.Add(New SqlError With {.Number = number, .Message = message, .Severity = severity})
    End Sub
End Class

Public Class LoginRecord
    Public Name, PasswordHash, DefaultDatabase As String
    Public Roles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
End Class

Public Class DatabaseRecord
    Public Name, BackupSetId, Owner, DataFile, LogFile As String
    Public SingleUser As Boolean
End Class

Public Module Server

    Private ReadOnly Gate As New Object()
    Private mMasterFile As String
    Private ReadOnly Logins As New Dictionary(Of String, LoginRecord)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Databases As New Dictionary(Of String, DatabaseRecord)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Sessions As New List(Of TdsSession)
    Private ReadOnly FixedRoles As String() = {"sysadmin", "serveradmin", "securityadmin", "processadmin", "setupadmin", "bulkadmin", "diskadmin", "dbcreator"}

#Region "State"

    Public Sub Load(masterFile As String)
        mMasterFile = masterFile
        Dim admin As New LoginRecord With {.Name = Setting("AdminLogin"), .PasswordHash = Hash(Setting("AdminPassword")), .DefaultDatabase = "master"}
        admin.Roles.Add("sysadmin")
        Logins(admin.Name) = admin
        Databases("master") = New DatabaseRecord With {.Name = "master", .Owner = admin.Name}
        If Not File.Exists(masterFile) Then Return
        For Each entry In File.ReadAllLines(masterFile)
            Dim f As String() = Fields(entry)
            If f(0) = "Login" Then
                Dim login As New LoginRecord With {.Name = f(1), .PasswordHash = f(2), .DefaultDatabase = f(3)}
                login.Roles.UnionWith(f.Skip(4))
                Logins(login.Name) = login
            ElseIf f(0) = "Database" Then
                Databases(f(1)) = New DatabaseRecord With {.Name = f(1), .BackupSetId = f(2), .Owner = f(3), .DataFile = f(4), .LogFile = f(5), .SingleUser = f(6) = "1"}
            End If
        Next
    End Sub

    Private Sub Save()
        Dim lines As New List(Of String)
        For Each l In Logins.Values.Where(Function(x) x.Name <> Setting("AdminLogin"))
            lines.Add(Line({"Login", l.Name, l.PasswordHash, l.DefaultDatabase}.Concat(l.Roles)))
        Next
        For Each d In Databases.Values.Where(Function(x) x.Name <> "master")
            lines.Add(Line({"Database", d.Name, d.BackupSetId, d.Owner, d.DataFile, d.LogFile, If(d.SingleUser, "1", "0")}))
        Next
        File.WriteAllLines(mMasterFile, lines)
    End Sub

    Private Function Hash(password As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(password))).Replace("-", "")
        End Using
    End Function

    ''' <summary> One line of tab-separated fields; NULL is \N, and \, tab and line breaks are escaped. </summary>
    Public Function Line(values As IEnumerable(Of String)) As String
        Return String.Join(vbTab, values.Select(Function(v) If(v Is Nothing, "\N",
            v.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n"))))
    End Function

    Public Function Fields(text As String) As String()
        Return text.Split(CChar(vbTab)).Select(Function(v) If(v = "\N", Nothing, Unescape(v))).ToArray()
    End Function

    Private Function Unescape(v As String) As String
        Dim sb As New StringBuilder()
        Dim i As Integer = 0
        While i < v.Length
            If v(i) = "\"c AndAlso i + 1 < v.Length Then
                i += 1
                sb.Append(If(v(i) = "t"c, vbTab, If(v(i) = "r"c, vbCr, If(v(i) = "n"c, vbLf, CStr(v(i))))))
            Else
                sb.Append(v(i))
            End If
            i += 1
        End While
        Return sb.ToString()
    End Function

    ''' <summary> Backslashes of Windows paths become this system's separators. </summary>
    Private Function LocalPath(p As String) As String
        Return p.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

#End Region

#Region "Sessions"

    Public Function Login(session As TdsSession, user As String, password As String, database As String, integrated As Boolean) As Result
        Dim result As New Result()
        SyncLock Gate
            Dim record As LoginRecord = Nothing
            If integrated OrElse user = "" Then
                result.Fail(18452, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.", 14)
            ElseIf Not Logins.TryGetValue(user, record) OrElse record.PasswordHash <> Hash(password) Then
                result.Fail(18456, "Login failed for user '" & user & "'.", 14)
            Else
                If database = "" Then database = record.DefaultDatabase
                Dim db As DatabaseRecord = Nothing
                If Not Databases.TryGetValue(database, db) Then
                    result.Fail(4060, "Cannot open database """ & database & """ requested by the login. The login failed.", 11)
                    result.Fail(18456, "Login failed for user '" & user & "'.", 14)
                ElseIf db.SingleUser AndAlso Sessions.Any(Function(s) s.Database.Equals(db.Name, StringComparison.OrdinalIgnoreCase)) Then
                    result.Fail(924, "Database '" & db.Name & "' is already open and can only have one user at a time.", 14)
                Else
                    session.LoginName = record.Name
                    session.Database = db.Name
                    Sessions.Add(session)
                End If
            End If
        End SyncLock
        Return result
    End Function

    Public Sub EndSession(session As TdsSession)
        SyncLock Gate
            Sessions.Remove(session)
        End SyncLock
    End Sub

    Private Function IsSysadmin(session As TdsSession) As Boolean
        Return Logins(session.LoginName).Roles.Contains("sysadmin")
    End Function

    Private Function IsDbCreator(session As TdsSession) As Boolean
        Return IsSysadmin(session) OrElse Logins(session.LoginName).Roles.Contains("dbcreator")
    End Function

#End Region

#Region "Statements"

    ''' <summary> Carries out one statement of a batch. </summary>
    Public Function Execute(session As TdsSession, text As String) As Result
        Dim result As New Result()
        SyncLock Gate
            Try
                Dim t As New Tokens(text)
                ' Only CREATE LOGIN, EXEC or EXECUTE, RESTORE DATABASE, ALTER DATABASE, DROP
                ' DATABASE and UPDATE are understood here; any other statement that SQL Server
                ' would run ends in t.Fail instead.
                If t.Accept("CREATE") AndAlso t.Accept("LOGIN") Then
                    CreateLogin(session, t, result)
                ElseIf t.Accept("EXEC") OrElse t.Accept("EXECUTE") Then
                    Dim name As String = t.Name()
                    Dim args As New List(Of KeyValuePair(Of String, String))
                    Do Until t.AtEnd
                        Dim param As String = ""
                        If t.Peek.StartsWith("@") Then param = t.Take() : t.Expect("=")
                        args.Add(New KeyValuePair(Of String, String)(param, t.Value()))
                        If Not t.Accept(",") Then Exit Do
                    Loop
                    t.Finish()
                    Return CallProcedure(session, name, args)
                ElseIf t.Accept("RESTORE") AndAlso t.Expect("DATABASE") Then
                    Restore(session, t, result)
                ElseIf t.Accept("ALTER") AndAlso t.Expect("DATABASE") Then
                    Dim db As DatabaseRecord = OwnDatabase(session, t.Name(), result, 5011)
                    t.Expect("SET") : t.Expect("SINGLE_USER")
                    Dim rollback As Boolean = t.Accept("WITH") AndAlso t.Expect("ROLLBACK") AndAlso t.Expect("IMMEDIATE")
                    t.Finish()
                    If db IsNot Nothing Then
                        For Each other In Sessions.Where(Function(s) s IsNot session AndAlso s.Database.Equals(db.Name, StringComparison.OrdinalIgnoreCase)).ToList()
                            If Not rollback Then result.Fail(5070, "Database state cannot be changed while other users are using the database '" & db.Name & "'") : Exit For
                            other.Kill()
                            Sessions.Remove(other)
                        Next
                        If result.Errors.Count = 0 Then db.SingleUser = True : Save()
                    End If
                ElseIf t.Accept("DROP") AndAlso t.Expect("DATABASE") Then
                    Dim db As DatabaseRecord = OwnDatabase(session, t.Name(), result, 3701)
                    t.Finish()
                    If db Is Nothing Then
                    ElseIf Sessions.Any(Function(s) s.Database.Equals(db.Name, StringComparison.OrdinalIgnoreCase)) Then
                        result.Fail(3702, "Cannot drop database """ & db.Name & """ because it is currently in use.")
                    Else
                        File.Delete(db.DataFile)
                        File.Delete(db.LogFile)
                        Databases.Remove(db.Name)
                        Save()
                    End If
                ElseIf t.Accept("UPDATE") Then
                    Update(session, t, result)
                Else
                    t.Fail()
                End If
            Catch ex As SyntaxException
                result.Errors.Clear()
                result.Fail(ex.Number, ex.Message)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                result.Fail(3634, "The operating system returned the error '" & ex.Message & "' while attempting '" & text.Split(" "c)(0) & "'.")
            End Try
        End SyncLock
        Return result
    End Function

    Private Sub CreateLogin(session As TdsSession, t As Tokens, result As Result)
        Dim name As String = t.Name()
        Dim login As New LoginRecord With {.Name = name, .DefaultDatabase = "master"}
        t.Expect("WITH")
        Do
            Dim optionName As String = t.Take().ToUpperInvariant()
            t.Expect("=")
            Dim value As String = t.Value()
            Select Case optionName
                Case "PASSWORD" : login.PasswordHash = Hash(value)
                Case "DEFAULT_DATABASE" : login.DefaultDatabase = value
                Case "DEFAULT_LANGUAGE", "CHECK_EXPIRATION", "CHECK_POLICY"
                Case Else : t.Fail(optionName)
            End Select
        Loop While t.Accept(",")
        t.Finish()
        ' Only sysadmin members may create logins here; SQL Server also lets securityadmin members
        ' and holders of ALTER ANY LOGIN do so.
        If Not IsSysadmin(session) Then
            result.Fail(15247, "User does not have permission to perform this action.")
        ElseIf login.PasswordHash Is Nothing Then
            t.Fail()
        ElseIf Logins.ContainsKey(name) Then
            result.Fail(15025, "The server principal '" & name & "' already exists.")
        Else
            Logins(name) = login
            Save()
        End If
    End Sub

    Private Sub Restore(session As TdsSession, t As Tokens, result As Result)
        Dim name As String = t.Name()
        t.Expect("FROM") : t.Expect("DISK") : t.Expect("=")
        Dim device As String = t.Value()
        Dim replace As Boolean = False
        Dim moves As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If t.Accept("WITH") Then
            Do
                If t.Accept("REPLACE") Then
                    replace = True
                ElseIf t.Expect("MOVE") Then
                    Dim logical As String = t.Value()
                    t.Expect("TO")
                    moves(logical) = LocalPath(t.Value())
                End If
            Loop While t.Accept(",")
        End If
        t.Finish()

        Dim existing As DatabaseRecord = Nothing
        Databases.TryGetValue(name, existing)
        If Not IsDbCreator(session) AndAlso (existing Is Nothing OrElse existing.Owner <> session.LoginName) Then
            result.Fail(3110, "User does not have permission to RESTORE database '" & name & "'.", 14)
        ElseIf Not File.Exists(LocalPath(device)) Then
            result.Fail(3201, "Cannot open backup device '" & device & "'. Operating system error 2(The system cannot find the file specified.).")
        Else
            Dim backup As New Backup(File.ReadAllLines(LocalPath(device)))
            If Not backup.Valid Then
                result.Fail(3241, "The media family on device '" & device & "' is incorrectly formed. SQL Server cannot process this media family.")
            ElseIf existing IsNot Nothing AndAlso Not replace AndAlso existing.BackupSetId = backup.BackupSetId Then
                result.Fail(3159, "The tail of the log for the database """ & name & """ has not been backed up. Use BACKUP LOG WITH NORECOVERY to backup the log if it contains work you do not want to lose. Use the WITH REPLACE or WITH STOPAT clause of the RESTORE statement to just overwrite the contents of the log.")
            ElseIf existing IsNot Nothing AndAlso Not replace Then
                result.Fail(3154, "The backup set holds a backup of a database other than the existing '" & name & "' database.")
            Else
                Dim unknown As String = moves.Keys.FirstOrDefault(Function(k) Not backup.Files.ContainsKey(k))
                Dim paths As New Dictionary(Of String, String)
                For Each f In backup.Files
                    paths(f.Value) = If(moves.ContainsKey(f.Key), moves(f.Key), Path.Combine(Setting("DataFolder"), If(f.Value = "D", "DATA", "Log"), name & "_" & f.Key & If(f.Value = "D", ".mdf", ".ldf")))
                Next
                Dim missingFolder As String = paths.Values.FirstOrDefault(Function(p) Not Directory.Exists(Path.GetDirectoryName(p)))
                If unknown IsNot Nothing Then
                    result.Fail(3234, "Logical file '" & unknown & "' is not part of database '" & name & "'. Use RESTORE FILELISTONLY to list the logical file names.")
                ElseIf Not paths.ContainsKey("D") OrElse Not paths.ContainsKey("L") Then
                    result.Fail(3241, "The media family on device '" & device & "' is incorrectly formed. SQL Server cannot process this media family.")
                ElseIf missingFolder IsNot Nothing Then
                    result.Fail(5133, "Directory lookup for the file """ & missingFolder & """ failed with the operating system error 2(The system cannot find the file specified.).")
                Else
                    If existing IsNot Nothing Then
                        File.Delete(existing.DataFile)
                        File.Delete(existing.LogFile)
                    End If
                    File.WriteAllLines(paths("D"), backup.Data)
                    File.WriteAllText(paths("L"), "Log of database " & name & vbLf)
                    Databases(name) = New DatabaseRecord With {.Name = name, .BackupSetId = backup.BackupSetId,
                        .Owner = If(existing IsNot Nothing, existing.Owner, session.LoginName), .DataFile = paths("D"), .LogFile = paths("L")}
                    Save()
                    Return
                End If
            End If
        End If
        result.Fail(3013, "RESTORE DATABASE is terminating abnormally.")
    End Sub

    Private Sub Update(session As TdsSession, t As Tokens, result As Result)
        Dim table As String = t.Name()
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        t.Expect("SET")
        Do
            Dim column As String = t.Name()
            t.Expect("=")
            values(column) = t.Value()
        Loop While t.Accept(",")
        t.Finish()
        Dim db As DatabaseRecord = Databases(session.Database)
        Dim shortName As String = table.Split("."c).Last()
        Dim data As List(Of String) = If(db.DataFile Is Nothing, New List(Of String), File.ReadAllLines(db.DataFile).ToList())
        Dim tableLine As Integer = data.FindIndex(Function(l) Fields(l)(0) = "Table" AndAlso Fields(l)(1).Equals(shortName, StringComparison.OrdinalIgnoreCase))
        ' Only sysadmin or the database owner may update here; SQL Server also honours UPDATE
        ' permission granted on the table to other users.
        If Not IsSysadmin(session) AndAlso db.Owner <> session.LoginName Then
            result.Fail(229, "The UPDATE permission was denied on the object '" & shortName & "', database '" & db.Name & "', schema 'dbo'.", 14)
            Return
        ElseIf tableLine < 0 Then
            result.Fail(208, "Invalid object name '" & table & "'.")
            Return
        End If
        Dim columns As List(Of String) = Fields(data(tableLine)).Skip(2).ToList()
        For Each c In values.Keys
            If Not columns.Contains(c, StringComparer.OrdinalIgnoreCase) Then result.Fail(207, "Invalid column name '" & c & "'.") : Return
        Next
        result.RowCount = 0
        ' No WHERE clause is parsed, so every row of the table gets the new values, unlike an
        ' UPDATE with WHERE in SQL Server.
        Dim i As Integer = tableLine + 1
        While i < data.Count AndAlso Fields(data(i))(0) = "Row"
            Dim row As String() = Fields(data(i))
            For Each v In values
                row(1 + columns.FindIndex(Function(c) c.Equals(v.Key, StringComparison.OrdinalIgnoreCase))) = v.Value
            Next
            data(i) = Line(row)
            result.RowCount += 1
            i += 1
        End While
        File.WriteAllLines(db.DataFile, data)
    End Sub

    Private Function OwnDatabase(session As TdsSession, name As String, result As Result, missingError As Integer) As DatabaseRecord
        Dim db As DatabaseRecord = Nothing
        If Databases.TryGetValue(name, db) AndAlso name <> "master" AndAlso (IsDbCreator(session) OrElse db.Owner = session.LoginName) Then Return db
        If missingError = 3701 Then
            result.Fail(3701, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 11)
        Else
            result.Fail(5011, "User does not have permission to alter database '" & name & "', the database does not exist, or the database is not in a state that allows access checks.", 14)
        End If
        Return Nothing
    End Function

#End Region

#Region "Procedures"

    ''' <summary> The system procedures the programs call, by EXEC or as RPC. </summary>
    Public Function CallProcedure(session As TdsSession, name As String, args As List(Of KeyValuePair(Of String, String))) As Result
        Dim result As New Result()
        Dim proc As String = name.ToLowerInvariant().Replace("[", "").Replace("]", "")
        If proc.StartsWith("sys.") Then proc = proc.Substring(4) Else If proc.StartsWith("dbo.") Then proc = proc.Substring(4)
        Dim names As String()
        Select Case proc
            Case "sp_addsrvrolemember" : names = {"@loginame", "@rolename"}
            Case "sp_defaultdb" : names = {"@loginame", "@defdb"}
            Case "sp_changedbowner" : names = {"@loginame", "@map"}
            Case "sp_droplogin" : names = {"@loginame"}
            Case Else
                result.Fail(2812, "Could not find stored procedure '" & name & "'.")
                Return result
        End Select
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To args.Count - 1
            Dim key As String = If(args(i).Key = "", If(i < names.Length, names(i), "@" & i), args(i).Key)
            If Not names.Contains(key, StringComparer.OrdinalIgnoreCase) Then
                result.Fail(8145, key & " is not a parameter for procedure " & proc & ".")
                Return result
            End If
            values(key) = args(i).Value
        Next
        If Not values.ContainsKey("@loginame") Then
            result.Fail(201, "Procedure or function '" & proc & "' expects parameter '@loginame', which was not supplied.")
            Return result
        End If
        SyncLock Gate
            Dim login As LoginRecord = Nothing
            Dim found As Boolean = values("@loginame") IsNot Nothing AndAlso Logins.TryGetValue(values("@loginame"), login)
            If Not found Then
                result.Fail(15007, "'" & values("@loginame") & "' is not a valid login or you do not have permission.")
                Return result
            End If
            Select Case proc
                Case "sp_addsrvrolemember"
                    Dim role As String = If(values.ContainsKey("@rolename"), values("@rolename"), "")
                    If Not FixedRoles.Contains(role, StringComparer.OrdinalIgnoreCase) Then
                        result.Fail(15402, "'" & role & "' is not a fixed server role.")
                    ElseIf Not IsSysadmin(session) Then
                        result.Fail(15247, "User does not have permission to perform this action.")
                    Else
                        login.Roles.Add(role.ToLowerInvariant())
                    End If
                Case "sp_defaultdb"
                    Dim db As String = If(values.ContainsKey("@defdb"), values("@defdb"), "")
                    If Not IsSysadmin(session) AndAlso session.LoginName <> login.Name Then
                        result.Fail(15247, "User does not have permission to perform this action.")
                    ElseIf db Is Nothing OrElse Not Databases.ContainsKey(db) Then
                        result.Fail(15010, "The database '" & db & "' does not exist. Supply a valid database name.")
                    Else
                        login.DefaultDatabase = Databases(db).Name
                    End If
                Case "sp_changedbowner"
                    Dim db As DatabaseRecord = Databases(session.Database)
                    If db.Name = "master" Then
                        result.Fail(15109, "Cannot change the owner of the master, model, tempdb or distribution database.")
                    ElseIf Not IsSysadmin(session) AndAlso db.Owner <> session.LoginName Then
                        result.Fail(15247, "User does not have permission to perform this action.")
                    Else
                        db.Owner = login.Name
                    End If
                Case "sp_droplogin"
                    If Not IsSysadmin(session) Then
                        result.Fail(15247, "User does not have permission to perform this action.")
                    ElseIf Sessions.Any(Function(s) s.LoginName.Equals(login.Name, StringComparison.OrdinalIgnoreCase)) Then
                        result.Fail(15434, "Could not drop login '" & login.Name & "' as the user is currently logged in.")
                    Else
                        Logins.Remove(login.Name)
                    End If
            End Select
            If result.Errors.Count = 0 Then Save()
        End SyncLock
        Return result
    End Function

#End Region

End Module
