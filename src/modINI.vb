Imports System.Windows.Forms.Application
Imports System.IO

Partial Module modINI
    Public Function Appname() As String
        ' Gives the executable's file name without folder or extension, e.g. C:\Tools\Helpdesk.exe
        ' gives Helpdesk.
        Appname = IO.Path.GetFileNameWithoutExtension(Exepath())
    End Function

    Public Function Exepath() As String
        ' The full path of the running program, e.g. C:\Tools\Helpdesk.exe.
        Exepath = Reflection.Assembly.GetExecutingAssembly().Location
    End Function
End Module
