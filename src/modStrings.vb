''' <summary>
''' Holds string helpers that reduce a path to its last non-empty segment, cut text at the first
''' delimiter, and convert Celsius to a whole-number Fahrenheit value.
''' </summary>
Module modStrings
    Public Function RemoveFilePath(sPath As String) As String
        'Remove file path. Return just the filename.
        On Error Resume Next
        Dim iError As Byte
        Dim s() As String
        RemoveFilePath = sPath
        If Len(sPath) <> 0 Then
            If InStr(sPath, "\") Then
                ' Forward slashes become backslashes first, so mixed separators split alike;
                ' "C:\dir/file.txt" gives "file.txt".
                s = Split(Replace(sPath, "/", "\"), "\")
                iError = 0
                ' Trailing separators leave empty elements, which are dropped, so "C:\dir\"
                ' returns "dir"; the counter stops after 255 drops.
                While s(UBound(s)) = ""
                    If iError < 255 Then iError = iError + 1 Else iError = 0 : Exit While
                    ReDim Preserve s(UBound(s) - 1)
                End While
                RemoveFilePath = s(UBound(s))
            ElseIf InStr(sPath, "/") Then
                s = Split(sPath, "/")
                iError = 0
                While s(UBound(s)) = ""
                    If iError < 255 Then iError = iError + 1 Else iError = 0 : Exit While
                    ReDim Preserve s(UBound(s) - 1)
                End While
                RemoveFilePath = s(UBound(s))
            End If
        End If
    End Function
    Public Function GetFirstPart(sText As String, Optional sDelimeter As String = vbNullChar) As String
        'Chop sText from right for given Delimeter.
        On Error Resume Next
        ' InStr gives 0 when the delimiter is absent, so the whole text returns;
        ' GetFirstPart("a,b", ",") gives "a".
        If InStr(sText, sDelimeter) Then GetFirstPart = Left(sText, InStr(sText, sDelimeter) - 1) Else GetFirstPart = sText
    End Function
    Public Function CelsiusToFahrenheit(iTemperatureCelsius As Single) As Integer
        On Error Resume Next
        ' FormatNumber with zero decimals rounds before conversion, so 21.5 gives 70.7, then 71.
        CelsiusToFahrenheit = FormatNumber(iTemperatureCelsius * 1.8 + 32, 0) 'Convert Celsius to Fahrenheit.
    End Function
End Module
