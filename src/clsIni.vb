''' <summary>
''' Reads an INI file of [Section] lines and Key=Value lines. Section and key names match in any
''' letter case; the default comes back when the file, the section or the key is missing.
''' </summary>
Public Class clsIni

    Private sIniFile As String

    Public Sub New(ByVal sFileName As String)
        sIniFile = sFileName
    End Sub

    Public Function GetString(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        On Error GoTo Failed

        Dim sLine As String
        Dim sCurrentSection As String = Nothing

        For Each sLine In IO.File.ReadAllLines(sIniFile)
            sLine = Trim(sLine)
            If Left(sLine, 1) = "[" And Right(sLine, 1) = "]" Then
                sCurrentSection = Trim(Mid(sLine, 2, Len(sLine) - 2))
            ElseIf InStr(sLine, "=") > 0 And StrComp(sCurrentSection, sSection, CompareMethod.Text) = 0 Then
                If StrComp(Trim(GetFirstPart(sLine, "=")), sKey, CompareMethod.Text) = 0 Then Return Trim(Mid(sLine, InStr(sLine, "=") + 1))
            End If
        Next

Failed:
        Return sDefault

    End Function

End Class
