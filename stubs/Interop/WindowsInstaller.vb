' Stand-in for the Windows Installer's automation object (ProgID WindowsInstaller.Installer).
Imports System.Runtime.InteropServices

Namespace WindowsInstaller

    <ProgId("WindowsInstaller.Installer")>
    Public Class Installer
        ''' <summary>The installer's version, e.g. 5.0.7601.17514.</summary>
        Public ReadOnly Property Version As String = "5.0.7601.17514"
    End Class

End Namespace
