' Part of the SQL Server stand-in (see Program.vb): splits a T-SQL statement into words,
' [names], 'strings' and signs, and reads it piece by piece.
Public Class SyntaxException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Class Tokens

    Private Enum Kind
        Word
        Quoted
        Text
        Sign
    End Enum

    Private ReadOnly mItems As New List(Of KeyValuePair(Of Kind, String))
    Private mPos As Integer

    Public Sub New(sql As String)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "["c Then
                mItems.Add(New KeyValuePair(Of Kind, String)(Kind.Quoted, Enclosed(sql, i, "]"c)))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                mItems.Add(New KeyValuePair(Of Kind, String)(Kind.Text, Enclosed(sql, i, "'"c)))
            ElseIf Char.IsLetterOrDigit(c) OrElse "_@#".Contains(c) Then
                Dim start As Integer = i
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".Contains(sql(i)))
                    i += 1
                End While
                mItems.Add(New KeyValuePair(Of Kind, String)(Kind.Word, sql.Substring(start, i - start)))
            Else
                ' A double quote becomes a one-character sign here, so a "quoted" name makes Name
                ' fail, where SQL Server with QUOTED_IDENTIFIER on reads it as a name.
                mItems.Add(New KeyValuePair(Of Kind, String)(Kind.Sign, c))
                i += 1
            End If
        End While
    End Sub

    ''' <summary> Reads up to the closing sign at i; a doubled closing sign stands for itself. </summary>
    Private Shared Function Enclosed(sql As String, ByRef i As Integer, closing As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        Do
            If i >= sql.Length Then Throw New SyntaxException(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
            If sql(i) = closing Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = closing Then
                    sb.Append(closing)
                    i += 2
                    Continue Do
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i))
            i += 1
        Loop
    End Function

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return mPos >= mItems.Count OrElse (mPos = mItems.Count - 1 AndAlso mItems(mPos).Value = ";" AndAlso mItems(mPos).Key = Kind.Sign)
        End Get
    End Property

    Public ReadOnly Property Peek As String
        Get
            Return If(mPos < mItems.Count, mItems(mPos).Value, "")
        End Get
    End Property

    Public Function Accept(word As String) As Boolean
        If mPos < mItems.Count AndAlso mItems(mPos).Key <> Kind.Text AndAlso mItems(mPos).Key <> Kind.Quoted AndAlso
            String.Equals(mItems(mPos).Value, word, StringComparison.OrdinalIgnoreCase) Then
            mPos += 1
            Return True
        End If
        Return False
    End Function

    Public Function Expect(word As String) As Boolean
        If Not Accept(word) Then Fail()
        Return True
    End Function

    Public Function Take() As String
        If mPos >= mItems.Count Then Fail()
        mPos += 1
        Return mItems(mPos - 1).Value
    End Function

    ''' <summary> A name, one part or several joined by dots. </summary>
    Public Function Name() As String
        Dim parts As New List(Of String)
        Do
            If mPos >= mItems.Count OrElse (mItems(mPos).Key <> Kind.Word AndAlso mItems(mPos).Key <> Kind.Quoted) Then Fail()
            parts.Add(Take())
        Loop While Accept(".")
        Return String.Join(".", parts)
    End Function

    ''' <summary> A string, a name or a word; NULL gives Nothing. </summary>
    Public Function Value() As String
        If mPos < mItems.Count AndAlso mItems(mPos).Key = Kind.Word AndAlso mItems(mPos).Value.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then
            mPos += 1
            Return Nothing
        End If
        If mPos >= mItems.Count OrElse mItems(mPos).Key = Kind.Sign Then Fail()
        Return Take()
    End Function

    Public Sub Finish()
        If Not AtEnd Then Fail()
    End Sub

    Public Sub Fail(Optional near As String = Nothing)
        If near Is Nothing Then near = If(mPos < mItems.Count, mItems(mPos).Value, If(mItems.Count > 0, mItems(mItems.Count - 1).Value, ""))
        Throw New SyntaxException(102, "Incorrect syntax near '" & near & "'.")
    End Sub

End Class

''' <summary> A backup file in the stand-in's own format (see README). </summary>
Public Class Backup

    Public Const Header As String = "SQL Server stand-in backup"
    Public ReadOnly Valid As Boolean
    Public ReadOnly BackupSetId As String
    ''' <summary> Logical file name, then D (data) or L (log). </summary>
    Public ReadOnly Files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary> The Table and Row lines, as the data file keeps them. </summary>
    Public ReadOnly Data As New List(Of String)

    Public Sub New(lines As String())
        If lines.Length = 0 OrElse lines(0) <> Header Then Return
        For Each l In lines.Skip(1)
            Dim f As String() = Fields(l)
            Select Case f(0)
                Case "BackupSetId" : BackupSetId = f(1)
                Case "File" : Files(f(1)) = f(2)
                Case "Table", "Row" : Data.Add(l)
            End Select
        Next
        Valid = BackupSetId IsNot Nothing AndAlso Files.Count > 0
    End Sub

End Class
