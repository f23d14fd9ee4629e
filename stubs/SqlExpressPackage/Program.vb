Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Stand-in for the SQL Server Express package: run without arguments, it extracts setup.exe and
''' what setup needs (the SQL Server stand-in) into the folder sqlexpr beside itself and exits 0;
''' it exits non-zero when it cannot.
''' </summary>
Module Program
    <DllImport("libc", SetLastError:=True)>
    Private Function chmod(path As String, mode As Integer) As Integer
    End Function

    Function Main() As Integer
        Try
            Dim me_ = Assembly.GetExecutingAssembly()
            Dim folder = Path.Combine(Path.GetDirectoryName(me_.Location), "sqlexpr")
            Directory.CreateDirectory(folder)
            For Each name In me_.GetManifestResourceNames()
                Dim target = Path.Combine(folder, name)
                Using source = me_.GetManifestResourceStream(name), file As New FileStream(target, FileMode.Create)
                    source.CopyTo(file)
                End Using
                chmod(target, &O755)
                Console.WriteLine("Extracted " & target)
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
