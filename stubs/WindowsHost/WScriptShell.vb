' Stand-in for Windows Script Host's WScript.Shell, found by CreateObject("WScript.Shell") through
' its ProgId. SpecialFolders gives folders on this machine for the four names the client uses;
' CreateShortcut gives a shortcut whose properties Save writes to the shortcut file, one
' "Name=Value" line each.
Imports System.IO
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("WScript.Shell")>
Public Class WshShell

    Public Function SpecialFolders(name As String) As String
        Dim folder As String
        Select Case name.ToLowerInvariant()
            Case "desktop" : folder = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case "allusersdesktop" : folder = "/etc/skel/Desktop"
            Case "startmenu" : folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "applications")
            Case "allusersstartmenu" : folder = "/usr/local/share/applications"
            Case Else : Return ""
        End Select
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function CreateShortcut(pathLink As String) As WshShortcut
        Return New WshShortcut(pathLink)
    End Function

End Class

Public Class WshShortcut

    Private ReadOnly mFullName As String
    Public Property TargetPath As String = ""
    Public Property WindowStyle As Integer = 1
    Public Property IconLocation As String = ""
    Public Property Description As String = ""

    Public Sub New(fullName As String)
        mFullName = fullName
    End Sub

    Public Sub Save()
        File.WriteAllLines(mFullName, {"[Shortcut]", "TargetPath=" & TargetPath, "WindowStyle=" & WindowStyle,
                                       "IconLocation=" & IconLocation, "Description=" & Description})
    End Sub

End Class
