''' <summary>
''' Tests the process-detection and INI read and write helpers, each test against its own randomly
''' named INI file in the temp folder. xUnit builds a new instance for each test, so no file is
''' shared between tests, and Dispose removes the file afterwards.
''' </summary>
Public Class DiversTests
    Implements IDisposable

    Private ReadOnly ini As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw on a missing file, which matters for the process test, as it
        ' never creates one.
        File.Delete(ini)
    End Sub

    <Fact>
    Public Sub DetectionProcessFindsOnlyRunningProcesses()
        Assert.True(DetectionProcess(Process.GetCurrentProcess().ProcessName))
        ' The random suffix makes sure no running process can match.
        Assert.False(DetectionProcess("aucun" & Guid.NewGuid().ToString("N")))
    End Sub

    <Fact>
    Public Sub LireFichierINIGivesTheDefaultWhenFileSectionOrKeyIsMissing()
        Assert.Equal("defaut", LireFichierINI(ini, "GENERAL", "NumVersion", "defaut"))
        EcrireFichierINI(ini, "GENERAL", "NumVersion", "1.2")
        ' Writing creates the missing file, and the section and key lookup ignores case.
        Assert.Equal("1.2", LireFichierINI(ini, "general", "numversion"))
        Assert.Equal("defaut", LireFichierINI(ini, "GENERAL", "NBEssaisMAJ", "defaut"))
        Assert.Equal("defaut", LireFichierINI(ini, "LOGO", "NumVersion", "defaut"))
    End Sub

    <Fact>
    Public Sub EcrireFichierINIReplacesAKeyAndLeavesTheOtherSectionsAlone()
        ' The padded " Logo = 3 " and the blank line check that reading trims keys and values and
        ' skips empty lines.
        File.WriteAllText(ini, "[LOGO]" & vbCrLf & " Logo = 3 " & vbCrLf & vbCrLf & "[GENERAL]" & vbCrLf & "NumVersion=1.0")
        EcrireFichierINI(ini, "GENERAL", "NumVersion", "1.2")
        EcrireFichierINI(ini, "LOGO", "AdresseWeb", "-1")
        Assert.Equal("1.2", LireFichierINI(ini, "GENERAL", "NumVersion"))
        Assert.Equal("3", LireFichierINI(ini, "LOGO", "Logo"))
        Assert.Equal("-1", LireFichierINI(ini, "LOGO", "AdresseWeb"))
        ' The key is replaced where it stands rather than appended a second time.
        Assert.Single(File.ReadAllLines(ini), Function(ligne) ligne.StartsWith("NumVersion"))
    End Sub
End Class
