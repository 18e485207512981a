' The update runs as its user starts it: `mono MAJTurboUpDate.exe <Version>` in a copy of the program's
' folder, under MONO_IOMAP=all, its messages answered with Return.
Public Class MiseAJourTests
    Implements IDisposable

    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "MAJTurboUpDate" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dossier)
        For Each fichier In Directory.GetFiles(Path.GetDirectoryName(GetType(FrmPrincipale).Assembly.Location))
            File.Copy(fichier, Path.Combine(dossier, Path.GetFileName(fichier)))
        Next
        File.WriteAllText(Path.Combine(dossier, "TurboMAJv2.exe"), "ancienne")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dossier, True)
    End Sub

    <Fact>
    Public Sub UpdateReplacesTurboMAJv2AndRecordsItInBpeuroIni()
        Directory.CreateDirectory(Path.Combine(dossier, "TurboUpdate", "1.2"))
        File.WriteAllText(Path.Combine(dossier, "TurboUpdate", "1.2", "TurboMAJv2.exe"), "nouvelle")

        Dim icone = Lancer("1.2")

        ' The grey of the branding's Icone0032, not the form's own blank icon.
        Assert.Matches("= 16, 16(, 4286611584)+$", icone.Trim())
        Assert.Equal("nouvelle", File.ReadAllText(Path.Combine(dossier, "TurboMAJv2.exe")))
        Assert.Equal("ancienne", File.ReadAllText(Path.Combine(dossier, "TurboUpdate", "1.2", "TurboMAJv2.exe.old")))
        Dim bpeuro = Path.Combine(dossier, "bpeuro.ini")
        Assert.Equal("1.2", LireFichierINI(bpeuro, "GENERAL", "NumVersion"))
        Assert.Equal("0", LireFichierINI(bpeuro, "GENERAL", "InstallationMAJ"))
        Assert.Equal("0", LireFichierINI(bpeuro, "GENERAL", "NBEssaisMAJ"))
    End Sub

    <Fact>
    Public Sub LockedUpdateFileIsReportedAndNotRecorded()
        Dim nouvelle = Path.Combine(dossier, "TurboUpdate", "1.2", "TurboMAJv2.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(nouvelle))
        File.WriteAllText(nouvelle, "nouvelle")
        ' Immutable, the new file can't be moved, even by root; the failure's message is answered.
        Commande("chattr", "+i " & nouvelle)
        Try
            Lancer("1.2")
        Finally
            Commande("chattr", "-i " & nouvelle)
        End Try

        Assert.Equal("ancienne", File.ReadAllText(nouvelle & ".old"))
        Assert.False(File.Exists(Path.Combine(dossier, "bpeuro.ini")))
    End Sub

    <Fact>
    Public Sub MissingUpdateFileCancelsTheUpdate()
        Lancer("1.2")

        Assert.Equal("ancienne", File.ReadAllText(Path.Combine(dossier, "TurboMAJv2.exe")))
        Assert.False(File.Exists(Path.Combine(dossier, "bpeuro.ini")))
    End Sub

    ' Gives the window's icon (_NET_WM_ICON), read while it is open, once the program has ended.
    Private Function Lancer(version As String) As String
        Dim demarrage As New ProcessStartInfo("mono", "MAJTurboUpDate.exe " & version) With {.WorkingDirectory = dossier, .UseShellExecute = False}
        demarrage.EnvironmentVariables("MONO_IOMAP") = "all"
        Using programme = Process.Start(demarrage)
            Dim fenetre = "", icone = "", limite = Date.Now.AddSeconds(60)
            ' The window may be named a moment before it is given its icon: the icon is read until it is there.
            While Not icone.Contains("=") AndAlso Not programme.WaitForExit(100) AndAlso Date.Now < limite
                fenetre = Commande("xdotool", "search --name ""Jour de TurboUpdate""").Split(ChrW(10))(0)
                If fenetre <> "" Then icone = Commande("xprop", "-id " & fenetre & " -f _NET_WM_ICON 32c "" = $0+"" _NET_WM_ICON")
            End While
            While Not programme.WaitForExit(500) AndAlso Date.Now < limite
                Commande("xdotool", "key Return")
            End While
            If Not programme.HasExited Then programme.Kill()
            Assert.True(programme.HasExited AndAlso Date.Now < limite, "MAJTurboUpDate did not end")
            Return icone
        End Using
    End Function

    Private Shared Function Commande(nom As String, arguments As String) As String
        Using outil = Process.Start(New ProcessStartInfo(nom, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return outil.StandardOutput.ReadToEnd()
        End Using
    End Function
End Class
