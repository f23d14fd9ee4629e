Imports ObtaRia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub MainWindowHoldsBothPanels()
        ' An empty server is written before the main window is first taken from My.Forms.
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "server", "")
        Dim main = ObtaRia.My.MyProject.Forms.FHelpdeskTool
        ' The ini is ObtaRia.ini beside the program's assembly, wherever the process was started
        ' from.
        Assert.Equal(Path.Combine(Path.GetDirectoryName(GetType(FHelpdeskTool).Assembly.Location), "ObtaRia.ini"), FHelpdeskTool.IniFile)
        ' Each tab's first control is its panel: SQL on TabSQL, backup and restore on TabBackup.
        Assert.IsType(Of SqlControl)(main.TabSQL.Controls(0))
        Assert.IsType(Of BackupRestore)(main.TabBackup.Controls(0))
    End Sub
End Class
