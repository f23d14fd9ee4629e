''' <summary>
''' Main window: the SQL panel and the backup panel, each on its own tab, and the status bar.
''' </summary>
Public Class FHelpdeskTool

    ''' <summary>
    ''' The ini file beside the program, named after it. Shared, because both panels read it while
    ''' this form is still building them.
    ''' </summary>
    Public Shared IniFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(modINI.Exepath()), modINI.Appname() & ".ini")

    ''' <summary>
    ''' Set by the SQL panel when the application database is found.
    ''' </summary>
    Public Shared SQLsettingsOK As Boolean = False

End Class
