' Reads and writes single key values in INI files through the Unicode Win32 profile-string
' functions. The section, key and file path are passed straight through to the API on each call.
Partial Module modINI

    'Declare die Api
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    'schrijft naar het ini-bestand
    Sub writeIni(ByVal iniFileName As String, ByVal Section As String, ByVal ParamName As String, ByVal ParamVal As String)
        ' The API's return value is ignored, so a write that fails goes unnoticed.
        WritePrivateProfileString(Section, ParamName, ParamVal, iniFileName)
    End Sub

    'leest het inibestand

    Function ReadIni(ByVal IniFileName As String, ByVal Section As String, ByVal ParamName As String, ByVal ParamDefault As String) As String
        Dim cReturn As String
        Dim nReturn As Long

        ' A 1024-character buffer is prepared for the API to fill, so longer values come back
        ' truncated.
        cReturn = Space(1024)

        nReturn = GetPrivateProfileString(Section, ParamName, ParamDefault, cReturn, Len(cReturn), IniFileName)
        ' The API returns the count of characters copied. For the value "abc" it returns 3, so
        ' Left drops the padding. A missing key yields ParamDefault.
        ReadIni = Left(cReturn, nReturn)

    End Function
End Module
