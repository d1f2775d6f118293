' Stand-in for Windows' msiexec: "Msiexec.exe /i package" installs a stand-in package, a text
' file whose lines "Key<TAB>path" and "Value<TAB>name<TAB>data" name the registry keys (under
' HKEY_LOCAL_MACHINE) and values that the package leaves, as the real driver setups do. It returns
' when the package is installed, so a caller that waits sees the result.
Imports Microsoft.Win32

Module Msiexec

    Function Main(args As String()) As Integer
        If args.Length <> 2 OrElse Not args(0).Equals("/i", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("Msiexec stand-in: only /i <package> is supported.")
            Return 1639 ' ERROR_INVALID_COMMAND_LINE
        End If
        Dim package As String = args(1).Replace("\"c, Path.DirectorySeparatorChar)
        If Not File.Exists(package) Then
            Console.Error.WriteLine("This installation package could not be opened: " & args(1))
            Return 1619 ' ERROR_INSTALL_PACKAGE_OPEN_FAILED
        End If
        Dim key As RegistryKey = Nothing
        For Each entry In File.ReadAllLines(package).Skip(1)
            Dim f As String() = entry.Split(CChar(vbTab))
            If f(0) = "Key" Then
                If key IsNot Nothing Then key.Close()
                key = Registry.LocalMachine.CreateSubKey(f(1))
            ElseIf f(0) = "Value" AndAlso key IsNot Nothing Then
                key.SetValue(f(1), f(2))
            End If
        Next
        If key Is Nothing Then
            Console.Error.WriteLine("This installation package is not a valid stand-in package: " & args(1))
            Return 1620 ' ERROR_INSTALL_PACKAGE_INVALID
        End If
        key.Close()
        Return 0
    End Function

End Module
