Imports System.IO

''' <summary>
''' INI-Datei des Frontends: WertSchreiben legt Datei, Abschnitt und Schlüssel an und ersetzt
''' den Wert eines Schlüssels, der schon da ist.
''' </summary>
Public Class INIDatei

    Private ReadOnly mPfad As String

    Public Sub New(ByVal pPfad As String)
        mPfad = pPfad
    End Sub

    Public Sub WertSchreiben(ByVal pAbschnitt As String, ByVal pSchluessel As String, ByVal pWert As String)
        Dim zeilen As New List(Of String)
        ' A missing file starts as an empty list, so the first call creates it; lines are read and
        ' written as Windows code page 1252.
        If File.Exists(mPfad) Then zeilen.AddRange(File.ReadAllLines(mPfad, System.Text.Encoding.GetEncoding(1252)))
        Dim neueZeile As String = pSchluessel & "=" & pWert
        ' Section headers match case-insensitively and ignore surrounding spaces, and only the
        ' first matching section is used.
        Dim abschnitt As Integer = zeilen.FindIndex(Function(z) String.Equals(z.Trim(), "[" & pAbschnitt & "]", StringComparison.OrdinalIgnoreCase))

        If abschnitt < 0 Then
            zeilen.Add("[" & pAbschnitt & "]")
            zeilen.Add(neueZeile)
        Else
            ' Neue Schlüssel kommen hinter die letzte Zeile des Abschnitts.
            Dim einfuegen As Integer = abschnitt + 1
            Dim i As Integer = abschnitt + 1
            Do While i < zeilen.Count AndAlso Not zeilen(i).TrimStart().StartsWith("[")
                ' The key is the trimmed text before the first "="; only the first matching line
                ' is replaced, and the search stops there.
                If zeilen(i).Split("="c)(0).Trim().Equals(pSchluessel, StringComparison.OrdinalIgnoreCase) Then
                    einfuegen = -1
                    zeilen(i) = neueZeile
                    Exit Do
                End If
                ' Trailing blank lines stay after the new key: with a section at 0, keys at 1 and
                ' 2, a blank at 3 and the next section at 4, the key goes in at 3.
                If zeilen(i).Trim() <> "" Then einfuegen = i + 1
                i += 1
            Loop
            If einfuegen >= 0 Then zeilen.Insert(einfuegen, neueZeile)
        End If

        File.WriteAllLines(mPfad, zeilen, System.Text.Encoding.GetEncoding(1252))
    End Sub

End Class
