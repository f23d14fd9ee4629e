Imports System.Windows.Forms.Application
Imports System.IO

Module modINI
    Public Function Appname() As String
        ' Gives the executable's file name without folder or extension, e.g. C:\Tools\Helpdesk.exe
        ' gives Helpdesk.
        Appname = IO.Path.GetFileNameWithoutExtension(Exepath())
    End Function

    Public Function ReadIni(ByVal file As String, ByVal section As String, _
        ByVal key As String, ByVal def As String) As String
        Const NO_ENTRY As String = "?!?!"
        Dim value As String = ""
        Dim pos As Integer
        Dim slength As Integer
        ' Static, so all calls share this 255-character buffer. Only the first slength characters
        ' are returned, so text left over from an earlier call never reaches the result.
        Static buffer As String = Space$(255)

        slength = GetPrivateProfileString(section, key, _
           NO_ENTRY, buffer, buffer.Length, file)
        Select Case slength
            Case 0
                value = def
            Case 255
                Throw New IOException("Internal buffer length too small.")
            Case Else
                value = buffer.Substring(0, slength)
        End Select
        ReadIni = value
    End Function

    ''' <summary>
    ''' The A alias passes all strings as ANSI.
    ''' </summary>
    Public Declare Function GetPrivateProfileString _
       Lib "kernel32" Alias "GetPrivateProfileStringA" _
      (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, ByVal lpDefault As String, _
       ByVal lpReturnedString As String, ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer
End Module
