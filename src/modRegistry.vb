' Provides the registry read, existence, write and delete helpers that the settings code calls
' with a hive, a backslash-separated subkey path and a value name. On Error Resume Next in each
' routine swallows registry errors, so callers see only a Boolean or the default they supplied.
' BooleanToDWORD turns flags into 1 or 0 for DWORD storage.
Imports Microsoft.Win32

''' <summary>
''' Helpers that always open the 64-bit view and walk the path one segment at a time. Only the last
''' segment is opened writable, and only to set or delete a value; reads open every segment
''' read-only. An empty path, or one starting with a backslash, is not walked.
''' </summary>
Module modRegistry

    ''' <summary>
    ''' Returns True only when the value existed, was deleted, and a fresh RegistryGetValue read
    ''' then finds nothing. That confirming read exists only for the current-user and local-machine
    ''' hives, so other hives end at False.
    ''' </summary>
    Public Function RegistryDeleteValue(Root As RegistryHive, sPath As String, sName As String) As Boolean

        On Error Resume Next

        Dim lLoop As Long
        Dim rKey As RegistryKey

        rKey = RegistryKey.OpenBaseKey(Root, RegistryView.Registry64)
        If Len(sPath) > 0 Then
            If rKey.GetValue(sPath, "HardMonHandle", RegistryValueOptions.None) Is Nothing Then Return True

            Dim sStrAr() As String
            sStrAr = Split(sPath, "\")
            If Len(sStrAr(0)) > 0 Then
                For lLoop = 0 To UBound(sStrAr)
                    ' The second argument asks for write access only on the final segment, the key
                    ' whose value is deleted.
                    rKey = rKey.OpenSubKey(sStrAr(lLoop), lLoop = UBound(sStrAr))
                    If rKey Is Nothing Then Return False
                Next
                ' A value that is already absent returns False, not True.
                If rKey.GetValue(sName, Nothing) Is Nothing Then
                    rKey.Close()
                    Return False
                Else
                    rKey.DeleteValue(sName)
                    rKey.Close()
                    Select Case Root
                        Case RegistryHive.CurrentUser
                            If RegistryGetValue(RegistryHive.CurrentUser, sPath, sName, Nothing) Is Nothing Then
                                Return True
                            End If
                        Case RegistryHive.LocalMachine
                            If RegistryGetValue(RegistryHive.LocalMachine, sPath, sName, Nothing) Is Nothing Then
                                Return True
                            End If
                    End Select
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when reading the value back gives a result equal to sValue.
    ''' </summary>
    Public Function RegistrySetValue(Root As RegistryHive, sPath As String, sName As String, sValue As Object, dDataType As RegistryValueKind) As Boolean

        On Error Resume Next

        Dim lLoop As Long
        Dim rKey As RegistryKey

        rKey = RegistryKey.OpenBaseKey(Root, RegistryView.Registry64)
        If Len(sPath) > 0 Then
            Dim sStrAr() As String
            sStrAr = Split(sPath, "\")
            If Len(sStrAr(0)) > 0 Then
                For lLoop = 0 To UBound(sStrAr)
                    rKey = rKey.OpenSubKey(sStrAr(lLoop), lLoop = UBound(sStrAr))
                    If rKey Is Nothing Then
                        ' A missing segment creates the whole path from the hive root with
                        ' CreateSubKey, which returns a writable key, and the walk stops there.
                        rKey = RegistryKey.OpenBaseKey(Root, RegistryView.Registry64).CreateSubKey(sPath)
                        Exit For
                    End If
                Next
                rKey.SetValue(sName, sValue, dDataType)
                ' Both sides are Objects, so '=' compares them late-bound by value; for example, a
                ' Long 1 written as a DWORD matches the Integer 1 read back.
                If rKey.GetValue(sName, Nothing) = sValue Then
                    rKey.Close()
                    Return True
                End If
                rKey.Close()
            End If
        End If
        Return False

    End Function

    Public Function RegistryGetValue(Root As RegistryHive, sPath As String, sValue As String, defaultValue As Object) As Object

        On Error Resume Next

        Dim lLoop As Long
        Dim rKey As RegistryKey

        rKey = RegistryKey.OpenBaseKey(Root, RegistryView.Registry64)
        If Len(sPath) > 0 Then
            Dim sStrAr() As String
            sStrAr = Split(sPath, "\")
            If Len(sStrAr(0)) > 0 Then
                For lLoop = 0 To UBound(sStrAr)
                    ' A missing key or value, like an empty or backslash-led path, returns
                    ' defaultValue.
                    rKey = rKey.OpenSubKey(sStrAr(lLoop), False)
                    If rKey Is Nothing Then
                        Return defaultValue
                    End If
                Next
                ' The function name holds the value so the key can be closed before it is
                ' returned. A missing value yields defaultValue through GetValue.
                RegistryGetValue = rKey.GetValue(sValue, defaultValue)
                rKey.Close()
                Return RegistryGetValue
            Else
                Return defaultValue
            End If
        Else
            Return defaultValue
        End If

    End Function

    ''' <summary>
    ''' Without sValue it reports only whether the whole key path exists. For an empty or
    ''' backslash-led path no Return runs, so the Boolean function gives its default False.
    ''' </summary>
    Public Function RegistryExists(Root As RegistryHive, sPath As String, Optional sValue As String = Nothing) As Boolean

        On Error Resume Next

        Dim lLoop As Long
        Dim rKey As RegistryKey

        rKey = RegistryKey.OpenBaseKey(Root, RegistryView.Registry64)
        If Len(sPath) > 0 Then
            Dim sStrAr() As String
            sStrAr = Split(sPath, "\")
            If Len(sStrAr(0)) > 0 Then
                For lLoop = 0 To UBound(sStrAr)
                    rKey = rKey.OpenSubKey(sStrAr(lLoop), False)
                    If rKey Is Nothing Then
                        Return False
                    End If
                Next
                If sValue IsNot Nothing Then
                    If rKey.GetValue(sValue, Nothing) IsNot Nothing Then
                        rKey.Close()
                        Return True
                    Else
                        rKey.Close()
                        Return False
                    End If
                Else
                    rKey.Close()
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The result is Long, so SaveSettings hands RegistrySetValue a Long 1 or 0 for its DWORD
    ''' values.
    ''' </summary>
    Public Function BooleanToDWORD(bBoolean As Boolean) As Long

        If bBoolean Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Module
