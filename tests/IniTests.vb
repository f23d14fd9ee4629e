Imports ObtaRia

Public Class IniTests
    ''' <summary>
    ''' One fixed file is shared by every test in this class.
    ''' </summary>
    Private ReadOnly file As String = Path.Combine(Path.GetTempPath(), "obtaria-test.ini")

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test starts without the file;
        ' File.Delete does not throw when the file is missing.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub WrittenValueIsReadBack()
        modINI.writeIni(file, "sql", "server", "HOST\SQLEXPRESS")
        ' Section and key differ in case from the write, so lookups ignore case, and the backslash
        ' in the value is kept.
        Assert.Equal("HOST\SQLEXPRESS", modINI.ReadIni(file, "SQL", "Server", ""))
    End Sub

    <Fact>
    Public Sub MissingKeyGivesTheDefault()
        modINI.writeIni(file, "sql", "server", "HOST")
        Assert.Equal("", modINI.ReadIni(file, "sql", "database", ""))
        ' A section that does not exist also gives the default.
        Assert.Equal("nope", modINI.ReadIni(file, "os", "64bit", "nope"))
    End Sub

    <Fact>
    Public Sub SecondWriteReplacesTheValue()
        modINI.writeIni(file, "sql", "database", "Eerste")
        modINI.writeIni(file, "brivator", "server", "True")
        modINI.writeIni(file, "sql", "database", "Brivator")
        Assert.Equal("Brivator", modINI.ReadIni(file, "sql", "database", ""))
        Assert.Equal("True", modINI.ReadIni(file, "brivator", "server", ""))
        ' The second write replaces the key's line in place instead of adding another database=
        ' line.
        Assert.Equal(1, IO.File.ReadAllLines(file).Count(Function(l) l.StartsWith("database=")))
    End Sub

    <Fact>
    Public Sub KeyInAnotherSectionIsNotFound()
        modINI.writeIni(file, "brivator", "server", "True")
        ' A key is only found in its own section.
        Assert.Equal("", modINI.ReadIni(file, "sql", "server", ""))
    End Sub
End Class
