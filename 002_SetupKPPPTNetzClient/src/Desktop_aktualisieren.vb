''' <summary>
''' Tells the Windows shell through the Shell32 SHChangeNotify call that file associations have
''' changed, which makes Explorer and the desktop redraw. RefreshDesktop is the only public entry
''' point; it sends that event with the ID-list flag and zero for both item arguments.
''' </summary>
Module Desktop_aktualisieren

    Public Class WinApi

        <System.Runtime.InteropServices.DllImport("Shell32.dll",
        CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
        Private Shared Sub SHChangeNotify(ByVal wEventID As Integer,
        ByVal uFlags As Integer,
        ByVal dwItem1 As Integer,
        ByVal dwItem2 As Integer)
        End Sub

        ''' <summary>
        ''' Aktualisiert das Windows-Desktop- und Explorerfenster
        ''' </summary>
        Public Shared Sub RefreshDesktop()
            'Wert in WParam(param)
            SHChangeNotify(Flags.SHCNE_ASSOCCHANGED, Flags.SHCNF_IDLIST, 0, 0)
        End Sub

        Private Enum Flags As Integer

            SHCNE_ASSOCCHANGED = &H8000000
            SHCNF_IDLIST = &H0

        End Enum

    End Class

End Module
