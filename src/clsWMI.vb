''' <summary>
''' Facts about the running system, as Windows Management Instrumentation gives them.
''' </summary>
Public Class clsWMI

    ''' <summary>
    ''' The system's version number, e.g. 6.1.7601.
    ''' </summary>
    Public ReadOnly Property OSVersion() As String
        Get
            Return Environment.OSVersion.Version.ToString(3)
        End Get
    End Property

End Class
