' Stand-in for WMI's registry provider: GetObject("winmgmts:...\\.\root\default:StdRegProv") fails
' under Mono ("Cannot create ActiveX component"). Compiled into the client, this module member in
' the program's root namespace is found before Visual Basic's GetObject by the client's unchanged
' calls; it gives a StdRegProv whose CreateKey and SetStringValue write through
' Microsoft.Win32.Registry, and hands every other path on to Visual Basic's GetObject.
Imports Microsoft.Win32

Public Module WmiStandIn

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) AndAlso
            PathName.EndsWith("\\.\root\default:StdRegProv", StringComparison.OrdinalIgnoreCase) Then
            Return New StdRegProv()
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function

End Module

''' <summary> WMI's StdRegProv; hDefKey is the hive's number (&H80000002 is HKEY_LOCAL_MACHINE). </summary>
Public Class StdRegProv

    Private Const NotFound As Integer = 2

    Public Function CreateKey(hDefKey As Integer, sSubKeyName As String) As Integer
        Using hive = RegistryKey.OpenBaseKey(CType(hDefKey, RegistryHive), RegistryView.Default), key = hive.CreateSubKey(sSubKeyName)
        End Using
        Return 0
    End Function

    Public Function SetStringValue(hDefKey As Integer, sSubKeyName As String, sValueName As String, sValue As String) As Integer
        Using hive = RegistryKey.OpenBaseKey(CType(hDefKey, RegistryHive), RegistryView.Default), key = hive.OpenSubKey(sSubKeyName, True)
            If key Is Nothing Then Return NotFound
            key.SetValue(sValueName, sValue)
        End Using
        Return 0
    End Function

End Class
